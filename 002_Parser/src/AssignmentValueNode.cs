/*
 * Holds an assignment as a qualified-name target and a value expression. Each setter stores the
 * node and makes this node its parent. AcceptChildren visits the target before the value, so a
 * visitor sees the left side first, then the base class's children.
 */
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class AssignmentValueNode : AstNode
{
    [Child]
    internal QualifiedNameExpression Target
    {
        get => target;
        set
        {
            target = value;
            value?.SetParentNode(this);
        }
    }
    
    private QualifiedNameExpression target;

    [Child]
    internal Expression Value
    {
        get => assignedValue;
        set
        {
            assignedValue = value;
            value?.SetParentNode(this);
        }
    }
    
    private Expression assignedValue;

    public AssignmentValueNode(TextRange range)
        : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322518174);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);
        if (Value != null)
            visitor.Visit(Value);
        base.AcceptChildren(ref visitor);
    }
}
