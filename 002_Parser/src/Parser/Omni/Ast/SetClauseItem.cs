/*
 * Represents one assignment inside a SET clause, with target names, assigned expressions and an
 * operator kind, or a subquery or function call as the source. Each child property's init setter
 * makes this node the parent of the value. AcceptChildren then hands those children to a visitor
 * and finishes with the base class.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class SetClauseItem(TextRange textRange) : AstNode(textRange)
{
    public SetAssignItemType Type { get; init; }

    [Child] public FullName[] TargetNames { get; init { field = value; SetParents(value); } }

    [Child] public Expression[] Expressions { get; init { field = value; SetParents(value); } }
    public AssignmentOperatorType OperatorType { get; init; }

    [Child] public Subquery SubSelect { get; init { field = value; SetParent(value); } }

    [Child] public StandardFunctionExpression FunctionCall { get; init { field = value; SetParent(value); } }

    public override string NodeName => nameof(SetClauseItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (SubSelect != null)
            visitor.Visit(SubSelect);

        if (FunctionCall != null)
            visitor.Visit(FunctionCall);

        if (TargetNames != null)
            foreach (var child in TargetNames)
                if (child != null)
                    visitor.Visit(child);

        if (Expressions != null)
            foreach (var child in Expressions)
                if (child != null)
                    visitor.Visit(child);

        base.AcceptChildren(ref visitor);
    }

}
