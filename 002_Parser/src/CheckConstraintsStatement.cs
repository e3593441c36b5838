/*
 * The options of DBCC CHECKCATALOG / CHECKCONSTRAINTS: the optional target expression.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class CheckConstraintsStatement : Statement
{
    /// <summary>
    /// Null when no target was given, and then the statement has no children of its own to visit.
    /// </summary>
    private SqlExpression _target;

    public CheckConstraintsStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression Target
    {
        get => _target;
        // A non-null target is made a child of this statement when it is assigned.
        set { _target = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(CheckConstraintsStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The target, if set, is visited before any children the base class adds.
        if (Target != null) visitor.Visit(Target);
        base.AcceptChildren(ref visitor);
    }
}
