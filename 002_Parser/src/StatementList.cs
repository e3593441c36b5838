/*
 * A comma-separated list of expressions, in written order.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Keeps SqlExpression children in an owned list made on first read. It visits each non-null entry
/// in order before the base class's children.
/// </summary>
internal sealed class StatementList : Statement
{
    private OwnedList<SqlExpression> _statements;

    public StatementList(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal OwnedList<SqlExpression> Statements => _statements ??= new OwnedList<SqlExpression>(this);

    public override string NodeName => nameof(StatementList);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Testing the field skips the walk, and avoids making a list, when nothing was added.
        if (_statements != null)
            foreach (var item in _statements)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
