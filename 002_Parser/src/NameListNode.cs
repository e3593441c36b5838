/*
 * The statement node of CREATE PARTITION SCHEME, as the T-SQL parsers' statement dispatch names it (written from
 * those callers). FirstName is the object's name, which the limitation analyzers quote.
 */
using Parser.Base;

internal sealed class NameListNode : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName _firstName;

    public NameListNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(NameListNode);

    [Child]
    internal SimpleName FirstName
    {
        get => _firstName;
        set
        {
            _firstName = value;
            value?.SetParentNode(this);
        }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstName != null)
        {
            visitor.Visit(FirstName);
        }
        base.AcceptChildren(ref visitor);
    }
}
