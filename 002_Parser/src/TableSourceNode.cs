/*
 * Represents one table source of a query as a syntax-tree node: a kind value plus up to sixteen
 * optional child clauses, each of which becomes this node's child when it is assigned. The kind,
 * set through SetSourceType, drives ContextInfos, which returns the binding contexts of either the
 * joined-table child or the table reference's name. Both the kind and the matching child must
 * therefore be set before ContextInfos is read. AcceptChildren walks every present child in a
 * fixed order and then hands over to the base class.
 */
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.Base.Binding;
using Parser.TSQL.Base;

internal sealed class TableSourceNode : AstNode
{
    public TableSourceNode(TextRange sourceRange) : base(sourceRange)
    {
    }

    /// <summary>
    /// Holds the kind given to SetSourceType, and nothing else here changes it; ContextInfos
    /// accepts only JoinedTable and TableNameAlias.
    /// </summary>
    private TableSourceType sourceType;

    internal TableSourceType GetSourceType()
    {
        return sourceType;
    }

    internal void SetSourceType(TableSourceType value)
    {
        sourceType = value;
    }

    #region Properties

    private NamedObjectReference tableReference;

    [Child]
    internal NamedObjectReference TableReference
    {
        get => tableReference;
        // Every child setter follows this pattern: the field is replaced first, and then a
        // non-null value is told that this node is its parent, so upward walks from the child
        // reach this table source; assigning null just empties the slot.
        set
        {
            tableReference = value;
            value?.SetParentNode(this);
        }
    }

    private FullTextSearchNode joinHints;

    [Child]
    internal FullTextSearchNode JoinHints
    {
        get => joinHints;
        set
        {
            joinHints = value;
            value?.SetParentNode(this);
        }
    }

    private TripleOperandNode pivotClause;

    [Child]
    internal TripleOperandNode PivotClause
    {
        get => pivotClause;
        set
        {
            pivotClause = value;
            value?.SetParentNode(this);
        }
    }

    private MultiPartNode unpivotClause;

    [Child]
    internal MultiPartNode UnpivotClause
    {
        get => unpivotClause;
        set
        {
            unpivotClause = value;
            value?.SetParentNode(this);
        }
    }

    private DerivedTableNode sampleClause;

    [Child]
    internal DerivedTableNode SampleClause
    {
        get => sampleClause;
        set
        {
            sampleClause = value;
            value?.SetParentNode(this);
        }
    }

    private ContextMergeNode joinedTable;

    [Child]
    internal ContextMergeNode JoinedTable
    {
        get => joinedTable;
        set
        {
            joinedTable = value;
            value?.SetParentNode(this);
        }
    }

    private ThreePartNode2 hintClause;

    [Child]
    internal ThreePartNode2 HintClause
    {
        get => hintClause;
        set
        {
            hintClause = value;
            value?.SetParentNode(this);
        }
    }

    private UnpivotClause2 forClause;

    [Child]
    internal UnpivotClause2 ForClause
    {
        get => forClause;
        set
        {
            forClause = value;
            value?.SetParentNode(this);
        }
    }

    private ColumnSetNode withClause;

    [Child]
    internal ColumnSetNode WithClause
    {
        get => withClause;
        set
        {
            withClause = value;
            value?.SetParentNode(this);
        }
    }

    private BinaryOperandNode whereClause;

    [Child]
    internal BinaryOperandNode WhereClause
    {
        get => whereClause;
        set
        {
            whereClause = value;
            value?.SetParentNode(this);
        }
    }

    private TableOptionsNode5 tailClause;

    [Child]
    internal TableOptionsNode5 TailClause
    {
        get => tailClause;
        set
        {
            tailClause = value;
            value?.SetParentNode(this);
        }
    }

    private ContextMergeNode operandTable;

    [Child]
    internal ContextMergeNode OperandTable
    {
        get => operandTable;
        set
        {
            operandTable = value;
            value?.SetParentNode(this);
        }
    }

    private CompoundNode optionClause;

    [Child]
    internal CompoundNode OptionClause
    {
        get => optionClause;
        set
        {
            optionClause = value;
            value?.SetParentNode(this);
        }
    }

    private TripleChildNode orderClause;

    [Child]
    internal TripleChildNode OrderClause
    {
        get => orderClause;
        set
        {
            orderClause = value;
            value?.SetParentNode(this);
        }
    }

    private QuadPartNode lockClause;

    [Child]
    internal QuadPartNode LockClause
    {
        get => lockClause;
        set
        {
            lockClause = value;
            value?.SetParentNode(this);
        }
    }

    private AssignmentNode3 annotationNode;

    [Child]
    internal AssignmentNode3 AnnotationNode
    {
        get => annotationNode;
        set
        {
            annotationNode = value;
            value?.SetParentNode(this);
        }
    }

    #endregion

    #region Properties

    /// <summary>
    /// Yields the names this table source makes visible to binding, chosen by the kind rather than
    /// by which children happen to be set.
    /// </summary>
    internal IEnumerable<ContextInfo> ContextInfos
    {
        get
        {
            switch (GetSourceType())
            {
                // A joined table forwards to its ContextMergeNode child, which must be non-null
                // here or the call throws NullReferenceException.
                case TableSourceType.JoinedTable:
                    return JoinedTable.GetContextInfos();

                // A named table exposes exactly one context, the Info of its reference's Name,
                // wrapped in a one-item list; TableReference and its Name must both be non-null.
                case TableSourceType.TableNameAlias:
                    return new SingleItemList<ContextInfo>(TableReference.Name.Info);

                default:
                    // Every other kind throws ArgumentOutOfRangeException with the current kind as
                    // the actual value, so callers must not read ContextInfos for those kinds.
                    throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), GetSourceType(), null);
            }
        }
    }

    public override string NodeName => StringResolver.GetString(-322506812);

    #endregion

    #region Accept methods

    /// <summary>
    /// Visits the children in declared order, from TableReference through AnnotationNode, and skips
    /// unset ones; the base call comes last, so the base class's children are visited after these.
    /// The visitor is passed by ref, so a struct visitor's state carries from one child to the
    /// next. Reordering these checks changes the order that every visitor sees.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableReference != null)
            visitor.Visit(TableReference);
        if (JoinHints != null)
            visitor.Visit(JoinHints);
        if (PivotClause != null)
            visitor.Visit(PivotClause);
        if (UnpivotClause != null)
            visitor.Visit(UnpivotClause);
        if (SampleClause != null)
            visitor.Visit(SampleClause);
        if (JoinedTable != null)
            visitor.Visit(JoinedTable);
        if (HintClause != null)
            visitor.Visit(HintClause);
        if (ForClause != null)
            visitor.Visit(ForClause);
        if (WithClause != null)
            visitor.Visit(WithClause);
        if (WhereClause != null)
            visitor.Visit(WhereClause);
        if (TailClause != null)
            visitor.Visit(TailClause);
        if (OperandTable != null)
            visitor.Visit(OperandTable);
        if (OptionClause != null)
            visitor.Visit(OptionClause);
        if (OrderClause != null)
            visitor.Visit(OrderClause);
        if (LockClause != null)
            visitor.Visit(LockClause);
        if (AnnotationNode != null)
            visitor.Visit(AnnotationNode);

        base.AcceptChildren(ref visitor);
    }

    #endregion
}
