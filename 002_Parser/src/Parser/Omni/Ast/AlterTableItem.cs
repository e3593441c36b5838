/*
 * Holds one action inside an ALTER TABLE statement: a kind tag plus whichever optional pieces that
 * action uses, such as a column definition, index, constraint, partition bound, old and new names,
 * tablespaces or column names. Assigning any child-typed property records this item as the new
 * node's parent, so the tree can be walked upward as well as downward. AcceptChildren hands every
 * non-null child to the visitor in a fixed order, then the constraint name list, then the base
 * class's children.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public sealed class AlterTableItem : AstNode
{
    public AlterTableItem(
        TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Names the kind of alteration. The class does not check it against which optional properties
    /// are set, so readers choose which properties to read from this value.
    /// </summary>
    public AlterTableItemType Type { get; init; }

    [Child] public ColumnDefinition? Column
    {
        get;
        // Init-only, so Column, Index and Constraint can only be given in an object initializer,
        // and each assignment there also makes this item the parent.
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public TableIndex? Index
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public TableConstraint? Constraint
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public bool WithCheck { get; set; }
    public bool WithNoCheck { get; set; }

    /// <summary>
    /// Null entries are allowed and are skipped both when parenting and when visiting. For example,
    /// an array [a, null, b] links and visits only a and b.
    /// </summary>
    [Child] public FullName[]? ConstraintItems
    {
        get;
        set
        {
            field = value;
            if (value != null)
            {
                foreach (var i in value)
                {
                    i?.SetParentNode(this);
                }
            }
        }
    }

    public bool IfExists { get; set; }

    public bool Only { get; set; }

    /// <summary>
    /// From here on the child properties use set rather than init, so a builder can fill them after
    /// construction. Each assignment makes this item the new node's parent.
    /// </summary>
    [Child] public Identifier? PartitionName
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public AttachPartitionType AttachPartitionType { get; set; }

    [Child] public PartitionBoundSpec? PartitionBoundSpec
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public FullName? NewName
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public FullName? OldName
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Identifier? OldTablespaceName
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Identifier? NewTablespaceName
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Identifier? ColumnName
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Identifier? NewColumnName
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public bool NotNull { get; set; }

    public override string NodeName => nameof(AlterTableItem);

    /// <summary>
    /// The order is Column, Index, Constraint, the partition, name, tablespace and column-name
    /// children, then the ConstraintItems entries, even though ConstraintItems is declared earlier.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Column != null)
        {
            visitor.Visit(Column);
        }

        if (Index != null)
        {
            visitor.Visit(Index);
        }

        if (Constraint != null)
        {
            visitor.Visit(Constraint);
        }

        if (PartitionName != null)
        {
            visitor.Visit(PartitionName);
        }

        if (PartitionBoundSpec != null)
        {
            visitor.Visit(PartitionBoundSpec);
        }

        if (NewName != null)
        {
            visitor.Visit(NewName);
        }

        if (OldName != null)
        {
            visitor.Visit(OldName);
        }

        if (OldTablespaceName != null)
        {
            visitor.Visit(OldTablespaceName);
        }

        if (NewTablespaceName != null)
        {
            visitor.Visit(NewTablespaceName);
        }

        if (ColumnName != null)
        {
            visitor.Visit(ColumnName);
        }

        if (NewColumnName != null)
        {
            visitor.Visit(NewColumnName);
        }

        if (ConstraintItems != null)
        {
            foreach (var c in ConstraintItems)
            {
                if (c != null)
                {
                    visitor.Visit(c);
                }
            }
        }

        // Called last, so the base node's own children come after the ones declared here.
        base.AcceptChildren(ref visitor);
    }
}
