/*
 * One column name of a column list (ColumnList3.Names, and the Items of the Db2 node that holds a list of them).
 */
using Parser.Base;

internal sealed class ColumnReference : AstNode
{
    public ColumnReference(TextRange textRange) : base(textRange)
    {
    }

    private OwnedList<SqlExpression>? _expressions;

    /// <summary>The expressions of a T-SQL column reference list, "(a, b + 1)" or a single "a", in source order.</summary>
    internal OwnedList<SqlExpression> Expressions => _expressions ??= new(this);

    public override string NodeName => nameof(ColumnReference);
}
