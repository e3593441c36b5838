/*
 * Defines syntax tree nodes for in-memory table options, IN predicates and index clauses. Each
 * node keeps its children in private fields that are written through init accessors, except
 * IndexStorageParameter and IndexStorageParameterName, which use set accessors. Every accessor
 * that takes a node calls SetParentNode on it, and each array or list accessor does the same for
 * every non-null element. As a result, a tree built with object initializers already has its
 * parent links when construction ends. AcceptChildren passes each non-null child to the visitor in
 * a fixed order and then calls the base AcceptChildren, so the base class's children are reached
 * last; bool and enum values are stored on the node but never visited.
 */
using System.Collections.Immutable;
using Parser.Base;

namespace Parser.Omni.Ast;

#nullable disable

/// <summary>
/// Groups up to five optional in-memory settings. Any subset may be null, and a null slot is
/// neither linked as a child nor visited.
/// </summary>
public sealed class InMemoryAttributes : AstNode
{
    /// <summary>
    /// These backing fields are written only by the init accessors below, so they cannot change
    /// once the object initializer has finished.
    /// </summary>
    private InMemoryDistribute _Distribute;
    private InMemoryDuplicate _Duplicate;
    private InMemoryMemcompress _Memcompress;
    private InMemoryPriority _Priority;
    private InMemorySpatial _Spatial;
    
    public InMemoryAttributes(TextRange textRange) : base(textRange) {  }

    /// <summary>
    /// The accessor stores the value first and then links it to this node. A null value is stored
    /// as is, with no call made on it.
    /// </summary>
    [Child]
    public InMemoryDistribute Distribute { get => _Distribute; init { _Distribute = value; value?.SetParentNode(this);  } }
    [Child]
    public InMemoryDuplicate Duplicate { get => _Duplicate; init { _Duplicate = value; value?.SetParentNode(this);  } }
    [Child]
    public InMemoryMemcompress Memcompress { get => _Memcompress; init { _Memcompress = value; value?.SetParentNode(this);  } }
    [Child]
    public InMemoryPriority Priority { get => _Priority; init { _Priority = value; value?.SetParentNode(this);  } }
    [Child]
    public InMemorySpatial Spatial { get => _Spatial; init { _Spatial = value; value?.SetParentNode(this);  } }

    /// <summary>
    /// NodeName is looked up from NodeNameProvider by a fixed integer key, and each class in this
    /// file passes its own key.
    /// </summary>
    public override string NodeName => NodeNameProvider.GetString(-322539505);

    /// <summary>
    /// Visits Distribute, Duplicate, Memcompress, Priority and Spatial in that order, skipping
    /// nulls. This order comes from the code, not from the nodes' TextRanges. For example, with
    /// only Priority and Distribute set, the visitor sees Distribute first.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (Distribute != null) visitor.Visit(Distribute);
        if (Duplicate != null) visitor.Visit(Duplicate);
        if (Memcompress != null) visitor.Visit(Memcompress);
        if (Priority != null) visitor.Visit(Priority);
        if (Spatial != null) visitor.Visit(Spatial);
    
        // Runs after this node's own children, so anything the base class visits comes last in the
        // walk.
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Pairs one attribute group with per-column entries. The class is not sealed, so a subclass may
/// override AcceptChildren.
/// </summary>
public class InMemoryClause : AstNode
{
    private InMemoryAttributes _Attributes;
    private InMemoryClauseColumn[] _Columns;
    
    public InMemoryClause(TextRange textRange) : base(textRange) {  }

    [Child]
    public InMemoryAttributes Attributes { get => _Attributes; init { _Attributes = value; value?.SetParentNode(this);  } }

    [Child]
    public InMemoryClauseColumn[] Columns { get => _Columns; init {
        _Columns = value;
        if (value != null) { foreach(var item in value) { item?.SetParentNode(this); } }
    } }


    public override string NodeName => NodeNameProvider.GetString(-322539468);

    /// <summary>
    /// Attributes comes first, then each column in array order. With two columns the visitor sees
    /// Attributes, Columns[0], Columns[1].
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (Attributes != null) visitor.Visit(Attributes);
        if (Columns != null) {
            foreach(var item in Columns) { if (item != null) visitor.Visit(item); }
        }
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// One column entry holding an optional Name Identifier and an optional PolicyName StringLiteral.
/// </summary>
public class InMemoryClauseColumn : AstNode
{
    private Identifier _Name;
    private StringLiteral _PolicyName;
    
    public InMemoryClauseColumn(TextRange textRange) : base(textRange) {  }

    [Child]
    public Identifier Name { get => _Name; init { _Name = value; value?.SetParentNode(this);  } }
    [Child]
    public StringLiteral PolicyName { get => _PolicyName; init { _PolicyName = value; value?.SetParentNode(this);  } }

    public override string NodeName => NodeNameProvider.GetString(-322539487);

    /// <summary>
    /// Name is visited before PolicyName, and either one may be missing.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (Name != null) visitor.Visit(Name);
        if (PolicyName != null) visitor.Visit(PolicyName);
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds an optional ServiceName. If it is null, the node still exists and only the base
/// AcceptChildren does any work.
/// </summary>
public sealed class InMemoryDistribute : AstNode
{
    private Identifier _ServiceName;
    
    public InMemoryDistribute(TextRange textRange) : base(textRange) {  }

    [Child]
    public Identifier ServiceName { get => _ServiceName; init { _ServiceName = value; value?.SetParentNode(this);  } }

    public override string NodeName => NodeNameProvider.GetString(-322539452);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (ServiceName != null) visitor.Visit(ServiceName);
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Has no fields and no AcceptChildren override. The node's presence, its TextRange and its
/// NodeName are its whole content, and walking it reaches only what the base class visits.
/// </summary>
public sealed class InMemoryDuplicate : AstNode
{
    
    public InMemoryDuplicate(TextRange textRange) : base(textRange) {  }


    public override string NodeName => NodeNameProvider.GetString(-322539411);
}

/// <summary>
/// Same shape as InMemoryDuplicate: no children of its own, only a TextRange and a NodeName.
/// </summary>
public sealed class InMemoryMemcompress : AstNode
{
    
    public InMemoryMemcompress(TextRange textRange) : base(textRange) {  }


    public override string NodeName => NodeNameProvider.GetString(-322538603);
}

/// <summary>
/// Has the same five optional child slots as InMemoryAttributes, including a Priority slot of its
/// own type, so Priority nodes can nest. A walk keeps descending through nested Priority nodes
/// until one has a null Priority.
/// </summary>
public sealed class InMemoryPriority : AstNode
{
    private InMemoryDistribute _Distribute;
    private InMemoryDuplicate _Duplicate;
    private InMemoryMemcompress _Memcompress;
    private InMemoryPriority _Priority;
    private InMemorySpatial _Spatial;
    
    public InMemoryPriority(TextRange textRange) : base(textRange) {  }

    [Child]
    public InMemoryDistribute Distribute { get => _Distribute; init { _Distribute = value; value?.SetParentNode(this);  } }
    [Child]
    public InMemoryDuplicate Duplicate { get => _Duplicate; init { _Duplicate = value; value?.SetParentNode(this);  } }
    [Child]
    public InMemoryMemcompress Memcompress { get => _Memcompress; init { _Memcompress = value; value?.SetParentNode(this);  } }
    [Child]
    public InMemoryPriority Priority { get => _Priority; init { _Priority = value; value?.SetParentNode(this);  } }
    [Child]
    public InMemorySpatial Spatial { get => _Spatial; init { _Spatial = value; value?.SetParentNode(this);  } }

    public override string NodeName => NodeNameProvider.GetString(-322538565);

    /// <summary>
    /// Same order as InMemoryAttributes.AcceptChildren. A nested Priority is visited before this
    /// node's Spatial, so if the visitor recurses, the whole nested subtree comes before Spatial.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (Distribute != null) visitor.Visit(Distribute);
        if (Duplicate != null) visitor.Visit(Duplicate);
        if (Memcompress != null) visitor.Visit(Memcompress);
        if (Priority != null) visitor.Visit(Priority);
        if (Spatial != null) visitor.Visit(Spatial);
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds an optional ColumnName Identifier, which is its only visited child.
/// </summary>
public sealed class InMemorySpatial : AstNode
{
    private Identifier _ColumnName;
    
    public InMemorySpatial(TextRange textRange) : base(textRange) {  }

    [Child]
    public Identifier ColumnName { get => _ColumnName; init { _ColumnName = value; value?.SetParentNode(this);  } }

    public override string NodeName => NodeNameProvider.GetString(-322538590);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (ColumnName != null) visitor.Visit(ColumnName);
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Works like InMemoryClause, but its columns are bare Identifiers held in an OwnedList instead of
/// an array of column entries.
/// </summary>
public sealed class InMemoryTableClause : AstNode
{
    private InMemoryAttributes _Attributes;
    private OwnedList<Identifier> _Columns;
    
    public InMemoryTableClause(TextRange textRange) : base(textRange) {  }

    /// <summary>
    /// The property is named InMemoryAttributes while its backing field is _Attributes. Code inside
    /// the class that reads the field must use that name.
    /// </summary>
    [Child]
    public InMemoryAttributes InMemoryAttributes { get => _Attributes; init {
        _Attributes = value;
        value?.SetParentNode(this);
    } }

    [Child]
    public OwnedList<Identifier> Columns { get => _Columns; init {
        _Columns = value;
        if (value != null) { foreach(var item in value) { item?.SetParentNode(this); } }
    } }

    public override string NodeName => NodeNameProvider.GetString(-322538548);

    /// <summary>
    /// The attribute group is visited first, then the columns in list order.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (InMemoryAttributes != null) visitor.Visit(InMemoryAttributes);
        if (Columns != null) {
            foreach(var item in Columns) { if (item != null) visitor.Visit(item); }
        }
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// An IN test used as an Expression. It holds the tested Expression and either a Subquery in
/// InQuery or a list in InExpressions. Nothing here requires exactly one of the two to be set, so
/// code reading the node must check both.
/// </summary>
public sealed class InPredicate : Expression
{
    /// <summary>
    /// Not and Type are readonly fields assigned through init accessors, which the language allows.
    /// They are plain values, not nodes, so they are never linked or visited.
    /// </summary>
    private readonly bool _Not;
    private readonly InPredicateType _Type;
    private Expression _Expression;
    private Subquery _InQuery;
    private Expression[] _InExpressions;
    
    public InPredicate(TextRange textRange) : base(textRange) {  }

    [Child]
    public Expression Expression { get => _Expression; init { _Expression = value; value?.SetParentNode(this);  } }
    public bool Not { get => _Not; init { _Not = value;  } }
    [Child]
    public Subquery InQuery { get => _InQuery; init { _InQuery = value; value?.SetParentNode(this);  } }
    [Child]
    public Expression[] InExpressions { get => _InExpressions; init {
        _InExpressions = value;
        if (value != null) { foreach(var item in value) { item?.SetParentNode(this); } }
    } }
    public InPredicateType Type { get => _Type; init { _Type = value;  } }

    public override string NodeName => NodeNameProvider.GetString(-322513322);

    /// <summary>
    /// Visits the tested Expression, then InQuery, then each list element. For example, with a
    /// three-item list and no subquery the visitor sees Expression, InExpressions[0],
    /// InExpressions[1], InExpressions[2]. A visitor that needs the NOT form must read Not from
    /// this node.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (Expression != null) visitor.Visit(Expression);
        if (InQuery != null) visitor.Visit(InQuery);
        if (InExpressions != null) {
            foreach(var item in InExpressions) { if (item != null) visitor.Visit(item); }
        }
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// One entry of an index attribute list, with five optional child clauses and a Type enum. Type is
/// stored next to the children, and the code does not check it against which child is set.
/// </summary>
public class IndexAttributeItem : AstNode
{
    private readonly IndexAttributeItemType _Type;
    private PhysicalAttributesClause _PhysicalAttributes;
    private LoggingClause _Logging;
    private Identifier _TablespaceName;
    private IndexCompression _IndexCompression;
    private ParallelClause _ParallelClause;
    
    public IndexAttributeItem(TextRange textRange) : base(textRange) {  }

    [Child]
    public PhysicalAttributesClause PhysicalAttributes { get => _PhysicalAttributes; init { _PhysicalAttributes = value; value?.SetParentNode(this);  } }
    /// <summary>
    /// Exposed as LoggingClause but backed by the field _Logging.
    /// </summary>
    [Child]
    public LoggingClause LoggingClause { get => _Logging; init { _Logging = value; value?.SetParentNode(this);  } }
    [Child]
    public Identifier TablespaceName { get => _TablespaceName; init { _TablespaceName = value; value?.SetParentNode(this);  } }
    [Child]
    public IndexCompression IndexCompression { get => _IndexCompression; init { _IndexCompression = value; value?.SetParentNode(this);  } }
    [Child]
    public ParallelClause ParallelClause { get => _ParallelClause; init { _ParallelClause = value; value?.SetParentNode(this);  } }
    public IndexAttributeItemType Type { get => _Type; init { _Type = value;  } }

    public override string NodeName => NodeNameProvider.GetString(-322538510);

    /// <summary>
    /// Visits PhysicalAttributes, LoggingClause, TablespaceName, IndexCompression and
    /// ParallelClause in that order, each only when it is non-null.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (PhysicalAttributes != null) visitor.Visit(PhysicalAttributes);
        if (LoggingClause != null) visitor.Visit(LoggingClause);
        if (TablespaceName != null) visitor.Visit(TablespaceName);
        if (IndexCompression != null) visitor.Visit(IndexCompression);
        if (ParallelClause != null) visitor.Visit(ParallelClause);
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Wraps an ordered array of IndexAttributeItem entries. The array order is the order in which the
/// visitor sees them.
/// </summary>
public class IndexAttributes : AstNode
{
    private IndexAttributeItem[] _Items;
    
    public IndexAttributes(TextRange textRange) : base(textRange) {  }

    /// <summary>
    /// Links each non-null item at initialization. An empty array gives a node that visits nothing
    /// except through the base class.
    /// </summary>
    [Child]
    public IndexAttributeItem[] Items { get => _Items; init {
        _Items = value;
        if (value != null) { foreach(var item in value) { item?.SetParentNode(this); } }
    } }

    public override string NodeName => NodeNameProvider.GetString(-322538725);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (Items != null) {
            foreach(var item in Items) { if (item != null) visitor.Visit(item); }
        }
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// One indexed column, holding a Name, a Descending flag and an optional ColumnSizeMySql literal.
/// Descending is a bool, not a node, so a visitor must read it from this node rather than expect it
/// as a child.
/// </summary>
public sealed class IndexColName : AstNode
{
    private readonly bool _Descending;
    private Identifier _Name;
    private IntegerLiteral _ColumnSizeMySql;
    
    public IndexColName(TextRange textRange) : base(textRange) {  }

    [Child]
    public Identifier Name { get => _Name; init { _Name = value; value?.SetParentNode(this);  } }
    public bool Descending { get => _Descending; init { _Descending = value;  } }
    [Child]
    public IntegerLiteral ColumnSizeMySql { get => _ColumnSizeMySql; init { _ColumnSizeMySql = value; value?.SetParentNode(this);  } }

    public override string NodeName => NodeNameProvider.GetString(-322538747);

    /// <summary>
    /// Name is visited before ColumnSizeMySql. If ColumnSizeMySql is null, only Name is visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (Name != null) visitor.Visit(Name);
        if (ColumnSizeMySql != null) visitor.Visit(ColumnSizeMySql);
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds two optional compression children, and both may be set at once. The class is not sealed.
/// </summary>
public class IndexCompression : AstNode
{
    private AdvancedIndexCompression _AdvancedIndexCompression;
    private PrefixCompression _PrefixCompression;
    
    public IndexCompression(TextRange textRange) : base(textRange) {  }

    [Child]
    public AdvancedIndexCompression AdvancedIndexCompression { get => _AdvancedIndexCompression; init { _AdvancedIndexCompression = value; value?.SetParentNode(this);  } }
    [Child]
    public PrefixCompression PrefixCompression { get => _PrefixCompression; init { _PrefixCompression = value; value?.SetParentNode(this);  } }

    public override string NodeName => NodeNameProvider.GetString(-322538704);

    /// <summary>
    /// AdvancedIndexCompression is always visited before PrefixCompression when both are present.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (AdvancedIndexCompression != null) visitor.Visit(AdvancedIndexCompression);
        if (PrefixCompression != null) visitor.Visit(PrefixCompression);
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A Type enum plus three optional value slots. The code does not tie the slot that gets filled to
/// Type, so consumers read Type to know whether to expect OnOffValue, FillFactorValue or
/// MaxDopValue.
/// </summary>
public sealed class IndexOption : AstNode
{
    private readonly IndexOptionType _Type;
    private OnOff _OnOffValue;
    private IntegerLiteral _FillFactorValue;
    private IntegerLiteral _MaxDopValue;
    
    public IndexOption(TextRange textRange) : base(textRange) {  }

    [Child]
    public OnOff OnOffValue { get => _OnOffValue; init { _OnOffValue = value; value?.SetParentNode(this);  } }
    [Child]
    public IntegerLiteral FillFactorValue { get => _FillFactorValue; init { _FillFactorValue = value; value?.SetParentNode(this);  } }
    [Child]
    public IntegerLiteral MaxDopValue { get => _MaxDopValue; init { _MaxDopValue = value; value?.SetParentNode(this);  } }
    public IndexOptionType Type { get => _Type; init { _Type = value;  } }

    public override string NodeName => NodeNameProvider.GetString(-322538661);

    /// <summary>
    /// Visits OnOffValue, FillFactorValue and MaxDopValue in that order. Usually only the slot
    /// matching Type is non-null, but the code visits any that are set.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (OnOffValue != null) visitor.Visit(OnOffValue);
        if (FillFactorValue != null) visitor.Visit(FillFactorValue);
        if (MaxDopValue != null) visitor.Visit(MaxDopValue);
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds an optional ColumnName Identifier and an optional SegmentAttributesClause.
/// </summary>
public sealed class IndexOrgOverflowClause : AstNode
{
    private Identifier _ColumnName;
    private SegmentAttributesClause _SegmentAttributes;
    
    public IndexOrgOverflowClause(TextRange textRange) : base(textRange) {  }

    [Child]
    public Identifier ColumnName { get => _ColumnName; init { _ColumnName = value; value?.SetParentNode(this);  } }
    [Child]
    public SegmentAttributesClause SegmentAttributes { get => _SegmentAttributes; init { _SegmentAttributes = value; value?.SetParentNode(this);  } }

    public override string NodeName => NodeNameProvider.GetString(-322538679);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        // ColumnName is visited before SegmentAttributes.
        if (ColumnName != null) visitor.Visit(ColumnName);
        if (SegmentAttributes != null) visitor.Visit(SegmentAttributes);
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Combines an optional overflow clause with an array of items.
/// </summary>
public sealed class IndexOrgTableClause : AstNode
{
    private IndexOrgOverflowClause _IndexOrgOverflow;
    private IndexOrgTableClauseItem[] _Items;
    
    public IndexOrgTableClause(TextRange textRange) : base(textRange) {  }

    [Child]
    public IndexOrgOverflowClause IndexOrgOverflow { get => _IndexOrgOverflow; init { _IndexOrgOverflow = value; value?.SetParentNode(this);  } }
    [Child]
    public IndexOrgTableClauseItem[] Items { get => _Items; init {
        _Items = value;
        if (value != null) { foreach(var item in value) { item?.SetParentNode(this); } }
    } }

    public override string NodeName => NodeNameProvider.GetString(-322538646);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        // The overflow clause is visited before every item, whatever the TextRanges say. With one
        // overflow clause and two items the visitor sees IndexOrgOverflow, Items[0], Items[1].
        if (IndexOrgOverflow != null) visitor.Visit(IndexOrgOverflow);
        if (Items != null) {
            foreach(var item in Items) { if (item != null) visitor.Visit(item); }
        }
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// One item with a Type enum and three optional children: MappingTable, IndexCompression and
/// PctInteger. Type is not checked against which child is present.
/// </summary>
public sealed class IndexOrgTableClauseItem : AstNode
{
    private readonly IndexOrgTableClauseItemType _Type;
    private MappingTableClause _MappingTable;
    private IndexCompression _IndexCompression;
    private IntegerLiteral _PctInteger;
    
    public IndexOrgTableClauseItem(TextRange textRange) : base(textRange) {  }

    [Child]
    public MappingTableClause MappingTable { get => _MappingTable; init { _MappingTable = value; value?.SetParentNode(this);  } }
    [Child]
    public IndexCompression IndexCompression { get => _IndexCompression; init { _IndexCompression = value; value?.SetParentNode(this);  } }
    [Child]
    public IntegerLiteral PctInteger { get => _PctInteger; init { _PctInteger = value; value?.SetParentNode(this);  } }
    public IndexOrgTableClauseItemType Type { get => _Type; init { _Type = value;  } }

    public override string NodeName => NodeNameProvider.GetString(-322538864);

    /// <summary>
    /// Visits MappingTable, IndexCompression and PctInteger in that order, skipping nulls.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (MappingTable != null) visitor.Visit(MappingTable);
        if (IndexCompression != null) visitor.Visit(IndexCompression);
        if (PctInteger != null) visitor.Visit(PctInteger);
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// A Type enum plus an optional tablespace Identifier and two optional arrays, one of storage
/// parameters and one of FullName columns.
/// </summary>
public sealed class IndexParameters : AstNode
{
    private readonly IndexParameterType _Type;
    private Identifier _TableSpace;
    private IndexStorageParameter[] _IndexStorageParameters;
    private FullName[] _Columns;
    
    public IndexParameters(TextRange textRange) : base(textRange) {  }

    [Child]
    public Identifier TableSpace { get => _TableSpace; init { _TableSpace = value; value?.SetParentNode(this);  } }
    public IndexParameterType Type { get => _Type; init { _Type = value;  } }
    [Child]
    public IndexStorageParameter[] IndexStorageParameters { get => _IndexStorageParameters; init {
        _IndexStorageParameters = value;
        if (value != null) { foreach(var item in value) { item?.SetParentNode(this); } }
    } }
    [Child]
    public FullName[] Columns { get => _Columns; init {
        _Columns = value;
        if (value != null) { foreach(var item in value) { item?.SetParentNode(this); } }
    } }

    public override string NodeName => NodeNameProvider.GetString(-322538830);

    /// <summary>
    /// Visits TableSpace first, then all storage parameters, then all columns. Every storage
    /// parameter therefore comes before any column, even when the two arrays overlap in the source
    /// text.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (TableSpace != null) visitor.Visit(TableSpace);
        if (IndexStorageParameters != null) {
            foreach(var item in IndexStorageParameters) { if (item != null) visitor.Visit(item); }
        }
        if (Columns != null) {
            foreach(var item in Columns) { if (item != null) visitor.Visit(item); }
        }
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Derives from Subclause rather than directly from AstNode, so the base.AcceptChildren call at the
/// end runs Subclause's version.
/// </summary>
public class IndexPartitioningClause : Subclause
{
    private Identifier _Partition;
    private SegmentAttributesClause _SegmentAttributes;
    private OwnedList<Expression> _Expressions;
    
    public IndexPartitioningClause(TextRange textRange) : base(textRange) {  }

    [Child]
    public Identifier Partition { get => _Partition; init { _Partition = value; value?.SetParentNode(this);  } }
    [Child]
    public SegmentAttributesClause SegmentAttributes { get => _SegmentAttributes; init { _SegmentAttributes = value; value?.SetParentNode(this);  } }
    [Child]
    public OwnedList<Expression> Expressions { get => _Expressions; init {
        _Expressions = value;
        if (value != null) { foreach(var item in value) { item?.SetParentNode(this); } }
    } }

    public override string NodeName => NodeNameProvider.GetString(-322538788);

    /// <summary>
    /// Visits Partition, then SegmentAttributes, then each expression in list order.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (Partition != null) visitor.Visit(Partition);
        if (SegmentAttributes != null) visitor.Visit(SegmentAttributes);
        if (Expressions != null) {
            foreach(var item in Expressions) { if (item != null) visitor.Visit(item); }
        }
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Also derives from Subclause. It holds an optional domain index clause, an optional XML index
/// clause and an array of property items, and nothing here makes them exclusive of each other.
/// </summary>
public class IndexProperties : Subclause
{
    private DomainIndexClause _DomainIndex;
    private XmlIndexClause _XmlIndex;
    private IndexPropertiesItem[] _Items;
    
    public IndexProperties(TextRange textRange) : base(textRange) {  }

    [Child]
    public DomainIndexClause DomainIndex { get => _DomainIndex; init { _DomainIndex = value; value?.SetParentNode(this);  } }
    [Child]
    public XmlIndexClause XmlIndex { get => _XmlIndex; init { _XmlIndex = value; value?.SetParentNode(this);  } }
    [Child]
    public IndexPropertiesItem[] Items { get => _Items; init {
        _Items = value;
        if (value != null) { foreach(var item in value) { item?.SetParentNode(this); } }
    } }

    public override string NodeName => NodeNameProvider.GetString(-322538754);

    /// <summary>
    /// Visits DomainIndex, then XmlIndex, then the items in array order, each only when it is
    /// non-null.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (DomainIndex != null) visitor.Visit(DomainIndex);
        if (XmlIndex != null) visitor.Visit(XmlIndex);
        if (Items != null) {
            foreach(var item in Items) { if (item != null) visitor.Visit(item); }
        }
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// One property item with three optional child slots. The class is not sealed.
/// </summary>
public class IndexPropertiesItem : AstNode
{
    private GlobalPartitionedIndex _GlobalPartitionedIndex;
    private IndexAttributes _IndexAttributes;
    private LocalPartitionedIndex _LocalPartitionedIndex;
    
    public IndexPropertiesItem(TextRange textRange) : base(textRange) {  }

    [Child]
    public GlobalPartitionedIndex GlobalPartitionedIndex { get => _GlobalPartitionedIndex; init { _GlobalPartitionedIndex = value; value?.SetParentNode(this);  } }
    [Child]
    public IndexAttributes IndexAttributes { get => _IndexAttributes; init { _IndexAttributes = value; value?.SetParentNode(this);  } }
    [Child]
    public LocalPartitionedIndex LocalPartitionedIndex { get => _LocalPartitionedIndex; init { _LocalPartitionedIndex = value; value?.SetParentNode(this);  } }

    public override string NodeName => NodeNameProvider.GetString(-322538776);

    /// <summary>
    /// Visits GlobalPartitionedIndex, then IndexAttributes, then LocalPartitionedIndex.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (GlobalPartitionedIndex != null) visitor.Visit(GlobalPartitionedIndex);
        if (IndexAttributes != null) visitor.Visit(IndexAttributes);
        if (LocalPartitionedIndex != null) visitor.Visit(LocalPartitionedIndex);
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Unlike the other nodes in this file, it uses set accessors, so Value, IndexStorageParameterName
/// and Type can be reassigned after construction. Each assignment of a non-null node links that
/// node to this parent. Type here and Type on IndexStorageParameterName are stored separately, and
/// no code here keeps them in step.
/// </summary>
public sealed class IndexStorageParameter : AstNode
{
    private IndexStorageParameterType _Type;
    private Expression _Value;
    private IndexStorageParameterName _IndexStorageParameterName;
    
    public IndexStorageParameter(TextRange textRange) : base(textRange) {  }

    [Child]
    public Expression Value { get => _Value; set { _Value = value; value?.SetParentNode(this);  } }
    [Child]
    public IndexStorageParameterName IndexStorageParameterName { get => _IndexStorageParameterName; set { _IndexStorageParameterName = value; value?.SetParentNode(this);  } }
    public IndexStorageParameterType Type { get => _Type; set { _Type = value;  } }

    public override string NodeName => NodeNameProvider.GetString(-322538994);

    /// <summary>
    /// Value is visited before IndexStorageParameterName, even though the name usually precedes the
    /// value in text.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (Value != null) visitor.Visit(Value);
        if (IndexStorageParameterName != null) visitor.Visit(IndexStorageParameterName);
    
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds only a settable Type and has no children. It keeps the base AcceptChildren, so walking it
/// visits only what the base class visits.
/// </summary>
public sealed class IndexStorageParameterName : AstNode
{
    private IndexStorageParameterType _Type;
    
    public IndexStorageParameterName(TextRange textRange) : base(textRange) {  }

    public IndexStorageParameterType Type { get => _Type; set { _Type = value;  } }

    public override string NodeName => NodeNameProvider.GetString(-322538958);
}

/// <summary>
/// Holds an array of tablespace Identifiers and an array of subpartition items.
/// </summary>
public class IndexSubpartitionClause : AstNode
{
    private Identifier[] _StoreInTablespaces;
    private IndexSubpartitionClauseItem[] _Items;
    
    public IndexSubpartitionClause(TextRange textRange) : base(textRange) {  }

    [Child]
    public Identifier[] StoreInTablespaces { get => _StoreInTablespaces; init {
        _StoreInTablespaces = value;
        if (value != null) { foreach(var item in value) { item?.SetParentNode(this); } }
    } }
    [Child]
    public IndexSubpartitionClauseItem[] Items { get => _Items; init {
        _Items = value;
        if (value != null) { foreach(var item in value) { item?.SetParentNode(this); } }
    } }

    public override string NodeName => NodeNameProvider.GetString(-322538926);

    /// <summary>
    /// Visits every StoreInTablespaces entry before any item. With two tablespaces and one item the
    /// visitor sees StoreInTablespaces[0], StoreInTablespaces[1], Items[0], and then the base
    /// class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {
        if (StoreInTablespaces != null) {
            foreach(var item in StoreInTablespaces) { if (item != null) visitor.Visit(item); }
        }
        if (Items != null) {
            foreach(var item in Items) { if (item != null) visitor.Visit(item); }
        }
    
        base.AcceptChildren(ref visitor);
    }
}
