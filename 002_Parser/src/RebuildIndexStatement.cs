/*
 * Gathers the options of an index rebuild: two enum settings, partition number and range
 * expressions, a set of on/off option nodes, a filegroup literal, a compression setting node and
 * two ordered lists of pair nodes. The enum settings are plain fields behind get/set methods and
 * are never visited. Every other part is a child that records this node as its parent when set,
 * and the two pair lists are each created on their own first read. AcceptChildren walks the single
 * children in declaration order, then RebuildItems, then RebuildExtras, then the base children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class RebuildIndexStatement : AstNode
{
    /// <summary>
    /// A plain value with no child node behind it, so visitors never see it; read it with
    /// GetRebuildOption.
    /// </summary>
    private RebuildOptionType rebuildOptionType;
    /// <summary>
    /// Separate from DataCompressionSetting: this enum and that child node are distinct fields, and
    /// setting one does not change the other.
    /// </summary>
    private DataCompressionType dataCompressionType;
    /// <summary>
    /// Both lists hold the same node type. A node belongs to whichever list it was added to, and
    /// the two lists are visited separately, items before extras.
    /// </summary>
    private OwnedList<PairNode11> rebuildItems;
    private OwnedList<PairNode11> rebuildExtras;
    private SqlExpression partitionNumber;
    private SqlExpression partitionRange;
    /// <summary>
    /// Each option from here on is optional; a field that was never set stays null and is skipped
    /// during visiting.
    /// </summary>
    private OnOffOptionNode fillFactor;
    private OnOffOptionNode padIndex;
    private OnOffOptionNode sortInTempdb;
    private OnOffOptionNode maxDegreeOfParallelism;
    private OnOffOptionNode online;
    private OnOffOptionNode allowRowLocks;
    private OnOffOptionNode allowPageLocks;
    private OnOffOptionNode resumable;
    private OnOffOptionNode maxDuration;
    private NumericLiteral filegroup;
    private AbortAfterWaitStatement dataCompressionSetting;

    internal RebuildOptionType GetRebuildOption() => rebuildOptionType;
    internal void SetRebuildOption(RebuildOptionType value) => rebuildOptionType = value;
    internal DataCompressionType GetDataCompression() => dataCompressionType;
    internal void SetDataCompression(DataCompressionType value) => dataCompressionType = value;

    [Child]
    internal SqlExpression PartitionNumber
    {
        get => partitionNumber;
        set
        {
            partitionNumber = value;
            // Assigning null clears the partition number and leaves the earlier child's parent
            // link untouched.
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SqlExpression PartitionRange
    {
        get => partitionRange;
        set
        {
            partitionRange = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OnOffOptionNode FillFactor
    {
        get => fillFactor;
        set
        {
            fillFactor = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OnOffOptionNode PadIndex
    {
        get => padIndex;
        set
        {
            padIndex = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OnOffOptionNode SortInTempdb
    {
        get => sortInTempdb;
        set
        {
            sortInTempdb = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OnOffOptionNode MaxDegreeOfParallelism
    {
        get => maxDegreeOfParallelism;
        set
        {
            maxDegreeOfParallelism = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OnOffOptionNode Online
    {
        get => online;
        set
        {
            online = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OnOffOptionNode AllowRowLocks
    {
        get => allowRowLocks;
        set
        {
            allowRowLocks = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OnOffOptionNode AllowPageLocks
    {
        get => allowPageLocks;
        set
        {
            allowPageLocks = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OnOffOptionNode Resumable
    {
        get => resumable;
        set
        {
            resumable = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OnOffOptionNode MaxDuration
    {
        get => maxDuration;
        set
        {
            maxDuration = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal NumericLiteral Filegroup
    {
        get => filegroup;
        set
        {
            filegroup = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal AbortAfterWaitStatement DataCompressionSetting
    {
        get => dataCompressionSetting;
        set
        {
            dataCompressionSetting = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OwnedList<PairNode11> RebuildItems
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => rebuildItems ??= new OwnedList<PairNode11>(this);
    }
    [Child]
    internal OwnedList<PairNode11> RebuildExtras
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => rebuildExtras ??= new OwnedList<PairNode11>(this);
    }

    public override string NodeName => StringResolver.GetString(-322562612);

    public RebuildIndexStatement(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Example: with Online, Filegroup and two rebuild items set, a visitor sees Online, Filegroup,
    /// item 1, item 2, then the base children. The two enums are never part of the walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (partitionNumber != null)
            visitor.Visit(partitionNumber);
        if (partitionRange != null)
            visitor.Visit(partitionRange);
        if (fillFactor != null)
            visitor.Visit(fillFactor);
        if (padIndex != null)
            visitor.Visit(padIndex);
        if (sortInTempdb != null)
            visitor.Visit(sortInTempdb);
        if (maxDegreeOfParallelism != null)
            visitor.Visit(maxDegreeOfParallelism);
        if (online != null)
            visitor.Visit(online);
        if (allowRowLocks != null)
            visitor.Visit(allowRowLocks);
        if (allowPageLocks != null)
            visitor.Visit(allowPageLocks);
        if (resumable != null)
            visitor.Visit(resumable);
        if (maxDuration != null)
            visitor.Visit(maxDuration);
        if (filegroup != null)
            visitor.Visit(filegroup);
        if (dataCompressionSetting != null)
            visitor.Visit(dataCompressionSetting);
        // Null entries in either list are skipped instead of being passed to the visitor.
        if (rebuildItems != null)
            foreach (var child in rebuildItems)
                if (child != null)
                    visitor.Visit(child);
        if (rebuildExtras != null)
            foreach (var child in rebuildExtras)
                if (child != null)
                    visitor.Visit(child);

        base.AcceptChildren(ref visitor);
    }
}
