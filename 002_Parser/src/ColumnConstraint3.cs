/*
 * A column or table constraint of the T-SQL parsers (PRIMARY KEY, UNIQUE, FOREIGN KEY, CHECK,
 * DEFAULT, NULL/NOT NULL), written from its callers: the constraint parser, the printer, the binder
 * and the Omni converter. The name and the DEFAULT clause are the base node's Expression and
 * Reference. Key columns and index options are lists; the filegroup or partition scheme name
 * follows ON. Clustered is the NOT NULL flag of a nullability constraint, KeyFlag the HASH flag.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class ColumnConstraint3 : ColumnConstraintNode
{
    private bool _clustered;
    private bool _keyFlag;
    private KeyClusteredType _keyClusteredType;
    private OwnedList<ConstraintEntry>? _columnEntries;
    private OwnedList<IndexDefinition>? _constraintColumns;
    private AstNode? _foreignKey;
    private AstNode? _indexName;
    private SimpleName? _fileGroup;
    private SimpleName? _defaultValue;
    private SimpleName? _partitionScheme;
    private ForeignKeyConstraint? _checkExpression;
    private FlaggedChildNode? _constraintName;

    public ColumnConstraint3(TextRange range) : base(range) { }

    internal bool GetClustered() => _clustered;
    internal void SetClustered(bool value) { _clustered = value; }

    internal bool GetKeyFlag() => _keyFlag;
    internal void SetKeyFlag(bool value) { _keyFlag = value; }

    internal KeyClusteredType GetKeyClusteredType() => _keyClusteredType;
    internal void SetKeyClusteredType(KeyClusteredType value) { _keyClusteredType = value; }

    [Child]
    internal OwnedList<ConstraintEntry> ColumnEntries => _columnEntries ??= new OwnedList<ConstraintEntry>(this);

    [Child]
    internal OwnedList<IndexDefinition> ConstraintColumns => _constraintColumns ??= new OwnedList<IndexDefinition>(this);

    [Child]
    internal AstNode? ForeignKey { get => _foreignKey; set { _foreignKey = value; value?.SetParentNode(this); } }

    [Child]
    internal AstNode? IndexName { get => _indexName; set { _indexName = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName? FileGroup { get => _fileGroup; set { _fileGroup = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName? DefaultValue { get => _defaultValue; set { _defaultValue = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName? PartitionScheme { get => _partitionScheme; set { _partitionScheme = value; value?.SetParentNode(this); } }

    [Child]
    internal ForeignKeyConstraint? CheckExpression { get => _checkExpression; set { _checkExpression = value; value?.SetParentNode(this); } }

    [Child]
    internal FlaggedChildNode? ConstraintName { get => _constraintName; set { _constraintName = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(ColumnConstraint3);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_columnEntries is not null) foreach (var item in _columnEntries) if (item is not null) visitor.Visit(item);
        if (_constraintColumns is not null) foreach (var item in _constraintColumns) if (item is not null) visitor.Visit(item);
        if (_foreignKey is not null) visitor.Visit(_foreignKey);
        if (_indexName is not null) visitor.Visit(_indexName);
        if (_fileGroup is not null) visitor.Visit(_fileGroup);
        if (_defaultValue is not null) visitor.Visit(_defaultValue);
        if (_partitionScheme is not null) visitor.Visit(_partitionScheme);
        if (_checkExpression is not null) visitor.Visit(_checkExpression);
        if (_constraintName is not null) visitor.Visit(_constraintName);

        base.AcceptChildren(ref visitor);
    }
}
