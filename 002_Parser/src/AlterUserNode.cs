/*
 * Describes one item of a user-alteration statement. It stores an item kind as plain state and has
 * seven optional children for the user name, password, login, options, roles, a clause and
 * defaults. Unset children stay null and are skipped. Every setter reparents its child to this
 * node, and AcceptChildren visits the present children in declaration order before the base
 * node's.
 */
using Parser.Base;
using Parser.TSQL.Base;

#nullable enable
internal sealed class AlterUserNode : AstNode
{
    /// <summary>
    /// Not a child, so visitors never see it; read it with GetUserItemType. It holds the enum
    /// default until SetUserItemType is called.
    /// </summary>
    private AlterUserItemType userItemType;
    private SimpleName name;
    private SimpleName password;
    private SimpleName login;
    private OnOffOptionNode options;
    private QuotedStringLiteral roles;
    private OperandWrapperNode clause;
    private QuotedStringLiteral defaults;
    public AlterUserNode(TextRange a) : base(a)
    {
    }
    internal AlterUserItemType GetUserItemType()
    {
        return this.userItemType;
    }
    internal void SetUserItemType(AlterUserItemType a)
    {
        this.userItemType = a;
    }
    [Child]
    internal SimpleName Name
    {
        set
        {
            this.name = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.name;
        }
    }
    /// <summary>
    /// Held as an ordinary child like the others, so any visitor walking this node also reaches the
    /// password node.
    /// </summary>
    [Child]
    internal SimpleName Password
    {
        set
        {
            this.password = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.password;
        }
    }
    [Child]
    internal SimpleName Login
    {
        set
        {
            this.login = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.login;
        }
    }
    [Child]
    internal OnOffOptionNode Options
    {
        set
        {
            this.options = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.options;
        }
    }
    [Child]
    internal QuotedStringLiteral Roles
    {
        set
        {
            this.roles = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.roles;
        }
    }
    [Child]
    internal OperandWrapperNode Clause
    {
        set
        {
            this.clause = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.clause;
        }
    }
    [Child]
    internal QuotedStringLiteral Defaults
    {
        set
        {
            this.defaults = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.defaults;
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322552590);
        }
    }
    /// <summary>
    /// The order is name, password, login, options, roles, clause, defaults. Example: with only
    /// name and roles set, a visitor gets name, then roles, then the base children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Name != null)
        {
            a.Visit(this.Name);
        }
        if (this.Password != null)
        {
            a.Visit(this.Password);
        }
        if (this.Login != null)
        {
            a.Visit(this.Login);
        }
        if (this.Options != null)
        {
            a.Visit(this.Options);
        }
        if (this.Roles != null)
        {
            a.Visit(this.Roles);
        }
        if (this.Clause != null)
        {
            a.Visit(this.Clause);
        }
        if (this.Defaults != null)
        {
            a.Visit(this.Defaults);
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
