/*
 * Represents a DB2 role-creation statement with one identifier child. Assigning the child makes
 * this node its parent, visitors receive it, and the statement converts into the shared CreateRole
 * form over the same source range.
 */
using Parser.Base;

internal sealed class CreateRoleStatement : Parser.Db2.Ast.Statement
{
    private IdentifierExpression name;

    public CreateRoleStatement(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Name must be set first, because a null Name throws here.
    /// </summary>
    internal Parser.Omni.Ast.CreateRole ToOmniCreateRole()
    {
        return new Parser.Omni.Ast.CreateRole(TextRange) { Name = Name.ToOmniIdentifier() };
    }

    [Child] internal IdentifierExpression Name 
    {
        get => this.name;
        set
        {
            this.name = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322514607);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
            visitor.Visit(Name);

        base.AcceptChildren(ref visitor);
    }
}
