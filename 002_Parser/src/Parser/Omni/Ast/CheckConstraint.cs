/*
 * Represents a check constraint: a condition expression plus a not-for-replication flag.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class CheckConstraint(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// A plain flag, not a node, so visitors never reach it and must read it from the constraint
    /// itself.
    /// </summary>
    public bool NotForReplication
    {
        get;
        init;
    }

    [Child]
    public Expression Expression { get; init {field = value; value?.SetParentNode(this); } }

    public override string NodeName => "CheckConstraint";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
            visitor.Visit(Expression);

        base.AcceptChildren(ref visitor);
    }
}
