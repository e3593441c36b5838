/*
 * An OPEN... rowset function: up to three argument expressions (Condition, ElseBranch,
 * Finalizer) and an optional window body.
 */
using Parser.Base;

internal sealed class ScopedBlock : TypedNodeBase
{
    /// <summary>
    /// The three expression slots and Body are independent; any of them may be null.
    /// </summary>
    private SqlExpression _condition;
    private SqlExpression _elseBranch;
    private SqlExpression _finalizer;
    private FourPartNode _body;

    public ScopedBlock(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Each setter here makes this node the parent of a non-null value; null is stored without any
    /// call.
    /// </summary>
    [Child]
    internal SqlExpression Condition
    {
        get => _condition;
        set { _condition = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression ElseBranch
    {
        get => _elseBranch;
        set { _elseBranch = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression Finalizer
    {
        get => _finalizer;
        set { _finalizer = value; value?.SetParentNode(this); }
    }

    [Child]
    internal FourPartNode Body
    {
        get => _body;
        set { _body = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ScopedBlock);

    /// <summary>
    /// Condition, ElseBranch and Finalizer are visited in that order before Body, each only when
    /// set; the base class's children come last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition != null) visitor.Visit(Condition);
        if (ElseBranch != null) visitor.Visit(ElseBranch);
        if (Finalizer != null) visitor.Visit(Finalizer);
        if (Body != null) visitor.Visit(Body);
        base.AcceptChildren(ref visitor);
    }
}
