/*
 * Statement form of an assignment, where the target is any expression rather than a bare
 * identifier, paired with the value expression. Both parts are init-only children parented to this
 * node. They are visited target first, then value, then the base class's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class AssignmentStatement : Statement
{
    public AssignmentStatement(
        TextRange textRange) : base(textRange)
    {
    }

    [Child] public Expression Target
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Expression Expression
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(AssignmentStatement);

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
