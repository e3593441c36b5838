/*
 * A T-SQL WHERE-style clause node that holds a condition expression and an optional extra name as
 * children. It also keeps a where-kind enum and a boolean flag as plain fields, outside the
 * visited children.
 */
using Parser.Base;

internal sealed class WhereClause2(TextRange range) : AstNode(range)
{
    private Parser.TSQL.Base.WhereType whereType;
    private bool isExpression;

    internal Parser.TSQL.Base.WhereType GetWhereType() => whereType;
    internal void SetWhereType(Parser.TSQL.Base.WhereType value) => whereType = value;

    internal bool GetIsExpression() => isExpression;
    internal void SetIsExpression(bool value) => isExpression = value;

    [Child] internal SqlExpression? Expression { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName? Extra { get => field; set { field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// Builds a clause with an empty text range, so it has no source position. It sets the kind to
    /// Expression and makes the condition a child, but leaves isExpression at false.
    /// </summary>
    internal static WhereClause2 CreateExpressionWhere(SqlExpression condition)
    {
        var clause = new WhereClause2(TextRange.Empty);
        clause.SetWhereType(Parser.TSQL.Base.WhereType.Expression);
        clause.Expression = condition;

        return clause;
    }

    public override string NodeName => StringResolver.GetString(-322518280);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null) visitor.Visit(Expression);
        if (Extra != null) visitor.Visit(Extra);
        base.AcceptChildren(ref visitor);
    }
}
