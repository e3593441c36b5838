/*
 * Declares a parse-tree name: its qualified and string forms, its text range, and context info
 * assigned after binding, which decides whether it counts as resolved.
 */
using Meta;
using Parser.Base.Binding;

namespace Parser.Base.Interfaces;

public interface INameNode
{
    FullyQualifiedName FullName2 { get; }

    string AsString { get; }

    void AssignInfo(ContextInfo info);

    ContextInfo? Info { get; }

    public bool IsResolved => Info is { Type: not ContextType.Invalid };

    TextRange TextRange { get; }
}
