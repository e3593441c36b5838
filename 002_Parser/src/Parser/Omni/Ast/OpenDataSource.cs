/*
 * Holds a provider string, an initialization string and a name suffix. Each is fixed at
 * construction and linked to this node. They are visited in that order, before the base class's
 * children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OpenDataSource : AstNode
{
    private StringLiteral provider;

    private StringLiteral initString;

    /// <summary>
    /// Suffix is a FullName node rather than a literal, so it is walked like any other name.
    /// </summary>
    private FullName suffix;

    public OpenDataSource(TextRange textRange) : base(textRange) { }

    [Child]
    public StringLiteral Provider
    {
        get => provider;
        init
        {
            provider = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public StringLiteral InitString
    {
        get => initString;
        init
        {
            initString = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public FullName Suffix
    {
        get => suffix;
        init
        {
            suffix = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(OpenDataSource);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Provider != null)
            visitor.Visit(Provider);
        if (InitString != null)
            visitor.Visit(InitString);
        if (Suffix != null)
            visitor.Visit(Suffix);
        base.AcceptChildren(ref visitor);
    }
}
