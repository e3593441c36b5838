/*
 * Holds the parts of a parsed DELETE statement as optional child nodes, one slot per clause. Each
 * setter fills its slot and makes this statement the child's parent. Because the statement
 * implements IDataModifier and IDelete, callers can reach it through those interfaces without
 * knowing the concrete type. AcceptChildren passes the filled slots to a visitor in declaration
 * order, then lets the base statement visit its own children.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base.Ast;
using Statement = Parser.TSQL.Base.Ast.Statement;

internal sealed class DeleteStatement : Statement, IDataModifier, IDelete
{
	/// <summary>
	/// Every slot starts null; a clause that is absent from the source stays null and is skipped
	/// during a visit.
	/// </summary>
	private NamedObjectReference? _topRowFilter;
	private ListNode? _target;
	private FullyQualifiedNameNode? _fromClause;
	private RowsetFunctionNode? _outputClause;
	private ToggleOptionNode? _withClause;
	private ElementListNode? _whereClause;
	private MultiListNode? _whereCurrentOf;
	private TableSourceList? _outputIntoClause;
	private WhereClause2? _returningClause;
	private ForClauseNode? _tableHints;
	private OptionClause? _queryOptions;

	public DeleteStatement(TextRange text) : base(text)
	{
	}

	[Child]
	internal NamedObjectReference? TopRowFilter
	{
		get => _topRowFilter;
		set
		{
			_topRowFilter = value;
			// Only a non-null node is adopted; assigning null empties the slot and calls nothing
			// on the node it replaced.
			value?.SetParentNode(this);
		}
	}

	[Child]
	public ListNode? Target
	{
		get => _target;
		set
		{
			_target = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal FullyQualifiedNameNode? FromClause
	{
		get => _fromClause;
		set
		{
			_fromClause = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal RowsetFunctionNode? OutputClause
	{
		get => _outputClause;
		set
		{
			_outputClause = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal ToggleOptionNode? WithClause
	{
		get => _withClause;
		set
		{
			_withClause = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal ElementListNode? WhereClause
	{
		get => _whereClause;
		set
		{
			_whereClause = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal MultiListNode? WhereCurrentOf
	{
		get => _whereCurrentOf;
		set
		{
			_whereCurrentOf = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal TableSourceList? OutputIntoClause
	{
		get => _outputIntoClause;
		set
		{
			_outputIntoClause = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal WhereClause2? ReturningClause
	{
		get => _returningClause;
		set
		{
			_returningClause = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal ForClauseNode? TableHints
	{
		get => _tableHints;
		set
		{
			_tableHints = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OptionClause? QueryOptions
	{
		get => _queryOptions;
		set
		{
			_queryOptions = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322514164);

	/// <summary>
	/// Filled slots are visited in a fixed order, from TopRowFilter through QueryOptions. The
	/// visitor is passed by ref, so state that a value-type visitor keeps in itself survives from
	/// one Visit call to the next.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (TopRowFilter != null) visitor.Visit(TopRowFilter);
		if (Target != null) visitor.Visit(Target);
		if (FromClause != null) visitor.Visit(FromClause);
		if (OutputClause != null) visitor.Visit(OutputClause);
		if (WithClause != null) visitor.Visit(WithClause);
		if (WhereClause != null) visitor.Visit(WhereClause);
		if (WhereCurrentOf != null) visitor.Visit(WhereCurrentOf);
		if (OutputIntoClause != null) visitor.Visit(OutputIntoClause);
		if (ReturningClause != null) visitor.Visit(ReturningClause);
		if (TableHints != null) visitor.Visit(TableHints);
		if (QueryOptions != null) visitor.Visit(QueryOptions);
		// Base children are visited after all of this node's own clauses.
		base.AcceptChildren(ref visitor);
	}
}
