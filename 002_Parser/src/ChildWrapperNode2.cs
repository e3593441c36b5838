/*
 * Wraps one SQL expression as a child node. The setter makes this node the expression's parent,
 * and visitors reach it before the base node's children.
 */
using Parser.Base;

internal sealed class ChildWrapperNode2(TextRange range) : AstNode(range)
{
    private SqlExpression target;

    [Child]
    internal SqlExpression Target {
        get {
            return target;
        }
        set {
            target = value;
            // A null value clears the slot and leaves every parent link untouched.
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322557134);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target is not null) {
            visitor.Visit(Target);
        }
        base.AcceptChildren(ref visitor);
    }
}
