/*
 * Statement node for a Db2 full select with an optional WITH clause. It also implements ICteScope
 * and can build a dialect-neutral Omni Select from its children.
 */
using Parser.Base;
using Parser.Db2.Ast;

internal sealed class SubquerySelectStatement2 : Statement, ICteScope
{
    private FullSelectNode? _query;
    private WithClauseNode2? _withClause;

    public SubquerySelectStatement2(TextRange range) : base(range)
    {
    }


    /// <summary>
    /// Query must be set before this is called, because its subquery is built unconditionally. The
    /// WITH clause, when present, is converted afterward and attached to that new subquery, and the
    /// result carries this node's text range.
    /// </summary>
    internal Parser.Omni.Ast.Select BuildSelect()
    {
        var result = new Parser.Omni.Ast.Select(TextRange);
        result.Subquery = Query.BuildSubquery();
        if (WithClause != null)
        {
            result.Subquery.With = WithClause.ToWithClause();
        }

        return result;
    }

    [Child]
    internal FullSelectNode? Query
    {
        get => _query;
        set { _query = value; value?.SetParentNode(this); }
    }

    [Child]
    public WithClauseNode2? WithClause
    {
        get => _withClause;
        set { _withClause = value; value?.SetParentNode(this); }
    }


    void ICteScope.SetWithClause(WithClauseNode2 withClause) => WithClause = withClause;

    public override string NodeName => StringResolver.GetString(-322515162);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Query != null)
        {
            visitor.Visit(Query);
        }

        if (WithClause != null)
        {
            visitor.Visit(WithClause);
        }

        base.AcceptChildren(ref visitor);
    }
}
