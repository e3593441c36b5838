/*
 * An identifier with a suffix, the identifier held in Body.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Holds one optional name child in Body. Its setter makes a non-null name a child of this
/// statement, and the walk visits Body, when it is set, before the base children.
/// </summary>
internal sealed class SingleChildStatement4 : Statement
{
    private SimpleName _body;

    public SingleChildStatement4(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Body
    {
        get => _body;
        set { _body = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(SingleChildStatement4);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body != null) visitor.Visit(Body);
        base.AcceptChildren(ref visitor);
    }
}
