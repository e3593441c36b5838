/*
 * Records an identity-column alteration as a kind value plus five optional setting expressions:
 * start, increment, minimum, maximum and cache. Any subset may be present, and unset ones stay
 * null and are skipped by traversal. Each setter makes this node the parent of the new expression.
 * AcceptChildren visits the present expressions in start, increment, min, max, cache order before
 * the base children.
 */
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

#nullable enable
internal sealed class IdentityAlterationNode : AstNode
{
    /// <summary>
    /// Kept outside the child set, so visitors learn which alteration this is only by calling
    /// GetAlterationType. It holds the enum default until SetAlterationType is called.
    /// </summary>
    private IdentityAlterationType alterationType;
    private Expression? startValue;
    private Expression? incrementValue;
    private Expression? minValue;
    private Expression? maxValue;
    private Expression? cacheValue;
    public IdentityAlterationNode(TextRange a) : base(a)
    {
    }
    internal IdentityAlterationType GetAlterationType()
    {
        return this.alterationType;
    }
    internal void SetAlterationType(IdentityAlterationType a)
    {
        this.alterationType = a;
    }
    [Child]
    internal Expression? StartValue
    {
        set
        {
            this.startValue = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.startValue;
        }
    }
    [Child]
    internal Expression? IncrementValue
    {
        set
        {
            this.incrementValue = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.incrementValue;
        }
    }
    [Child]
    internal Expression? MinValue
    {
        set
        {
            this.minValue = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.minValue;
        }
    }
    [Child]
    internal Expression? MaxValue
    {
        set
        {
            this.maxValue = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.maxValue;
        }
    }
    [Child]
    internal Expression? CacheValue
    {
        set
        {
            this.cacheValue = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.cacheValue;
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322513162);
        }
    }
    /// <summary>
    /// Example: with only start and cache set, a visitor receives the start expression, then the
    /// cache expression, then the base traversal's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.StartValue != null)
        {
            a.Visit(this.StartValue);
        }
        if (this.IncrementValue != null)
        {
            a.Visit(this.IncrementValue);
        }
        if (this.MinValue != null)
        {
            a.Visit(this.MinValue);
        }
        if (this.MaxValue != null)
        {
            a.Visit(this.MaxValue);
        }
        if (this.CacheValue != null)
        {
            a.Visit(this.CacheValue);
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
