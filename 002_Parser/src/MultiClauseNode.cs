/*
 * Node that gathers ten optional single-slot children of mixed node types plus one owned list of
 * clause items. Every single-slot setter stores the value and then reparents it to this node. The
 * list is created on first access with this node as owner. AcceptChildren walks the single slots
 * in a fixed order, then the list entries, then the base node's children.
 */
using Parser.Base;

#nullable enable
internal sealed class MultiClauseNode : AstNode
{
    /// <summary>
    /// Null until Clauses is first read. The getter then creates the list with this node passed as
    /// owner.
    /// </summary>
    private OwnedList<IndexDefinition> clauses;
    private SqlExpression target;
    private SimpleName source;
    private SimpleName condition;
    private SqlExpression alias;
    private SimpleName filter;
    private SimpleName group;
    private SimpleName order;
    private FullyQualifiedNameNode limit;
    private SimpleName offset;
    private SqlExpression result;
    public MultiClauseNode(TextRange a) : base(a)
    {
    }
    /// <summary>
    /// This setter, like every slot setter below, stores the value before reparenting it. Assigning
    /// null just clears the slot.
    /// </summary>
    [Child]
    internal SqlExpression Target
    {
        set
        {
            this.target = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.target;
        }
    }
    [Child]
    internal SimpleName Source
    {
        set
        {
            this.source = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.source;
        }
    }
    [Child]
    internal SimpleName Condition
    {
        set
        {
            this.condition = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.condition;
        }
    }
    [Child]
    internal SqlExpression Alias
    {
        set
        {
            this.alias = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.alias;
        }
    }
    [Child]
    internal SimpleName Filter
    {
        set
        {
            this.filter = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.filter;
        }
    }
    [Child]
    internal SimpleName Group
    {
        set
        {
            this.group = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.group;
        }
    }
    [Child]
    internal SimpleName Order
    {
        set
        {
            this.order = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.order;
        }
    }
    [Child]
    internal FullyQualifiedNameNode Limit
    {
        set
        {
            this.limit = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.limit;
        }
    }
    [Child]
    internal SimpleName Offset
    {
        set
        {
            this.offset = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.offset;
        }
    }
    [Child]
    internal SqlExpression Result
    {
        set
        {
            this.result = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.result;
        }
    }
    [Child]
    internal OwnedList<IndexDefinition> Clauses
    {
        get
        {
            return this.clauses ?? (this.clauses = new OwnedList<IndexDefinition>(this));
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322552681);
        }
    }
    /// <summary>
    /// The order is fixed: target, source, condition, alias, filter, group, order, limit, offset,
    /// result, then each clause item. Example: a node with only source, order and two clause items
    /// yields source, order, first item, second item, then the base children. Visitors that depend
    /// on position must stay in step with this order.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Target != null) { a.Visit(this.Target); }
        if (this.Source != null) { a.Visit(this.Source); }
        if (this.Condition != null) { a.Visit(this.Condition); }
        if (this.Alias != null) { a.Visit(this.Alias); }
        if (this.Filter != null) { a.Visit(this.Filter); }
        if (this.Group != null) { a.Visit(this.Group); }
        if (this.Order != null) { a.Visit(this.Order); }
        if (this.Limit != null) { a.Visit(this.Limit); }
        if (this.Offset != null) { a.Visit(this.Offset); }
        if (this.Result != null) { a.Visit(this.Result); }
        // Reading Clauses allocates the list if needed, so this check always passes and only null
        // entries are skipped.
        if (this.Clauses != null)
        {
            foreach (var childItem in this.Clauses)
                if (childItem != null) { a.Visit(childItem); }
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
