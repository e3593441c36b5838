/*
 * Holds one parsed table partitioning clause as a tree node. The builder fills only the child
 * slots the clause uses, through init setters, and each setter makes this node the parent of what
 * it receives, so a walk upward from any part reaches this clause. The PartitionByListAutomatic
 * flag and the Type value sit outside the child set, and no visitor ever sees them. AcceptChildren
 * hands the thirteen single children to the visitor first, then the ten arrays element by element.
 * It skips null slots and null elements, and calls the base class last.
 */
using System;
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


/// <summary>
/// A sealed node whose child properties are all optional. Nothing here checks which of them are set
/// against Type, so any combination the builder supplies is stored and walked as given.
/// </summary>
public sealed class TablePartitioningClauses : AstNode
{
    /// <summary>
    /// The two readonly fields are assigned only through their init accessors, so the flag and the
    /// clause kind are fixed once the object initializer finishes.
    /// </summary>
    private readonly bool partitionByListAutomatic;
    private readonly TablePartitioningClausesType type;
    /// <summary>
    /// These backing fields are written only inside init accessors, so the links from this node to
    /// its children cannot change after construction.
    /// </summary>
    private ConsistentHashWithSubpartitions? consistentHashWithSubpartitions;
    private PartitionsetClauses? partitionsetClauses;
    private ReferencePartitioning? referencePartitioning;
    private SystemPartitioning? systemPartitioning;
    private HashPartitionsByQuantity? hashPartitionsByQuantity;
    private Identifier? constraintName;
    private IndividualHashPartitions? individualHashPartitions;
    private IntegerLiteral? value;
    private SubpartitionBy? subpartitionBy;
    private Expression? expression;
    private Identifier? listColumn;
    private SubpartitionTemplate? subpartitionTemplate;
    private Identifier? transition;
    /// <summary>
    /// The array-valued children are stored as the same array objects the builder passes in. They
    /// may hold null entries, and both the setters and AcceptChildren pass over those entries.
    /// </summary>
    private Identifier[]? columns;
    private Identifier[]? hashColumns;
    private Identifier[]? rangeSetColumns;
    private Identifier[]? subPartitionColumns;
    private ListPartitionDesc[]? listDescriptors;
    private RangePartitionDesc[]? rangeDescriptors;
    private ReferencePartitionDesc[]? referenceDescriptors;
    private ListPartitionsetDesc[]? listPartitionsetDescriptors;
    private RangePartitionsetDesc[]? rangePartitionsetDescriptors;
    private Identifier[]? tablespaces;

    public TablePartitioningClauses(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// Each single-child init stores the value and, only when it is non-null, points its parent at
    /// this node. Assigning null leaves the slot empty without error.
    /// </summary>
    [Child]
    public ConsistentHashWithSubpartitions? ConsistentHashWithSubpartitions { get => consistentHashWithSubpartitions;
        init
        {
            this.consistentHashWithSubpartitions = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public PartitionsetClauses? PartitionsetClauses { get => partitionsetClauses;
        init
        {
            this.partitionsetClauses = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public ReferencePartitioning? ReferencePartitioning { get => referencePartitioning;
        init
        {
            this.referencePartitioning = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public SystemPartitioning? SystemPartitioning { get => systemPartitioning;
        init
        {
            this.systemPartitioning = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public HashPartitionsByQuantity? HashPartitionsByQuantity { get => hashPartitionsByQuantity;
        init
        {
            this.hashPartitionsByQuantity = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public Identifier? ConstraintName { get => constraintName;
        init
        {
            this.constraintName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public IndividualHashPartitions? IndividualHashPartitions { get => individualHashPartitions;
        init
        {
            this.individualHashPartitions = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Inside this init accessor the bare name value is the incoming IntegerLiteral and this.value
    /// is the field. In the getter no such parameter exists, so value there reads the field.
    /// </summary>
    [Child]
    public IntegerLiteral? Value { get => value;
        init
        {
            this.value = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public SubpartitionBy? SubpartitionBy { get => subpartitionBy;
        init
        {
            this.subpartitionBy = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public Expression? Expression { get => expression;
        init
        {
            this.expression = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public Identifier? ListColumn { get => listColumn;
        init
        {
            this.listColumn = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public SubpartitionTemplate? SubpartitionTemplate { get => subpartitionTemplate;
        init
        {
            this.subpartitionTemplate = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public Identifier? Transition { get => transition;
        init
        {
            this.transition = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Array setters parent each non-null element one by one. For example, [a, null, b] keeps all
    /// three slots, but only a and b get this node as parent. An empty array stores nothing to
    /// parent.
    /// </summary>
    [Child]
    public Identifier[]? Columns { get => columns;
        init
        {
            columns = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier[]? HashColumns { get => hashColumns;
        init
        {
            hashColumns = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier[]? RangeSetColumns { get => rangeSetColumns;
        init
        {
            rangeSetColumns = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier[]? SubPartitionColumns { get => subPartitionColumns;
        init
        {
            subPartitionColumns = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public ListPartitionDesc[]? ListDescriptors { get => listDescriptors;
        init
        {
            listDescriptors = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public RangePartitionDesc[]? RangeDescriptors { get => rangeDescriptors;
        init
        {
            rangeDescriptors = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public ReferencePartitionDesc[]? ReferenceDescriptors { get => referenceDescriptors;
        init
        {
            referenceDescriptors = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public ListPartitionsetDesc[]? ListPartitionsetDescriptors { get => listPartitionsetDescriptors;
        init
        {
            listPartitionsetDescriptors = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public RangePartitionsetDesc[]? RangePartitionsetDescriptors { get => rangePartitionsetDescriptors;
        init
        {
            rangePartitionsetDescriptors = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier[]? Tablespaces { get => tablespaces;
        init
        {
            tablespaces = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    /// <summary>
    /// This flag and Type have neither the Child attribute nor a SetParentNode call, since neither
    /// holds a node.
    /// </summary>
    public bool PartitionByListAutomatic { get => partitionByListAutomatic;
        init
        {
            this.partitionByListAutomatic = value;
        }
    }

    public TablePartitioningClausesType Type { get => type;
        init
        {
            this.type = value;
        }
    }

    /// <summary>
    /// The name is the same constant whatever Type holds.
    /// </summary>
    public override string NodeName => "TablePartitioningClauses";

    /// <summary>
    /// Visits children in a fixed order written out by hand: the single-node slots in declaration
    /// order, then the arrays in declaration order. Adding or reordering a child property therefore
    /// also needs an edit here, or the new child is never walked.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.ConsistentHashWithSubpartitions != null)
        {
            visitor.Visit(this.ConsistentHashWithSubpartitions);
        }
        if (this.PartitionsetClauses != null)
        {
            visitor.Visit(this.PartitionsetClauses);
        }
        if (this.ReferencePartitioning != null)
        {
            visitor.Visit(this.ReferencePartitioning);
        }
        if (this.SystemPartitioning != null)
        {
            visitor.Visit(this.SystemPartitioning);
        }
        if (this.HashPartitionsByQuantity != null)
        {
            visitor.Visit(this.HashPartitionsByQuantity);
        }
        // ConstraintName and Value fall between the partitioning-method nodes because they are
        // declared there. A visitor sees them in this order, not in the order the parts appear in
        // the SQL text.
        if (this.ConstraintName != null)
        {
            visitor.Visit(this.ConstraintName);
        }
        if (this.IndividualHashPartitions != null)
        {
            visitor.Visit(this.IndividualHashPartitions);
        }
        if (this.Value != null)
        {
            visitor.Visit(this.Value);
        }
        if (this.SubpartitionBy != null)
        {
            visitor.Visit(this.SubpartitionBy);
        }
        if (this.Expression != null)
        {
            visitor.Visit(this.Expression);
        }
        if (this.ListColumn != null)
        {
            visitor.Visit(this.ListColumn);
        }
        if (this.SubpartitionTemplate != null)
        {
            visitor.Visit(this.SubpartitionTemplate);
        }
        if (this.Transition != null)
        {
            visitor.Visit(this.Transition);
        }
        // Array elements are visited in index order. A null element is skipped instead of being
        // passed to the visitor, so visitors never need a null check for array entries.
        if (this.Columns != null)
        {
            foreach (var item in this.Columns)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.HashColumns != null)
        {
            foreach (var item in this.HashColumns)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.RangeSetColumns != null)
        {
            foreach (var item in this.RangeSetColumns)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.SubPartitionColumns != null)
        {
            foreach (var item in this.SubPartitionColumns)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.ListDescriptors != null)
        {
            foreach (var item in this.ListDescriptors)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.RangeDescriptors != null)
        {
            foreach (var item in this.RangeDescriptors)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.ReferenceDescriptors != null)
        {
            foreach (var item in this.ReferenceDescriptors)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.ListPartitionsetDescriptors != null)
        {
            foreach (var item in this.ListPartitionsetDescriptors)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.RangePartitionsetDescriptors != null)
        {
            foreach (var item in this.RangePartitionsetDescriptors)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        // Tablespaces is the last array walked, after all partition and partitionset descriptors.
        if (this.Tablespaces != null)
        {
            foreach (var item in this.Tablespaces)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        // The base traversal runs after every child declared here has been visited.
        base.AcceptChildren(ref visitor);
    }
}
