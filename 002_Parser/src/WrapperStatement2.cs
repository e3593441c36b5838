/*
 * DROP CREDENTIAL name: the name in Inner.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Holds one name child in Inner, which becomes a child of this statement when set non-null;
/// AcceptChildren visits it if present and then the base node.
/// </summary>
internal sealed class WrapperStatement2 : Statement
{
    private SimpleName _inner;

    public WrapperStatement2(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Inner
    {
        get => _inner;
        set { _inner = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(WrapperStatement2);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Inner != null) visitor.Visit(Inner);
        base.AcceptChildren(ref visitor);
    }
}
