/*
 * Node for a resource-pool item. It stores an item kind and an affinity-scheduler kind as plain
 * enum fields, seven optional expression children for CPU, memory and IOPS limits, and two owned
 * lists of pair nodes for CPU and IO affinity. Setters make this node the parent of what they
 * receive, and the lists own their entries and are created on first read. Traversal visits the
 * seven expressions, then each CPU affinity, then each IO affinity, then the base node's children.
 */
using System.Collections.Concurrent;
using System.Collections.Immutable;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class ResourcePoolDefinition : Parser.Base.AstNode
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="range">Text range</param>
    public ResourcePoolDefinition(Parser.Base.TextRange range) : base(range)
    {
    }

    #endregion

    #region Methods

    /// <summary>
    /// Stored as given; nothing ties the item kind to which option children are filled.
    /// </summary>
    internal Parser.TSQL.Base.ResourcePoolItemType GetItemType()
    {
        return _resourcePoolItemType;
    }

    internal void SetItemType(Parser.TSQL.Base.ResourcePoolItemType value)
    {
        _resourcePoolItemType = value;
    }

    /// <summary>
    /// Reads _affinitySchedulerType, which is independent of the item kind and of whether either
    /// affinity list has entries.
    /// </summary>
    internal Parser.TSQL.Base.ResourcePoolItemAffinitySchedulerType GetAffinityScheduler()
    {
        return _affinitySchedulerType;
    }

    internal void SetAffinityScheduler(Parser.TSQL.Base.ResourcePoolItemAffinitySchedulerType value)
    {
        _affinitySchedulerType = value;
    }

    #endregion
    #region Properties

    /// <summary>
    /// The seven options are held in _keyword0, _startKeyword, _endKeyword, _inGroupKeyword,
    /// _unitKeyword, _withKeyword and _reverseKeyword, in declaration order. All share
    /// SqlExpression, so the compiler cannot catch a value set on the wrong option.
    /// </summary>
    [Parser.Base.Child]
    internal SqlExpression MinCpuOption
    {
        get
        {
            return _keyword0;
        }
        // Only the incoming node is re-parented, and null clears the slot; the other six setters
        // follow the same rule.
        set
        {
            this._keyword0 = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal SqlExpression MaxCpuOption
    {
        get
        {
            return _startKeyword;
        }
        set
        {
            this._startKeyword = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal SqlExpression MinMemoryOption
    {
        get
        {
            return _endKeyword;
        }
        set
        {
            this._endKeyword = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal SqlExpression MaxMemoryOption
    {
        get
        {
            return _inGroupKeyword;
        }
        set
        {
            this._inGroupKeyword = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal SqlExpression CapCpuOption
    {
        get
        {
            return _unitKeyword;
        }
        set
        {
            this._unitKeyword = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal SqlExpression MinIopsOption
    {
        get
        {
            return _withKeyword;
        }
        set
        {
            this._withKeyword = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal SqlExpression MaxIopsOption
    {
        get
        {
            return _reverseKeyword;
        }
        set
        {
            this._reverseKeyword = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <summary>
    /// Backed by _value0s, while IoAffinities is backed by _value1s; the lists are separate, so
    /// adding to one leaves the other unchanged.
    /// </summary>
    [Parser.Base.Child]
    internal OwnedList<PairNode11> CpuAffinities
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            // The ??= creates the list once, owned by this node. Later reads return the same
            // instance, so a caller may keep a reference to it.
            return _value0s ??= new OwnedList<PairNode11>(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<PairNode11> IoAffinities
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return _value1s ??= new OwnedList<PairNode11>(this);
        }
    }

    /// <inheritdoc/>
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322562782);
        }
    }

    #endregion

    #region Methods



    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Options are visited in declaration order, each only when non-null. A pool with only
        // MaxCpuOption set visits that one expression and then moves on to the lists.
        if (MinCpuOption != null)
        {
            visitor.Visit(MinCpuOption);
        }
        if (MaxCpuOption != null)
        {
            visitor.Visit(MaxCpuOption);
        }
        if (MinMemoryOption != null)
        {
            visitor.Visit(MinMemoryOption);
        }
        if (MaxMemoryOption != null)
        {
            visitor.Visit(MaxMemoryOption);
        }
        if (CapCpuOption != null)
        {
            visitor.Visit(CapCpuOption);
        }
        if (MinIopsOption != null)
        {
            visitor.Visit(MinIopsOption);
        }
        if (MaxIopsOption != null)
        {
            visitor.Visit(MaxIopsOption);
        }
        // Reading CpuAffinities and IoAffinities here creates empty lists on a node that never had
        // any. Both lists are walked in order, skipping null entries.
        if (CpuAffinities != null)
        {
            foreach (var child in CpuAffinities)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        if (IoAffinities != null)
        {
            foreach (var child in IoAffinities)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        // The base node's children come after both lists.
        base.AcceptChildren(ref visitor);
    }

    #endregion

    #region Fields

    /// <summary>
    /// resource pool item type
    /// </summary>
    private Parser.TSQL.Base.ResourcePoolItemType _resourcePoolItemType;

    /// <summary>
    /// AffinityScheduler type.
    /// </summary>
    private Parser.TSQL.Base.ResourcePoolItemAffinitySchedulerType _affinitySchedulerType;

    private OwnedList<PairNode11> _value0s;

    private OwnedList<PairNode11> _value1s;

    private SqlExpression _keyword0;

    private SqlExpression _startKeyword;

    private SqlExpression _endKeyword;

    private SqlExpression _inGroupKeyword;

    private SqlExpression _unitKeyword;

    private SqlExpression _withKeyword;

    private SqlExpression _reverseKeyword;

    #endregion
}
