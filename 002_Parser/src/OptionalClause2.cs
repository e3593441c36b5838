/*
 * Clause node that pairs a plain enabled flag, set and read through its method pair, with an
 * optional SqlExpression and SimpleName. Each of the two nodes is parented to this clause when
 * assigned and is visited clause first, then name.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using System.Runtime.CompilerServices;

#nullable enable
internal sealed class OptionalClause2 : AstNode
{
    private bool enabled;
    private SqlExpression? clause;
    private SimpleName? name;
    public OptionalClause2(TextRange range) : base(range)
    {
    }
    ///< summary>Stores internal state.</summary>
    internal bool GetEnabled()
    {
        return enabled;
    }
    
    ///< summary>Updates internal state.</summary>
    internal void SetEnabled(bool value)
    {
        enabled = value;
    }
    
    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal SqlExpression? Clause
    {
        get => clause;
        set { clause = value; value?.SetParentNode(this); }
    }
    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal SimpleName? Name
    {
        get => name;
        set { name = value; value?.SetParentNode(this); }
    }

    public override string NodeName =>
        StringResolver.GetString(-322516101);
    
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Clause != null) { visitor.Visit(Clause); }
        if (Name != null) { visitor.Visit(Name); }
        // The base class's children are visited after both of this clause's nodes.
        base.AcceptChildren(ref visitor);
    }
}
