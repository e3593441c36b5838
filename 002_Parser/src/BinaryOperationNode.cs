/*
 * Joins a QualifiedName2 on the left and an expression on the right as two reparented children,
 * visited left then right before the base class. Either side may be null, and AcceptChildren skips
 * a missing one, so a node with only Left set visits one child.
 */
using Parser.Base;
using Parser.Db2.Ast;

internal sealed class BinaryOperationNode : AstNode
{
    [Child]
    internal QualifiedName2 Left
    {
        get => left;
        set
        {
            left = value;
            value?.SetParentNode(this);
        }
    }
    
    private QualifiedName2 left;

    [Child]
    internal Expression Right
    {
        get => right;
        set
        {
            right = value;
            value?.SetParentNode(this);
        }
    }
    
    private Expression right;

    internal BinaryOperationNode(TextRange range)
        : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322515292);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null)
            visitor.Visit(Left);
        if (Right != null)
            visitor.Visit(Right);
        base.AcceptChildren(ref visitor);
    }
}
