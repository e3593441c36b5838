/*
 * Defines syntax-tree nodes for list partitioning, list-aggregate overflow, large-object (LOB)
 * storage settings, LOAD statements and local index partitions. Every child-bearing property uses
 * an init or set accessor that stores the value and immediately calls SetParentNode(this), so a
 * child learns its parent when the node is built in an object initialiser; children must therefore
 * exist before the parent that receives them. AcceptChildren visits non-null children in the order
 * the properties are declared, skipping null array elements, and calls base.AcceptChildren last.
 * The LOB nodes nest: LobStorageClause holds LobStorageClauseItem, which holds
 * LobStorageParameters, whose items hold LobParameters, whose items hold the retention,
 * deduplicate and compression clauses.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// ON OVERFLOW (TRUNCATE|ERROR)
/// </summary>
public sealed class ListAggOverflowClause(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Optional; when null, the visitor walks nothing of its own and goes straight to the base
    /// walk.
    /// </summary>
    [Child]
    public Expression? TruncationIndicator { get; init { field = value; value?.SetParentNode(this); } }
    /// <summary>
    /// Plain value, not a child: it has no parent link and AcceptChildren never visits it.
    /// </summary>
    public TruncationCountType TruncateCountType { get; init; }
    public override string NodeName => (StringResolver.GetString(-322541462));
    /// <summary>
    /// The only child is visited before base.AcceptChildren, so a visitor sees the indicator before
    /// anything the base class walks.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TruncationIndicator != null) visitor.Visit(TruncationIndicator);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// list values clause and table partition descriptions
/// </summary>
public sealed class ListPartitionDesc(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Each single child here is reparented on assignment; assigning null stores null and links
    /// nothing.
    /// </summary>
    [Child]
    public ListValuesClause? ListValuesClause { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public TablePartitionDescription? TablePartitionDescription { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public Identifier? Partition { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public HashSubpartsByQuantity? HashSubpartsByQuantity { get; init { field = value; value?.SetParentNode(this); } }
    /// <summary>
    /// Null elements are stored as given but skipped when setting parents, and AcceptChildren skips
    /// them too; a null array means no items, as does an empty one.
    /// </summary>
    [Child]
    public SubpartitionItem[]? Items { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    public override string NodeName => (StringResolver.GetString(-322540658));
    /// <summary>
    /// Order is fixed by these lines: values clause, partition description, partition name, hash
    /// subparts, then items in array order, then base; visitors that emit text or collect positions
    /// depend on this order.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.ListValuesClause != null) visitor.Visit(this.ListValuesClause);
        if (this.TablePartitionDescription != null) visitor.Visit(this.TablePartitionDescription);
        if (Partition != null) visitor.Visit(Partition);
        if (this.HashSubpartsByQuantity != null) visitor.Visit(this.HashSubpartsByQuantity);
        if (Items != null) foreach (var c in Items) if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// list-partition set clause
/// </summary>
public sealed class ListPartitionsetClause(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// ListColumn is a single identifier, while HashColumns, ListSetColumns and SubPartitionColumns
    /// are separate arrays, each walked in full before the next starts.
    /// </summary>
    [Child]
    public Identifier? ListColumn { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public SubpartitionTemplate? SubpartitionTemplate { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public Identifier[]? HashColumns { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    [Child]
    public Identifier[]? ListSetColumns { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    [Child]
    public Identifier[]? SubPartitionColumns { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    [Child]
    public ListPartitionsetDesc[]? PartitionsetDescriptors { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    public override string NodeName => (StringResolver.GetString(-322540618));
    /// <summary>
    /// All of HashColumns is visited before any of ListSetColumns, so column kinds are never
    /// interleaved even if they were interleaved in the source; descriptors come last, after the
    /// subpartition template.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ListColumn != null) visitor.Visit(ListColumn);
        if (this.SubpartitionTemplate != null) visitor.Visit(this.SubpartitionTemplate);
        if (HashColumns != null) foreach (var c in HashColumns) if (c != null) visitor.Visit(c);
        if (ListSetColumns != null) foreach (var c in ListSetColumns) if (c != null) visitor.Visit(c);
        if (SubPartitionColumns != null) foreach (var c in SubPartitionColumns) if (c != null) visitor.Visit(c);
        if (PartitionsetDescriptors != null) foreach (var c in PartitionsetDescriptors) if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// list partitionset description
/// </summary>
public sealed class ListPartitionsetDesc(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Each descriptor names one partition set with its values clause and may carry its own LOB
    /// storage clause, linking list partition sets to the LOB node chain further down.
    /// </summary>
    [Child]
    public Identifier? PartitionSet { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public ListValuesClause? ValuesClause { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public Identifier? TablespaceSet { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public LobStorageClause? LobStorage { get; init { field = value; value?.SetParentNode(this); } }
    /// <summary>
    /// Unlike the other collections, this one is an OwnedList rather than an array; it is
    /// enumerated the same way, with null entries skipped for both parenting and visiting.
    /// </summary>
    [Child]
    public OwnedList<Identifier>? TablespaceSets { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    public override string NodeName => (StringResolver.GetString(-322540581));
    /// <summary>
    /// The single TablespaceSet is visited before the TablespaceSets collection, so when both are
    /// set the visitor sees the single one first.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (PartitionSet != null) visitor.Visit(PartitionSet);
        if (this.ValuesClause != null) visitor.Visit(this.ValuesClause);
        if (TablespaceSet != null) visitor.Visit(TablespaceSet);
        if (LobStorage != null) visitor.Visit(LobStorage);
        if (TablespaceSets != null) foreach (var c in TablespaceSets) if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// list-partition values clause
/// </summary>
public sealed class ListValuesClause(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Example: given Items [a, null, b], the init accessor parents a and b and passes over the
    /// null, and AcceptChildren then visits a followed by b.
    /// </summary>
    [Child]
    public Expression[]? Items { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    public override string NodeName => (StringResolver.GetString(-322540546));
    /// <summary>
    /// ListPartitionDesc and ListPartitionsetDesc both hold this node, so one walk over it serves
    /// both kinds of partition description.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items != null) foreach (var c in Items) if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// list item
/// </summary>
public sealed class LiteralItem(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// The wrapped expression is the only child; Type below is a plain value and is never visited.
    /// </summary>
    [Child]
    public Expression? Expression { get; init { field = value; value?.SetParentNode(this); } }
    public LiteralItemType Type { get; init; }
    public override string NodeName => (StringResolver.GetString(-322540567));
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Expression != null) visitor.Visit(this.Expression);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// LOAD
/// </summary>
public sealed class Load(TextRange textRange) : Statement(textRange)
{
    /// <summary>
    /// Unlike the other nodes, this uses set instead of init, so Filename can be replaced after
    /// construction; each new non-null value is reparented to this node when it is assigned.
    /// </summary>
    [Child]
    public Expression? Filename { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => (StringResolver.GetString(-322540777));

    /// <summary>
    /// Reads Filename at visit time, so a visitor sees whatever value was assigned last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Filename != null) visitor.Visit(Filename);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// load_statement
/// </summary>
public sealed class LoadStatement(TextRange textRange) : Statement(textRange)
{
    /// <summary>
    /// Has no children of its own and does not override AcceptChildren, so a walk reaches only what
    /// the Statement base class visits.
    /// </summary>
    public override string NodeName => (StringResolver.GetString(-322540790));
}

/// <summary>
/// lob_compression_clause
/// </summary>
public sealed class LobCompressionClause(TextRange textRange) : Subclause(textRange)
{
    /// <summary>
    /// The whole clause is carried by this value; with no child nodes, nothing below this node is
    /// visited except what Subclause walks.
    /// </summary>
    public LobCompressionClauseType Type { get; init; }
    public override string NodeName => (StringResolver.GetString(-322540746));
}

/// <summary>
/// lob_deduplicate_clause
/// </summary>
public sealed class LobDeduplicateClause(TextRange textRange) : Subclause(textRange)
{
    /// <summary>
    /// Like the compression clause, the node's meaning lives entirely in this non-child value.
    /// </summary>
    public LobDeduplicateClauseType Type { get; init; }
    public override string NodeName => (StringResolver.GetString(-322540707));
}

/// <summary>
/// DB storage LOB parameters where items can be entered in free order
/// </summary>
public sealed class LobParameters(TextRange textRange) : Subclause(textRange)
{
    /// <summary>
    /// Items may appear in any order in the source; the array keeps them in parse order, and the
    /// visitor follows that order.
    /// </summary>
    [Child]
    public LobParametersItem[]? Items { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    public override string NodeName => (StringResolver.GetString(-322540736));
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items != null) foreach (var c in Items) if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// lob_parameters continues to be in free order
/// </summary>
public sealed class LobParametersItem(TextRange textRange) : Subclause(textRange)
{
    /// <summary>
    /// Each item has nine optional child slots; AcceptChildren checks every slot, so an item with
    /// only Chunk set walks just Chunk and then the base.
    /// </summary>
    [Child]
    public IntegerLiteral? IntValue { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public LobRetentionClause? Retention { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public LobDeduplicateClause? Deduplicate { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public LobCompressionClause? Compression { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public EncryptionSpec? Encryption { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public IntegerLiteral? Chunk { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public IntegerLiteral? FreePools { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public IntegerLiteral? PctVersion { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public LoggingClause? Logging { get; init { field = value; value?.SetParentNode(this); } }
    /// <summary>
    /// Plain value, not a child; it is never visited, so a visitor that needs it must read it
    /// directly.
    /// </summary>
    public LobParametersItemType Type { get; init; }
    public override string NodeName => (StringResolver.GetString(-322540692));
    /// <summary>
    /// Visiting follows declaration order (IntValue, Retention, Deduplicate, Compression,
    /// Encryption, Chunk, FreePools, PctVersion, Logging) whatever order the options had in the
    /// source text.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (IntValue != null) visitor.Visit(IntValue);
        if (Retention != null) visitor.Visit(Retention);
        if (Deduplicate != null) visitor.Visit(Deduplicate);
        if (Compression != null) visitor.Visit(Compression);
        if (Encryption != null) visitor.Visit(Encryption);
        if (Chunk != null) visitor.Visit(Chunk);
        if (FreePools != null) visitor.Visit(FreePools);
        if (PctVersion != null) visitor.Visit(PctVersion);
        if (Logging != null) visitor.Visit(Logging);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// lob_partition_storage
/// </summary>
public sealed class LobPartitionStorage(TextRange textRange) : PartitionItem(textRange)
{
    /// <summary>
    /// Derives from PartitionItem and also holds PartitionItem arrays, so these nodes can nest, and
    /// LobStorageClause, also a PartitionItem, can appear inside them.
    /// </summary>
    [Child]
    public Identifier? Partition { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public Identifier? SubPartition { get; init { field = value; value?.SetParentNode(this); } }
    /// <summary>
    /// PartitionItems and SubPartitionItems are parented and walked separately; all partition items
    /// are visited before any subpartition item.
    /// </summary>
    [Child]
    public PartitionItem[]? PartitionItems { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    [Child]
    public PartitionItem[]? SubPartitionItems { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    public override string NodeName => (StringResolver.GetString(-322540908));
    /// <summary>
    /// The partition name comes first, then the subpartition name, then the two item arrays; a null
    /// name or array is skipped without affecting the rest.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Partition != null) visitor.Visit(Partition);
        if (SubPartition != null) visitor.Visit(SubPartition);
        if (PartitionItems != null) foreach (var c in PartitionItems) if (c != null) visitor.Visit(c);
        if (SubPartitionItems != null) foreach (var c in SubPartitionItems) if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// lob_partitioning_storage
/// </summary>
public class LobPartitioningStorage(TextRange textRange) : Subclause(textRange)
{
    /// <summary>
    /// Not sealed, so it can be derived from; all four children are optional single nodes.
    /// </summary>
    [Child]
    public Identifier? Partition { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public VarrayColProperties? Properties { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public Identifier? SegName { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public Identifier? Tablespace { get; init { field = value; value?.SetParentNode(this); } }
    /// <summary>
    /// Plain value, not a child; it is stored but never visited.
    /// </summary>
    public LobPartitioningStorageFileType File { get; init; }
    public override string NodeName => (StringResolver.GetString(-322540870));
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Partition != null) visitor.Visit(Partition);
        if (Properties != null) visitor.Visit(Properties);
        if (SegName != null) visitor.Visit(SegName);
        if (Tablespace != null) visitor.Visit(Tablespace);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// lob_retention__clause
/// </summary>
public sealed class LobRetentionClause(TextRange textRange) : Subclause(textRange)
{
    /// <summary>
    /// Optional; a retention clause without it walks no children of its own.
    /// </summary>
    [Child]
    public IntegerLiteral? MinValue { get; init { field = value; value?.SetParentNode(this); } }
    /// <summary>
    /// Plain value recorded alongside MinValue; it is never visited.
    /// </summary>
    public LobRetentionClauseType Type { get; init; }
    public override string NodeName => (StringResolver.GetString(-322540833));
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (MinValue != null) visitor.Visit(MinValue);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// lob_storage_clause
/// </summary>
public sealed class LobStorageClause(TextRange textRange) : PartitionItem(textRange)
{
    /// <summary>
    /// Plain identifiers and store-as items are kept in two arrays; every identifier is visited
    /// before any store-as item.
    /// </summary>
    [Child]
    public Identifier[]? Items { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    [Child]
    public LobStorageClauseItem[]? StoreAsItems { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    public override string NodeName => (StringResolver.GetString(-322540860));
    /// <summary>
    /// Because this node is a PartitionItem, it may also be reached as an element of
    /// LobPartitionStorage's item arrays.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items != null) foreach (var c in Items) if (c != null) visitor.Visit(c);
        if (StoreAsItems != null) foreach (var c in StoreAsItems) if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// lob_storage_clause continues
/// </summary>
public sealed class LobStorageClauseItem(TextRange textRange) : Subclause(textRange)
{
    /// <summary>
    /// Holds the nested parameter list, which reaches LobParameters through
    /// LobStorageParametersItem.
    /// </summary>
    [Child]
    public LobStorageParameters? LobStorageParameters { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public Identifier? LobSegname { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public Identifier? SecureFileName { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public Identifier? BasicFileName { get; init { field = value; value?.SetParentNode(this); } }
    /// <summary>
    /// Plain value, not a child; the four optional children are walked regardless of it.
    /// </summary>
    public LobStorageClauseItemType Type { get; init; }
    public override string NodeName => (StringResolver.GetString(-322540817));
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.LobStorageParameters != null) visitor.Visit(this.LobStorageParameters);
        if (LobSegname != null) visitor.Visit(LobSegname);
        if (SecureFileName != null) visitor.Visit(SecureFileName);
        if (BasicFileName != null) visitor.Visit(BasicFileName);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// items are in any order
/// </summary>
public sealed class LobStorageParameters(TextRange textRange) : Subclause(textRange)
{
    /// <summary>
    /// Items may be in any order in the source and are kept in parse order; null elements are
    /// skipped.
    /// </summary>
    [Child]
    public LobStorageParametersItem[]? Items { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    public override string NodeName => (StringResolver.GetString(-322541038));
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items != null) foreach (var c in Items) if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// lob parameters item
/// </summary>
public sealed class LobStorageParametersItem(TextRange textRange) : Subclause(textRange)
{
    /// <summary>
    /// Any mix of the three children may be set; each non-null one is visited in the order
    /// Tablespace, LobParameters, StorageClause.
    /// </summary>
    [Child]
    public Identifier? Tablespace { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public LobParameters? LobParameters { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public StorageClause? StorageClause { get; init { field = value; value?.SetParentNode(this); } }
    /// <summary>
    /// Plain value, not a child; it is never visited.
    /// </summary>
    public LobStorageParametersItemType Type { get; init; }
    public override string NodeName => (StringResolver.GetString(-322540999));
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Tablespace != null) visitor.Visit(Tablespace);
        if (this.LobParameters != null) visitor.Visit(this.LobParameters);
        if (this.StorageClause != null) visitor.Visit(this.StorageClause);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// local domain index clause
/// </summary>
public class LocalDomainIndexClause(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Not sealed; holds one item per local domain index partition, walked in array order.
    /// </summary>
    [Child]
    public LocalDomainIndexClauseItem[]? Items { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    public override string NodeName => (StringResolver.GetString(-322540968));
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items != null) foreach (var c in Items) if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// local domain index clause item
/// </summary>
public class LocalDomainIndexClauseItem(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Both children are optional; Parameters is a string literal node and is walked like any other
    /// child.
    /// </summary>
    [Child]
    public Identifier? Partition { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public StringLiteral? Parameters { get; init { field = value; value?.SetParentNode(this); } }
    public override string NodeName => (StringResolver.GetString(-322540931));
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Partition != null) visitor.Visit(Partition);
        if (Parameters != null) visitor.Visit(Parameters);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// local_partitioned_index
/// </summary>
public class LocalPartitionedIndex(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Every tablespace identifier is visited before any index partition.
    /// </summary>
    [Child]
    public Identifier[]? StoreInTablespaces { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    [Child]
    public LocalPartitionedIndexPartition[]? IndexPartitions { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    public override string NodeName => (StringResolver.GetString(-322540134));
    /// <summary>
    /// Two separate arrays; a null array skips only its own part of the walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (StoreInTablespaces != null) foreach (var c in StoreInTablespaces) if (c != null) visitor.Visit(c);
        if (IndexPartitions != null) foreach (var c in IndexPartitions) if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// local partition clauses
/// </summary>
public class LocalPartitionedIndexPartition(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Each partition may list several compression and segment-attribute clauses; they are kept in
    /// two arrays rather than one mixed list.
    /// </summary>
    [Child]
    public Identifier? PartitionName { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public IndexSubpartitionClause? IndexSubpartition { get; init { field = value; value?.SetParentNode(this); } }
    [Child]
    public IndexCompression[]? IndexCompressions { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    [Child]
    public SegmentAttributesClause[]? SegmentAttributesClauses { get; init { field = value; if (value != null) foreach (var i in value) i?.SetParentNode(this); } }
    public override string NodeName => (StringResolver.GetString(-322540098));
    /// <summary>
    /// Walks the name, then the subpartition clause, then all compressions, then all
    /// segment-attribute clauses, then the base.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (PartitionName != null) visitor.Visit(PartitionName);
        if (IndexSubpartition != null) visitor.Visit(IndexSubpartition);
        if (IndexCompressions != null) foreach (var c in IndexCompressions) if (c != null) visitor.Visit(c);
        if (SegmentAttributesClauses != null) foreach (var c in SegmentAttributesClauses) if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}
