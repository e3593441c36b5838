/*
 * Describes an external table reference: a reference kind held as a plain value, a string-literal
 * table name, an alias, a data source and an owned list of column definitions. Each single child
 * is adopted by its setter. The column list adopts its items because it is created with this node
 * as owner. A visit covers the single children first, then the columns in order, then the base
 * children.
 */
using Parser.Base;
using Parser.Db2;

internal sealed class ExternalTableReference : AstNode
{
	private ExternalTableReferenceType _referenceType;
	private OwnedList<ColumnDefinitionNode8>? _columns;
	private StringLiteralNode? _tableName;
	private QualifiedName2? _alias;
	private IdentifierExpression? _dataSource;

	public ExternalTableReference(TextRange range) : base(range)
	{
	}

	internal ExternalTableReferenceType GetReferenceType() => _referenceType;

	internal void SetReferenceType(ExternalTableReferenceType value) => _referenceType = value;

	[Child]
	internal StringLiteralNode? TableName
	{
		get => _tableName;
		set
		{
			_tableName = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal QualifiedName2? Alias
	{
		get => _alias;
		set
		{
			_alias = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal IdentifierExpression? DataSource
	{
		get => _dataSource;
		set
		{
			_dataSource = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OwnedList<ColumnDefinitionNode8> Columns =>
		_columns ??= new OwnedList<ColumnDefinitionNode8>(this);

	public override string NodeName => StringResolver.GetString(-322513567);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (TableName is not null) visitor.Visit(TableName);
		if (Alias is not null) visitor.Visit(Alias);
		if (DataSource is not null) visitor.Visit(DataSource);
		// Null entries in the column list are skipped rather than visited.
		if (_columns is not null)
			foreach (var item in _columns)
				if (item is not null)
					visitor.Visit(item);
		base.AcceptChildren(ref visitor);
	}
}
