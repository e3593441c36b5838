/*
 * A T-SQL statement node that carries a single optional action name. When that name is set, it is
 * visited before the base class children.
 */
using Parser.Base;

internal sealed class TableActionStatement : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName? action;

    public TableActionStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName? Action
    {
        get => action;
        set
        {
            action = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322441352);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Action != null)
        {
            visitor.Visit(Action);
        }

        base.AcceptChildren(ref visitor);
    }
}
