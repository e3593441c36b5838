/*
 * Expression form of an assignment: an identifier target and the value expression assigned to it.
 * Both are init-only children parented to this node, and the visitor sees the target before the
 * value.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class AssignmentExpression : Expression
{
    public AssignmentExpression(
        TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The target is limited to an Identifier, unlike AssignmentStatement, whose target can be any
    /// expression.
    /// </summary>
    [Child] public Identifier Target
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Expression Expression
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(AssignmentExpression);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }

        if (Expression != null)
        {
            visitor.Visit(Expression);
        }

        base.AcceptChildren(ref visitor);
    }
}
