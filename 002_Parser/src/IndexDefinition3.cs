/*
 * The Sybase CREATE INDEX statement as the Sybase printer, binder and Omni translator read it: the
 * index name in LowBoundary, the table in HighBoundary, the key columns, INCLUDE columns, WITH
 * options, the WHERE filter in PartitionSchemeRef, and the storage names (Filegroup; TableName with
 * DataSpace for ON scheme(column); FileStreamOn and SampleCount of the xml/spatial forms).
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Stores one parsed index statement as three scalar settings (kind, unique, clustered), plus named
/// child slots and three lazily created owned lists. Each child setter links a non-null node to
/// this statement as parent, and each list is created on first read with this statement as its
/// owner. AcceptChildren visits the two leading names, then the key, INCLUDE and option lists, then
/// the filter and storage children, and ends with the base statement's children, skipping every
/// unset slot and null entry.
/// </summary>
internal sealed class IndexDefinition3 : Statement
{
    /// <summary>
    /// The three scalar fields are not children, so visitors and parent links never reach them;
    /// only the Get/Set methods below expose them.
    /// </summary>
    private IndexType _indexType;
    private bool _isUnique;
    private bool _isClustered;
    private FullyQualifiedNameNode _lowBoundary;
    private FullyQualifiedNameNode _highBoundary;
    /// <summary>
    /// The three lists stay null until their property is first read; AcceptChildren tests the
    /// fields, not the properties, so visiting never creates an empty list.
    /// </summary>
    private OwnedList<ConstraintEntry> _keyColumns;
    private OwnedList<SimpleName> _includeColumns;
    private OwnedList<IndexDefinition> _indexOptions;
    private WhereClause2 _partitionSchemeRef;
    private SimpleName _filterPredicate;
    private SimpleName _tableName;
    private SimpleName _dataSpace;
    private SimpleName _filegroup;
    private SimpleName _fileStreamOn;
    private FullyQualifiedNameNode _sampleCount;

    public IndexDefinition3(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Before any Set call, these return the enum's zero value and false.
    /// </summary>
    internal IndexType GetIndexType() => _indexType;
    internal void SetIndexType(IndexType value) => _indexType = value;
    internal bool GetIsUnique() => _isUnique;
    internal void SetIsUnique(bool value) => _isUnique = value;
    internal bool GetIsClustered() => _isClustered;
    internal void SetIsClustered(bool value) => _isClustered = value;

    /// <summary>
    /// Each setter stores null as well, which empties the slot but leaves the old child's parent
    /// link untouched.
    /// </summary>
    [Child] internal FullyQualifiedNameNode LowBoundary { get => _lowBoundary; set { _lowBoundary = value; value?.SetParentNode(this); } }
    [Child] internal FullyQualifiedNameNode HighBoundary { get => _highBoundary; set { _highBoundary = value; value?.SetParentNode(this); } }
    [Child] internal OwnedList<ConstraintEntry> KeyColumns => _keyColumns ??= new OwnedList<ConstraintEntry>(this);
    [Child] internal OwnedList<SimpleName> IncludeColumns => _includeColumns ??= new OwnedList<SimpleName>(this);
    [Child] internal OwnedList<IndexDefinition> IndexOptions => _indexOptions ??= new OwnedList<IndexDefinition>(this);
    [Child] internal WhereClause2 PartitionSchemeRef { get => _partitionSchemeRef; set { _partitionSchemeRef = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName FilterPredicate { get => _filterPredicate; set { _filterPredicate = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName TableName { get => _tableName; set { _tableName = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName DataSpace { get => _dataSpace; set { _dataSpace = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName Filegroup { get => _filegroup; set { _filegroup = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName FileStreamOn { get => _fileStreamOn; set { _fileStreamOn = value; value?.SetParentNode(this); } }
    [Child] internal FullyQualifiedNameNode SampleCount { get => _sampleCount; set { _sampleCount = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(IndexDefinition3);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LowBoundary != null) visitor.Visit(LowBoundary);
        if (HighBoundary != null) visitor.Visit(HighBoundary);
        // Entries inside a list may be null; each one is skipped rather than visited.
        if (_keyColumns != null) foreach (var item in _keyColumns) if (item != null) visitor.Visit(item);
        if (_includeColumns != null) foreach (var item in _includeColumns) if (item != null) visitor.Visit(item);
        if (_indexOptions != null) foreach (var item in _indexOptions) if (item != null) visitor.Visit(item);
        // The single children after the lists are visited in field order, so a visitor meets the
        // WHERE filter before the storage names.
        if (PartitionSchemeRef != null) visitor.Visit(PartitionSchemeRef);
        if (FilterPredicate != null) visitor.Visit(FilterPredicate);
        if (TableName != null) visitor.Visit(TableName);
        if (DataSpace != null) visitor.Visit(DataSpace);
        if (Filegroup != null) visitor.Visit(Filegroup);
        if (FileStreamOn != null) visitor.Visit(FileStreamOn);
        if (SampleCount != null) visitor.Visit(SampleCount);
        base.AcceptChildren(ref visitor);
    }
}
