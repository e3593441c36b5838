/*
 * What the binder asks of a dialect's engine: quoting of names where needed, comparison of
 * qualified names under the dialect's rules, and the identifier delimiters.
 */
using Meta;

namespace Parser.Base.Interfaces;

public interface ISemanticSqlEngine
{
    char OpeningDelimiter { get; }

    char ClosingDelimiter { get; }

    string ExpandedIfNeeded(ObjectName objectName);

    string ExpandedIfNeeded(FullyQualifiedName name);

    string ExpandedIfNeeded(string identifier);

    bool NamesMatch(FullyQualifiedName first, FullyQualifiedName second);
}
