/*
 * Holds an alter-resource-pool-affinity statement as a node with eight single child slots, three
 * lazily built child lists and a plain AlterResourcePoolAffinityType value. Each of the seven
 * SqlExpression slots and the Scheduler name becomes owned by this node when a non-null value is
 * assigned. Parameters and Settings share the element type PairNode11 but are separate lists in
 * separate fields. AcceptChildren visits PoolName, MinCpu, MaxCpu, MinMemory, MaxMemory, MinIops,
 * MaxIops and Scheduler, then the three lists, then the base Statement, and a visitor that relies
 * on position must follow that order.
 */
using System.Collections.Immutable;
using System.Runtime.CompilerServices;

using Parser.Base;
using Parser.TSQL.Base.Ast;

using Parser.TSQL.Base;

internal sealed class AlterResourcePoolAffinityStatement : Statement
{
    /// <summary>
    /// This is a plain value that is never visited, so walkers must read it through
    /// GetAffinityType.
    /// </summary>
    private AlterResourcePoolAffinityType affinityType__;
    /// <summary>
    /// Parameters and Settings hold the same element type, and the visitor always sees every
    /// Parameters entry before any Settings entry.
    /// </summary>
    private OwnedList<PairNode11> _parameters;
    private OwnedList<PairNode11> _settings;
    private OwnedList<ResourcePoolDefinition> _entries;
    private SqlExpression _poolName;
    /// <summary>
    /// Each bound is an independent optional slot, so a statement may carry only a max, only a min,
    /// or both, and this node does not compare them.
    /// </summary>
    private SqlExpression _minCpu;
    private SqlExpression _maxCpu;
    private SqlExpression _minMemory;
    private SqlExpression _maxMemory;
    private SqlExpression _minIops;
    private SqlExpression _maxIops;
    private SimpleName _scheduler;

    public AlterResourcePoolAffinityStatement(TextRange range) : base(range)
    {
    }

    internal AlterResourcePoolAffinityType GetAffinityType()
    {
        return affinityType__;
    }

    internal void SetAffinityType(AlterResourcePoolAffinityType value)
    {
        affinityType__ = value;
    }

    [Child()]
    internal SqlExpression PoolName
    {
        get => _poolName;
        set
        {
            _poolName = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal SqlExpression MinCpu
    {
        get => _minCpu;
        set
        {
            _minCpu = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal SqlExpression MaxCpu
    {
        get => _maxCpu;
        set
        {
            _maxCpu = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal SqlExpression MinMemory
    {
        get => _minMemory;
        set
        {
            _minMemory = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal SqlExpression MaxMemory
    {
        get => _maxMemory;
        set
        {
            _maxMemory = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal SqlExpression MinIops
    {
        get => _minIops;
        set
        {
            _minIops = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal SqlExpression MaxIops
    {
        get => _maxIops;
        set
        {
            _maxIops = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal SimpleName Scheduler
    {
        get => _scheduler;
        set
        {
            _scheduler = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    [Child()]
    internal OwnedList<PairNode11> Parameters
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _parameters ?? (_parameters = new OwnedList<PairNode11>(this));
    }

    [Child()]
    internal OwnedList<PairNode11> Settings
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _settings ?? (_settings = new OwnedList<PairNode11>(this));
    }

    [Child()]
    internal OwnedList<ResourcePoolDefinition> Entries
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _entries ?? (_entries = new OwnedList<ResourcePoolDefinition>(this));
    }

    public override string NodeName
        => StringResolver.GetString(-322554715);

    /// <summary>
    /// Every single slot is checked for null, so an absent bound is skipped and never reaches the
    /// visitor as a null.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (PoolName != null)
        {
            visitor.Visit(PoolName);
        }

        if (MinCpu != null)
        {
            visitor.Visit(MinCpu);
        }

        if (MaxCpu != null)
        {
            visitor.Visit(MaxCpu);
        }

        if (MinMemory != null)
        {
            visitor.Visit(MinMemory);
        }

        if (MaxMemory != null)
        {
            visitor.Visit(MaxMemory);
        }

        if (MinIops != null)
        {
            visitor.Visit(MinIops);
        }

        if (MaxIops != null)
        {
            visitor.Visit(MaxIops);
        }

        if (Scheduler != null)
        {
            visitor.Visit(Scheduler);
        }

        // Reading the three list properties creates them if they are missing, so after one walk
        // all three lists exist even when empty.
        if (Parameters != null)
        {
            foreach (var p in Parameters)
            {
                if (p != null) visitor.Visit(p);
            }
        }

        if (Settings != null)
        {
            foreach (var p in Settings)
            {
                if (p != null) visitor.Visit(p);
            }
        }

        if (Entries != null)
        {
            foreach (var p in Entries)
            {
                if (p != null) visitor.Visit(p);
            }
        }

        // Base Statement children are visited after all of this node's own children.
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
