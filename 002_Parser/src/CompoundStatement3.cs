/*
 * The statement node of CREATE PARTITION FUNCTION, as the T-SQL parsers' statement dispatch names it (written from
 * those callers). Condition is the object's name, which the limitation analyzers quote.
 */
using Parser.Base;

internal sealed class CompoundStatement3 : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName _condition;

    public CompoundStatement3(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(CompoundStatement3);

    [Child]
    internal SimpleName Condition
    {
        get => _condition;
        set
        {
            _condition = value;
            value?.SetParentNode(this);
        }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition != null)
        {
            visitor.Visit(Condition);
        }
        base.AcceptChildren(ref visitor);
    }
}
