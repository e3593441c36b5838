/*
 * Plugs the Sybase dialect into the semantic interfaces by forwarding name expansion and name
 * matching straight to the shared T-SQL base engine, adding no behaviour of its own.
 */
using Parser.Base.Interfaces;
using Parser.TSQL;
using Parser.TSQL.Base;

using Meta;
using Meta.Interfaces;

namespace Parser.TSQL.Sybase;

/// <summary>
/// Semantic-side Sybase engine that reuses the existing
/// <see cref="BaseTSqlSemanticEngine"/> paths.
/// </summary>
public sealed class SybaseSemanticSqlEngine
    :BaseTSqlSemanticEngine
    ,ISemanticSqlEngine
    ,IEngine
    ,IUnderstandsDefaultValue
{
    /// <summary>
    /// The base. prefix binds the call to the inherited method, so it cannot loop back into these
    /// explicit interface members.
    /// </summary>
    string ISemanticSqlEngine.ExpandedIfNeeded(ObjectName a)
        => base.ExpandedIfNeeded(a);

    string ISemanticSqlEngine.ExpandedIfNeeded(FullyQualifiedName a)
        => base.ExpandedIfNeeded(a);

    string ISemanticSqlEngine.ExpandedIfNeeded(string a)
        => base.ExpandedIfNeeded(a);

    bool ISemanticSqlEngine.NamesMatch(FullyQualifiedName a, FullyQualifiedName b)
        => base.NamesMatch(a, b);
}
