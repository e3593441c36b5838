/*
 * DB2 INSERT statement: the target table, the optional column list, and the source, a fullselect
 * (whose VALUES form keeps its rows in TrailingClause). ToOmniInsert converts it to an Omni Insert
 * of type Values or Query.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Db2Ast = Parser.Db2.Ast;
using OmniAst = Parser.Omni.Ast;

/// <summary>
/// Holds the parsed parts of a Db2 INSERT as child nodes. Each settable child property stores its
/// value and, when the value is not null, makes this statement its parent, so code that reaches a
/// child can walk back up to the insert.
/// </summary>
internal sealed class InsertStatement2 : Db2Ast.Statement
{
    private QualifiedName2 _table;
    private OwnedList<IdentifierExpression> _columns;
    private FullSelectNode _query;
    private WithClauseNode2 _with;

    public InsertStatement2(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The Type chosen here decides which of Values and Select is filled. With no Query, both stay
    /// null and Type is Invalid. A VALUES fullselect fills only Values. Any other fullselect fills
    /// only Select, through Query.BuildSubquery.
    /// </summary>
    internal OmniAst.Insert ToOmniInsert()
    {
        // This is false when Query is null, because the null-propagated result never equals
        // Values; that keeps the Values branch from touching a missing query.
        bool isValues = Query?.GetQueryType() == Parser.Db2.FullSelectType.Values;
        // Columns is read through its getter, so an insert without a column list still gives an
        // empty array, not null. The rows come from Query.TrailingClause: two rows of three
        // expressions give two items of three expressions each, and a missing clause gives zero
        // items.
        return new OmniAst.Insert(TextRange)
        {
            TableName = Table?.ToOmniFullName(),
            Columns = Columns.Select(column => new OmniAst.FullName(column.TextRange) { Obj = column.ToOmniIdentifier() }).ToArray(),
            With = With?.ToWithClause(),
            Type = Query is null ? Parser.Omni.InsertType.Invalid : isValues ? Parser.Omni.InsertType.Values : Parser.Omni.InsertType.Query,
            Values = !isValues ? null : new OmniAst.ValuesClause(Query.TextRange)
            {
                Type = Parser.Omni.ValuesClauseType.ValueList,
                Items = (Query.TrailingClause?.Rows.AsEnumerable() ?? []).Select(row => new OmniAst.ValuesItem(row.TextRange)
                {
                    ValueExpressions = row.Expressions.Select(e => e.AsOmniExpression()).ToArray()
                }).ToArray()
            },
            Select = Query is null || isValues ? null : new OmniAst.Select(Query.TextRange) { Subquery = Query.BuildSubquery() }
        };
    }

    [Child] internal QualifiedName2 Table
    {
        get => _table;
        set { _table = value; value?.SetParentNode(this); }
    }

    [Child] internal OwnedList<IdentifierExpression> Columns
    {
        // The list is created on first read and owned by this node, so reading it never returns
        // null.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _columns ??= new OwnedList<IdentifierExpression>(this);
    }

    [Child] internal FullSelectNode Query
    {
        get => _query;
        set { _query = value; value?.SetParentNode(this); }
    }

    [Child] internal WithClauseNode2 With
    {
        get => _with;
        set { _with = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(InsertStatement2);

    /// <summary>
    /// Children are visited in the order With, Table, each non-null column, Query, then the base
    /// children; reading Columns here creates the empty list if none was made.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (With is not null)
            visitor.Visit(With);
        if (Table is not null)
            visitor.Visit(Table);
        foreach (IdentifierExpression column in Columns)
        {
            if (column is not null)
                visitor.Visit(column);
        }
        if (Query is not null)
            visitor.Visit(Query);
        base.AcceptChildren(ref visitor);
    }
}
