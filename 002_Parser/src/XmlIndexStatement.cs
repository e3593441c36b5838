/*
 * Holds an XML index clause: an option type kept as a plain value, table and column expressions,
 * eight optional on/off option children and an owned list of PairNode11 entries. Every setter, and
 * the list, makes this node the parent of what it holds. AcceptChildren visits the table and
 * column, then the eight options in declaration order, then the list entries, then the base
 * children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class XmlIndexStatement : AstNode
{
	/// <summary>
	/// This is not a child, so visitors never reach it; it is read through GetXmlIndexOptionType.
	/// </summary>
	private XmlIndexOptionType _xmlIndexOptionType;
	private OwnedList<PairNode11>? _columns;
	private SqlExpression? _table;
	private SqlExpression? _column;
	private OnOffOptionNode? _pathOptions;
	private OnOffOptionNode? _valueOptions;
	private OnOffOptionNode? _secondaryXml;
	private OnOffOptionNode? _primaryXml;
	private OnOffOptionNode? _paths;
	private OnOffOptionNode? _clauses;
	private OnOffOptionNode? _settings;
	private OnOffOptionNode? _storage;

	public XmlIndexStatement(TextRange text) : base(text)
	{
	}

	internal XmlIndexOptionType GetXmlIndexOptionType() => _xmlIndexOptionType;

	internal void SetXmlIndexOptionType(XmlIndexOptionType value) => _xmlIndexOptionType = value;

	[Child]
	internal SqlExpression? Table
	{
		get => _table;
		set
		{
			_table = value;
			// Assigning null clears the slot without calling anything on the previous node.
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression? Column
	{
		get => _column;
		set
		{
			_column = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OnOffOptionNode? PathOptions
	{
		get => _pathOptions;
		set
		{
			_pathOptions = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OnOffOptionNode? ValueOptions
	{
		get => _valueOptions;
		set
		{
			_valueOptions = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OnOffOptionNode? SecondaryXml
	{
		get => _secondaryXml;
		set
		{
			_secondaryXml = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OnOffOptionNode? PrimaryXml
	{
		get => _primaryXml;
		set
		{
			_primaryXml = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OnOffOptionNode? Paths
	{
		get => _paths;
		set
		{
			_paths = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OnOffOptionNode? Clauses
	{
		get => _clauses;
		set
		{
			_clauses = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OnOffOptionNode? Settings
	{
		get => _settings;
		set
		{
			_settings = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OnOffOptionNode? Storage
	{
		get => _storage;
		set
		{
			_storage = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// The list is created empty on first read and owned by this node; AcceptChildren tests the
	/// field, so a visit never creates it.
	/// </summary>
	[Child]
	internal OwnedList<PairNode11> Columns => _columns ??= new OwnedList<PairNode11>(this);

	public override string NodeName => StringResolver.GetString(-322441722);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Table is not null)
			visitor.Visit(Table);
		if (Column is not null)
			visitor.Visit(Column);
		if (PathOptions is not null)
			visitor.Visit(PathOptions);
		if (ValueOptions is not null)
			visitor.Visit(ValueOptions);
		if (SecondaryXml is not null)
			visitor.Visit(SecondaryXml);
		if (PrimaryXml is not null)
			visitor.Visit(PrimaryXml);
		if (Paths is not null)
			visitor.Visit(Paths);
		if (Clauses is not null)
			visitor.Visit(Clauses);
		if (Settings is not null)
			visitor.Visit(Settings);
		if (Storage is not null)
			visitor.Visit(Storage);
		// Null entries are skipped; the rest are visited in list order, after all the single
		// children.
		if (_columns is not null)
			foreach (var item in _columns)
				if (item is not null)
					visitor.Visit(item);
		// Base children come last.
		base.AcceptChildren(ref visitor);
	}
}
