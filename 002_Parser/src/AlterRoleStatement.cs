/*
 * Statement node for a role change, holding an AlterRoleType value and up to four simple names as
 * children. Each name setter makes this statement the new value's parent, and setting null empties
 * the slot while the previous child keeps its parent link. AcceptChildren visits the names that
 * are set in first, second, third, fourth order, then the base statement's children.
 */
using Parser.Base;
using Parser.TSQL.Base;

#pragma warning disable CS1591

internal sealed class AlterRoleStatement : Parser.TSQL.Base.Ast.Statement
{
    /// <summary>
    /// Kind of role change, held as a plain value rather than a child, so the visitor walk never
    /// reaches it.
    /// </summary>
    private AlterRoleType _t;

    private SimpleName _first;
    private SimpleName _second;
    private SimpleName _third;
    private SimpleName _fourth;

    public AlterRoleStatement(TextRange range)
        : base(range)
    {
    }

    internal AlterRoleType GetRoleType()
    {
        return this._t;
    }

    internal void SetRoleType(AlterRoleType value)
    {
        this._t = value;
    }

    [Child]
    internal SimpleName FirstPart
    {
        get => this._first;
        set
        {
            this._first = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName SecondPart
    {
        get => this._second;
        set
        {
            this._second = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName ThirdPart
    {
        get => this._third;
        set
        {
            this._third = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName FourthPart
    {
        get => this._fourth;
        set
        {
            this._fourth = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322533183);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.FirstPart != null)
        {
            visitor.Visit(this.FirstPart);
        }
        if (this.SecondPart != null)
        {
            visitor.Visit(this.SecondPart);
        }
        if (this.ThirdPart != null)
        {
            visitor.Visit(this.ThirdPart);
        }
        if (this.FourthPart != null)
        {
            visitor.Visit(this.FourthPart);
        }
        base.AcceptChildren(ref visitor);
    }
}
#pragma warning restore CS1591
