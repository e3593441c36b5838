/*
 * The INSERT action of a MERGE WHEN NOT MATCHED clause (also the NOT MATCHED condition of a Db2
 * MERGE WHEN clause, Parser.Db2.Ast.MergeWhenClause.Condition): the column list, DEFAULT VALUES
 * or VALUES, and the value expressions in Actions.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class MergeNotMatchedClause : AstNode
{
    private MergeNotMatchedType _mergeNotMatchedType;
    private OwnedList<FullyQualifiedNameNode> _columns;
    private OwnedList<SqlExpression> _actions;

    public MergeNotMatchedClause(TextRange textRange) : base(textRange)
    {
    }

    internal MergeNotMatchedType GetMergeNotMatchedType() => _mergeNotMatchedType;

    internal void SetMergeNotMatchedType(MergeNotMatchedType value) => _mergeNotMatchedType = value;

    [Child]
    internal OwnedList<FullyQualifiedNameNode> Columns => _columns ??= new OwnedList<FullyQualifiedNameNode>(this);

    [Child]
    internal OwnedList<SqlExpression> Actions => _actions ??= new OwnedList<SqlExpression>(this);

    public override string NodeName => nameof(MergeNotMatchedClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_columns != null)
            foreach (var item in _columns)
                if (item != null) visitor.Visit(item);
        if (_actions != null)
            foreach (var item in _actions)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
