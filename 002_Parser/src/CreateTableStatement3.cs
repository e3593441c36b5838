/*
 * The warehouse dialect's CREATE TABLE, written from its callers (the Api cleanup, the analyzers,
 * the binder, the printer, the refactoring and the Omni transformer). Three shapes, chosen by
 * GetTableType: Standard, with the column and constraint items in Columns, the ON filegroup in
 * PartitionOption or the ON scheme(column) pair in Distribution/ClusteredIndex, TEXTIMAGE_ON in
 * Location and the WITH (...) table options in IdentityOption; Select (CREATE TABLE AS SELECT),
 * with the query in Options; and Clone (AS CLONE OF), with the source table in SchemaName.
 */
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.FabricWarehouse;

internal sealed class CreateTableStatement3 : Parser.TSQL.Base.Ast.Statement, ICreateTable, IObjectDeclaration, IStatement
{
    private CreateTableType _type;
    private FullyQualifiedNameNode? _tableName;
    private OwnedList<TableItem>? _columns;
    private SimpleName? _partitionOption;
    private SimpleName? _distribution;
    private SimpleName? _clusteredIndex;
    private SimpleName? _location;
    private ItemListNode5? _identityOption;
    private SelectStatement? _options;
    private FullyQualifiedNameNode? _schemaName;

    public CreateTableStatement3(TextRange range) : base(range)
    {
    }

    public IFullName DeclaredName => TableName;
    public MetadataObjectType ObjectType => MetadataObjectType.Table;
    public ContextInfo Info => DeclaredName.Info;

    internal CreateTableType GetTableType() => _type;
    internal void SetTableType(CreateTableType value) => _type = value;

    [Child]
    internal FullyQualifiedNameNode? TableName { get => _tableName; set { _tableName = value; value?.SetParentNode(this); } }

    [Child]
    internal OwnedList<TableItem> Columns => _columns ??= new OwnedList<TableItem>(this);

    [Child]
    internal SimpleName? PartitionOption { get => _partitionOption; set { _partitionOption = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName? Distribution { get => _distribution; set { _distribution = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName? ClusteredIndex { get => _clusteredIndex; set { _clusteredIndex = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName? Location { get => _location; set { _location = value; value?.SetParentNode(this); } }

    [Child]
    internal ItemListNode5? IdentityOption { get => _identityOption; set { _identityOption = value; value?.SetParentNode(this); } }

    [Child]
    internal SelectStatement? Options { get => _options; set { _options = value; value?.SetParentNode(this); } }

    [Child]
    internal FullyQualifiedNameNode? SchemaName { get => _schemaName; set { _schemaName = value; value?.SetParentNode(this); } }

    /// <summary>
    /// A table whose name starts with '#' is a temporary table.
    /// </summary>
    internal bool IsTemporaryTable() => TableName?.GetObjectName4().StartsWith('#') == true;

    public override string NodeName => nameof(CreateTableStatement3);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_tableName is not null) visitor.Visit(_tableName);
        if (_columns is not null) foreach (var item in _columns) if (item is not null) visitor.Visit(item);
        if (_partitionOption is not null) visitor.Visit(_partitionOption);
        if (_distribution is not null) visitor.Visit(_distribution);
        if (_clusteredIndex is not null) visitor.Visit(_clusteredIndex);
        if (_location is not null) visitor.Visit(_location);
        if (_identityOption is not null) visitor.Visit(_identityOption);
        if (_options is not null) visitor.Visit(_options);
        if (_schemaName is not null) visitor.Visit(_schemaName);

        base.AcceptChildren(ref visitor);
    }
}
