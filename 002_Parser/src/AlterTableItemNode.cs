/*
 * Holds one item of a DB2 ALTER TABLE statement as a tree node: a kind value, twenty-two optional
 * single children and three lazily created lists of identifiers. Every single-child setter makes
 * this node the assigned node's parent, and each list is created with this node as owner. The item
 * kind is stored separately through SetItemType, and nothing in this class reads it to decide
 * which children exist. AcceptChildren walks the single children in declaration order, then the
 * Columns, Constraints and Indexes lists, then defers to the base class.
 */
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;
internal sealed class AlterTableItemNode : AstNode
{
    /// <summary>
    /// Kind of ALTER TABLE item, kept as a plain value rather than a child, so visitors do not see
    /// it and it has no parent link.
    /// </summary>
    private AlterTableItemType _itemType;
    /// <summary>
    /// The three list fields stay null until first read; their properties then create them with
    /// this node as owner.
    /// </summary>
    private OwnedList<IdentifierExpression> _columns;
    private OwnedList<IdentifierExpression> _constraints;
    private OwnedList<IdentifierExpression> _indexes;
    private CheckConstraint2 _owner;
    private ForeignKeyNode _definition;
    private IdentifierExpression _column;
    private ColumnAlterationNode _constraint;
    private ColumnDefinitionNode8 _index;
    private IdentifierExpression _partition;
    private IdentifierExpression _trigger;
    private Expression _condition;
    private QualifiedName2 _lowerBound;
    private QualifiedName2 _upperBound;
    private QualifiedName2 _step;
    private QualifiedName2 _offset;
    private QualifiedName2 _limit;
    private IdentifierExpression _option;
    private PeriodDefinitionNode _modifier;
    private QualifiedName2 _comment;
    private IdentifierExpression _reference;
    private MatchReplaceNode _defaultValue;
    private QualifiedName2 _extra;
    private IdentifierExpression _filter;
    private ValueListNode3 _setting;
    private QualifiedName2 _fallback;
    public AlterTableItemNode(TextRange range) : base(range)
    {
    }
    /// <summary>
    /// A Get/Set pair rather than a property; the value is the enum's default member until
    /// SetItemType is called.
    /// </summary>
    internal AlterTableItemType GetItemType()
    {
        return _itemType;
    }
    internal void SetItemType(AlterTableItemType value)
    {
        _itemType = value;
    }
    /// <summary>
    /// Each single-child property follows the same rule: the setter stores the value and, when it
    /// is not null, sets this node as its parent. A node placed here therefore reports this item as
    /// its parent, and assigning null just clears the slot.
    /// </summary>
    [Child]
    internal CheckConstraint2 Owner
    {
        get => _owner; 
        set
        {
            _owner = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal ForeignKeyNode Definition
    {
        get => _definition; 
        set
        {
            _definition = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal IdentifierExpression Column
    {
        get => _column; 
        set
        {
            _column = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal ColumnAlterationNode Constraint
    {
        get => _constraint; 
        set
        {
            _constraint = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal ColumnDefinitionNode8 Index
    {
        get => _index; 
        set
        {
            _index = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal IdentifierExpression Partition
    {
        get => _partition; 
        set
        {
            _partition = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal IdentifierExpression Trigger
    {
        get => _trigger; 
        set
        {
            _trigger = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Condition is the only single child typed as a general Expression; the others are identifier,
    /// qualified-name or specific node types.
    /// </summary>
    [Child]
    internal Expression Condition
    {
        get => _condition; 
        set
        {
            _condition = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QualifiedName2 LowerBound
    {
        get => _lowerBound; 
        set
        {
            _lowerBound = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QualifiedName2 UpperBound
    {
        get => _upperBound; 
        set
        {
            _upperBound = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QualifiedName2 Step
    {
        get => _step; 
        set
        {
            _step = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QualifiedName2 Offset
    {
        get => _offset; 
        set
        {
            _offset = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QualifiedName2 Limit
    {
        get => _limit; 
        set
        {
            _limit = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal IdentifierExpression Option
    {
        get => _option; 
        set
        {
            _option = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal PeriodDefinitionNode Modifier
    {
        get => _modifier; 
        set
        {
            _modifier = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QualifiedName2 Comment
    {
        get => _comment; 
        set
        {
            _comment = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal IdentifierExpression Reference
    {
        get => _reference; 
        set
        {
            _reference = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal MatchReplaceNode DefaultValue
    {
        get => _defaultValue; 
        set
        {
            _defaultValue = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QualifiedName2 Extra
    {
        get => _extra; 
        set
        {
            _extra = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal IdentifierExpression Filter
    {
        get => _filter; 
        set
        {
            _filter = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal ValueListNode3 Setting
    {
        get => _setting; 
        set
        {
            _setting = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QualifiedName2 Fallback
    {
        get => _fallback; 
        set
        {
            _fallback = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Reading any list property creates an empty OwnedList owned by this node if none exists yet,
    /// so callers can add to Columns, Constraints or Indexes without checking for null.
    /// </summary>
    [Child]
    internal OwnedList<IdentifierExpression> Columns => _columns ??= new(this);
    [Child]
    internal OwnedList<IdentifierExpression> Constraints => _constraints ??= new(this);
    [Child]
    internal OwnedList<IdentifierExpression> Indexes => _indexes ??= new(this);
    public override string NodeName => "ALTER TABLE Structure";
    /// <summary>
    /// Visit order is fixed. The twenty-two single children come first in the order declared, each
    /// only if set, then every non-null entry of Columns, Constraints and Indexes, then the base
    /// class. A visitor that relies on order sees children in exactly that sequence.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Owner != null)
            visitor.Visit(Owner);
        if (Definition != null)
            visitor.Visit(Definition);
        if (Column != null)
            visitor.Visit(Column);
        if (Constraint != null)
            visitor.Visit(Constraint);
        if (Index != null)
            visitor.Visit(Index);
        if (Partition != null)
            visitor.Visit(Partition);
        if (Trigger != null)
            visitor.Visit(Trigger);
        if (Condition != null)
            visitor.Visit(Condition);
        if (LowerBound != null)
            visitor.Visit(LowerBound);
        if (UpperBound != null)
            visitor.Visit(UpperBound);
        if (Step != null)
            visitor.Visit(Step);
        if (Offset != null)
            visitor.Visit(Offset);
        if (Limit != null)
            visitor.Visit(Limit);
        if (Option != null)
            visitor.Visit(Option);
        if (Modifier != null)
            visitor.Visit(Modifier);
        if (Comment != null)
            visitor.Visit(Comment);
        if (Reference != null)
            visitor.Visit(Reference);
        if (DefaultValue != null)
            visitor.Visit(DefaultValue);
        if (Extra != null)
            visitor.Visit(Extra);
        if (Filter != null)
            visitor.Visit(Filter);
        if (Setting != null)
            visitor.Visit(Setting);
        if (Fallback != null)
            visitor.Visit(Fallback);
        // Reading Columns here goes through the lazy getter, so walking a node creates any of the
        // three lists that did not exist yet, each empty.
        if (Columns != null)
        {
            foreach (var child in Columns)
            {
                // Null entries in a list are skipped rather than passed to the visitor.
                if (child != null)
                    visitor.Visit(child);
            }
        }
        if (Constraints != null)
        {
            foreach (var child in Constraints)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }
        if (Indexes != null)
        {
            foreach (var child in Indexes)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }
        // Base-class children are visited last, after all of this node's own children.
        base.AcceptChildren(ref visitor);
    }
}
