/*
 * A Db2 node pairing an optional identifier name with an optional expression value. Each setter
 * attaches the assigned node to this one as its parent.
 */
using Parser.Base;

internal sealed class NamedExpression : Parser.Base.AstNode
{
    private IdentifierExpression? name;

    private Parser.Db2.Ast.Expression? value;

    public NamedExpression(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal IdentifierExpression? Name
    {
        get => name;
        set
        {
            name = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Parser.Db2.Ast.Expression? Value
    {
        get => this.value;
        set
        {
            this.value = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322518832);

    /// <summary>
    /// The name is visited before the value, and unset parts are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (Value != null)
        {
            visitor.Visit(Value);
        }

        base.AcceptChildren(ref visitor);
    }
}
