/*
 * T-SQL node for one item of a CREATE SECURITY POLICY statement: an item kind stored as plain
 * state, five optional children and a lazily created list of DmlOperationNode filter predicates.
 * Assigned children are parented to this node, and the list is owned by it. AcceptChildren visits
 * PolicyName, TargetName, SchemaName, TableName and Predicate, then the list entries, then the
 * base class.
 */
using Parser.Base;
using Parser.TSQL.Base;
internal sealed class CreateSecurityPolicyNode : AstNode
{
    /// <summary>
    /// Item kind. It is not a child, so visitors never see it, and it holds the enum default until
    /// SetItemType runs.
    /// </summary>
    private CreateSecurityPolicyItemType _itemType;
    private OwnedList<DmlOperationNode> _filterPredicates;
    private SqlExpression _policyName;
    private FullyQualifiedNameNode _targetName;
    private FullyQualifiedNameNode _schemaName;
    private FullyQualifiedNameNode _tableName;
    /// <summary>
    /// Predicate holds a single DmlOperationNode, while FilterPredicates holds any number of the
    /// same type; both are visited, with the single one first.
    /// </summary>
    private DmlOperationNode _predicate;
    public CreateSecurityPolicyNode(TextRange range) : base(range)
    {
    }
    internal CreateSecurityPolicyItemType GetItemType()
    {
        return _itemType;
    }
    internal void SetItemType(CreateSecurityPolicyItemType value)
    {
        _itemType = value;
    }
    [Child]
    internal SqlExpression PolicyName
    {
        get => _policyName; 
        set
        {
            _policyName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal FullyQualifiedNameNode TargetName
    {
        get => _targetName; 
        set
        {
            _targetName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal FullyQualifiedNameNode SchemaName
    {
        get => _schemaName; 
        set
        {
            _schemaName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal FullyQualifiedNameNode TableName
    {
        get => _tableName; 
        set
        {
            _tableName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal DmlOperationNode Predicate
    {
        get => _predicate; 
        set
        {
            _predicate = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OwnedList<DmlOperationNode> FilterPredicates => _filterPredicates ??= new(this);
    public override string NodeName => "CREATE SECURITY POLICY Structure";
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (PolicyName != null)
            visitor.Visit(PolicyName);
        if (TargetName != null)
            visitor.Visit(TargetName);
        if (SchemaName != null)
            visitor.Visit(SchemaName);
        if (TableName != null)
            visitor.Visit(TableName);
        if (Predicate != null)
            visitor.Visit(Predicate);
        // Null entries in FilterPredicates are skipped; reading the property creates the list if
        // it does not exist yet.
        if (FilterPredicates != null)
        {
            foreach (var child in FilterPredicates)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
