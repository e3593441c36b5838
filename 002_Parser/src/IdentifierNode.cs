/*
 * One identifier of the Teradata tree, as written in the script. It converts to and from the
 * neutral Parser.Omni.Ast.Identifier by copying the name and the range, and binding attaches one
 * ContextInfo through AssignInfo.
 */
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;

internal class IdentifierNode : Parser.Teradata.Ast.Expression, IIdentifier, INameNode
{
    public IdentifierNode(string name, TextRange textRange) : base(textRange)
    {
        Name = name;
    }

    /// <summary>
    /// A node whose name is filled in later through SetName, as the Teradata parser does for a
    /// quoted name.
    /// </summary>
    public IdentifierNode(TextRange textRange) : base(textRange)
    {
    }

    public string Name { get; private set; }

    /// <summary>True when the name was written as a quoted (delimited) identifier.</summary>
    internal bool IsDelimited { get; private set; }

    internal void SetName(string name) => Name = name;

    internal void SetIsDelimited(bool value) => IsDelimited = value;

    internal Parser.Omni.Ast.Identifier ToOmniIdentifier() => new(TextRange) { Name = Name };

    /// <summary>
    /// A null input gives null rather than an empty node.
    /// </summary>
    internal static IdentifierNode FromOmniIdentifier(Parser.Omni.Ast.Identifier? identifier)
        => identifier is null ? null : new IdentifierNode(identifier.Name, identifier.TextRange);

    public override Parser.Omni.Ast.Expression AsOmniExpression() => ToOmniIdentifier();

    public string AsString => Name ?? string.Empty;

    public FullyQualifiedName FullName2 => new(Name, false);

    public ContextInfo? Info { get; private set; }

    public void AssignInfo(ContextInfo info)
    {
        // Info is attached at most once, as on the other identifier nodes.
        if (Info is not null)
            throw new Exception("Try to assign new binding info to the identifier is prohibited.");

        Info = info;

        if (info.NameNode is null)
            info.AssignNameNode(this);
    }

    public bool IsResolved => Info is { ResolvedAs: not ResolvedKind.Unresolved };

    public override string ToString() => AsString;

    public override string NodeName => nameof(IdentifierNode);
}
