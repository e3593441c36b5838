/*
 * Holds a parsed ALTER INDEX statement: an alter kind stored as a plain value, five optional
 * single children such as the table and index names and a partition range, and five lazily created
 * owned lists. Each setter and each list makes this statement the parent of what it holds.
 * AcceptChildren visits the single children first, then the lists in declaration order, then the
 * base children.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Statement = Parser.TSQL.Base.Ast.Statement;

internal sealed class AlterIndexStatement : Statement
{
	/// <summary>
	/// This is not a child, so visitors never see it; it is read only through GetAlterIndexType.
	/// </summary>
	private AlterIndexType _alterIndexType;
	private OwnedList<RebuildIndexStatement>? _options;
	private OwnedList<ResumableIndexOptionNode>? _columns;
	private OwnedList<SetIndexOptionsNode>? _constraints;
	private OwnedList<PartitionRebuildOptions>? _settings;
	private OwnedList<QuotedStringLiteral>? _partitions;
	private SimpleName? _tableName;
	private FullyQualifiedNameNode? _indexName;
	private NumericLiteral? _fromPartition;
	private NumericLiteral? _toPartition;
	private ReorganizeIndexOptionNode? _filter;

	public AlterIndexStatement(TextRange text) : base(text)
	{
	}

	internal AlterIndexType GetAlterIndexType() => _alterIndexType;

	internal void SetAlterIndexType(AlterIndexType value) => _alterIndexType = value;

	[Child]
	internal SimpleName? TableName
	{
		get => _tableName;
		set
		{
			_tableName = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal FullyQualifiedNameNode? IndexName
	{
		get => _indexName;
		set
		{
			_indexName = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal NumericLiteral? FromPartition
	{
		get => _fromPartition;
		set
		{
			_fromPartition = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal NumericLiteral? ToPartition
	{
		get => _toPartition;
		set
		{
			_toPartition = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal ReorganizeIndexOptionNode? Filter
	{
		get => _filter;
		set
		{
			_filter = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// Each list is created empty on first read with this node as owner. Reading a list just to
	/// test it therefore allocates the list, while AcceptChildren checks the fields and allocates
	/// nothing.
	/// </summary>
	[Child]
	internal OwnedList<RebuildIndexStatement> Options => _options ??= new OwnedList<RebuildIndexStatement>(this);

	[Child]
	internal OwnedList<ResumableIndexOptionNode> Columns => _columns ??= new OwnedList<ResumableIndexOptionNode>(this);

	[Child]
	internal OwnedList<SetIndexOptionsNode> Constraints => _constraints ??= new OwnedList<SetIndexOptionsNode>(this);

	[Child]
	internal OwnedList<PartitionRebuildOptions> Settings => _settings ??= new OwnedList<PartitionRebuildOptions>(this);

	[Child]
	internal OwnedList<QuotedStringLiteral> Partitions => _partitions ??= new OwnedList<QuotedStringLiteral>(this);

	public override string NodeName => StringResolver.GetString(-322533189);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (TableName is not null) visitor.Visit(TableName);
		if (IndexName is not null) visitor.Visit(IndexName);
		if (FromPartition is not null) visitor.Visit(FromPartition);
		if (ToPartition is not null) visitor.Visit(ToPartition);
		if (Filter is not null) visitor.Visit(Filter);
		// Null entries are skipped. The five lists are walked one after another, so a visitor sees
		// all Options before any Columns.
		if (_options is not null)
			foreach (var item in _options)
				if (item is not null)
					visitor.Visit(item);
		if (_columns is not null)
			foreach (var item in _columns)
				if (item is not null)
					visitor.Visit(item);
		if (_constraints is not null)
			foreach (var item in _constraints)
				if (item is not null)
					visitor.Visit(item);
		if (_settings is not null)
			foreach (var item in _settings)
				if (item is not null)
					visitor.Visit(item);
		if (_partitions is not null)
			foreach (var item in _partitions)
				if (item is not null)
					visitor.Visit(item);
		// Base children are visited last, after every list.
		base.AcceptChildren(ref visitor);
	}
}
