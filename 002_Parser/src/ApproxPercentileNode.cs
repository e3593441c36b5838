/*
 * Typed node for an approximate percentile function. It stores the function kind as plain state
 * and has an operand and an option child, each reparented to this node on assignment. Traversal
 * visits the operand before the option and then calls the base traversal.
 */
using Parser.Base;
using Parser.TSQL.SqlServer;

#nullable enable
internal sealed class ApproxPercentileNode : TypedNodeBase
{
    /// <summary>
    /// Holds the enum's default value until SetPercentileFunctionType runs. It is not among the
    /// visited children, so visitors must call GetPercentileFunctionType to learn it.
    /// </summary>
    private global::Parser.TSQL.SqlServer.ApproxPercentileFunctionType percentileFunctionType;
    private SqlExpression operand;
    private SetClauseNode2 option;
    public ApproxPercentileNode(TextRange a) : base(a)
    {
    }
    internal global::Parser.TSQL.SqlServer.ApproxPercentileFunctionType GetPercentileFunctionType()
    {
        return this.percentileFunctionType;
    }
    internal void SetPercentileFunctionType(global::Parser.TSQL.SqlServer.ApproxPercentileFunctionType a)
    {
        this.percentileFunctionType = a;
    }
    [Child]
    internal SqlExpression Operand
    {
        set
        {
            this.operand = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.operand;
        }
    }
    [Child]
    internal SetClauseNode2 Option
    {
        set
        {
            this.option = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.option;
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322533253);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Operand != null)
        {
            a.Visit(this.Operand);
        }
        if (this.Option != null)
        {
            a.Visit(this.Option);
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
