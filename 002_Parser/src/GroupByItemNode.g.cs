using Parser.Base;

internal sealed class GroupByItemNode : AstNode
{
    private Parser.Db2.Ast.Expression _Expression;

    internal GroupByItemNode(Parser.Omni.Ast.GroupByClauseItem omni) : this(omni.TextRange)
    {
        Expression = Parser.Db2.Ast.Expression.FromOmniExpression(omni.Expression);
    }

    internal Parser.Omni.Ast.GroupByClauseItem ToOmniGroupByItem()
    {
        return new Parser.Omni.Ast.GroupByClauseItem(TextRange)
        {
            Expression = Expression.AsOmniExpression(),
        };
    }

    public GroupByItemNode(TextRange textRange) : base(textRange) { }
    [Child] internal Parser.Db2.Ast.Expression Expression { get => _Expression; set { _Expression = value; value?.SetParentNode(this); } }

    public override string NodeName => "NextValueForValue";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null) visitor.Visit(Expression);
        base.AcceptChildren(ref visitor);
    }
}
