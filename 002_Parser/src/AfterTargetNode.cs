/*
 * A Teradata expression of a keyword and a string literal, such as TIMESTAMP '2020-01-01 00:00:00':
 * the literal is kept in Name.
 */
using Parser.Base;
using Parser.Teradata;

internal sealed class AfterTargetNode : Parser.Teradata.Ast.Expression
{
    private StringLiteral2 _name;

    public AfterTargetNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal StringLiteral2 Name
    {
        get => _name;
        set
        {
            _name = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(AfterTargetNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
            visitor.Visit(Name);

        base.AcceptChildren(ref visitor);
    }
}
