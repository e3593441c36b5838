/*
 * Syntax node for one set-operation step, holding a join type from the Db2 enum and the
 * full-select that follows it. ToJoinedQueryBlock turns it into the Omni JoinedQueryBlock with the
 * same text range, mapping the join type and building the subquery from the child. Only the
 * subquery is visited by AcceptChildren.
 */
using Parser.Base;
using Parser.Omni.Ast;

#pragma warning disable CS1591

internal sealed class SetOperationNode2 : AstNode
{
    internal JoinedQueryBlock ToJoinedQueryBlock()
    {
        JoinedQueryBlock joinUql = new JoinedQueryBlock(TextRange);
        // Each of the six Db2 values maps to the Omni value of the same name; any other value
        // becomes Invalid instead of throwing.
        joinUql.JoinType = GetJoinType() switch
        {
            Parser.Db2.QueryJoinType.Union => Parser.Omni.QueryJoinType.Union,
            Parser.Db2.QueryJoinType.UnionAll => Parser.Omni.QueryJoinType.UnionAll,
            Parser.Db2.QueryJoinType.Except => Parser.Omni.QueryJoinType.Except,
            Parser.Db2.QueryJoinType.ExceptAll => Parser.Omni.QueryJoinType.ExceptAll,
            Parser.Db2.QueryJoinType.Intersect => Parser.Omni.QueryJoinType.Intersect,
            Parser.Db2.QueryJoinType.IntersectAll => Parser.Omni.QueryJoinType.IntersectAll,
            _ => Parser.Omni.QueryJoinType.Invalid,
        };
        // Subquery must be set before conversion, since BuildSubquery is called on it directly.
        joinUql.Subquery = Subquery.BuildSubquery();
        return joinUql;
    }

    private Parser.Db2.QueryJoinType _joinType;

    private FullSelectNode _subquery;

    public SetOperationNode2(TextRange range)
        : base(range)
    {
    }

    internal Parser.Db2.QueryJoinType GetJoinType()
    {
        return this._joinType;
    }

    internal void SetJoinType(Parser.Db2.QueryJoinType value)
    {
        this._joinType = value;
    }

    [Child]
    internal FullSelectNode Subquery
    {
        get => this._subquery;
        set
        {
            this._subquery = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322516540);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Subquery != null)
        {
            visitor.Visit(this.Subquery);
        }
        base.AcceptChildren(ref visitor);
    }
}
#pragma warning restore CS1591
