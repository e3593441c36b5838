/*
 * Holds a parsed generated-column clause: two enum settings read and written through get/set
 * method pairs, an optional expression and a lazily created list of SequenceOptions3 items, and
 * each child becomes a child of this node when it is assigned.
 */
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;
using Parser.TSQL.Base.Ast;
using System.Runtime.CompilerServices;

#nullable enable
internal sealed class GeneratedColumnDefinition : AstNode
{
    private GeneratedWhen when;
    private GeneratedClauseType generatedClauseType;
    private OwnedList<SequenceOptions3>? items;
    private Expression? expression;
    
    public GeneratedColumnDefinition(TextRange range) : base(range)
    {
    }
    ///< summary>Stores internal state.</summary>
    internal GeneratedWhen GetGeneratedWhen()
    {
        return when;
    }
    
    ///< summary>Updates internal state.</summary>
    internal void SetGeneratedWhen(GeneratedWhen value)
    {
        when = value;
    }
    
    ///< summary>Stores internal state.</summary>
    internal GeneratedClauseType GetClauseType()
    {
        return generatedClauseType;
    }
    
    ///< summary>Updates internal state.</summary>
    internal void SetClauseType(GeneratedClauseType value)
    {
        generatedClauseType = value;
    }
    
    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal Expression? Expression {
        get => expression;
        // Assigning makes this node the expression's parent; null clears the field with no parent
        // call.
        set { expression = value; value?.SetParentNode(this); }
    }
    ///< summary>Stores or accesses the owned child nodes.</summary>
    [Child] internal OwnedList<SequenceOptions3> Items {
        // The list is built on the first read with this node as its owner, and later reads return
        // the same list.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => items ?? (items = new OwnedList<SequenceOptions3>(this));
    }
    
    
    public override string NodeName =>
        StringResolver.GetString(-322513002);
    
    /// <summary>
    /// Visits the expression before the items and skips null entries, then lets the base class
    /// visit its children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null) { visitor.Visit(Expression); }
        if (Items != null)
        {
            foreach (SequenceOptions3 child in Items)
            {
                if (child != null) { visitor.Visit(child); }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
