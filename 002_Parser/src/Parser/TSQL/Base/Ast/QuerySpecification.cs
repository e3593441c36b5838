/*
 * Represents one query block as eight optional clause slots plus a distinct flag. Each setter
 * stores the node and makes this node its parent. The visitor pass walks the filled slots in a
 * fixed order.
 */
namespace Parser.TSQL.Base.Ast;

public class QuerySpecification : Parser.Base.AstNode
{
	private bool isDistinct;
	private NodeListNode selectClause;
	private ToggleOptionNode fromClause;
	private FullyQualifiedNameNode whereClause;
	private TableSourceList groupByClause;
	private WhereClause2 havingClause;
	private GroupByClause2 orderByClause;
	private SqlExpression computeClause;
	private EntryListNode2 forClause;

	[Parser.Base.Child]
	internal NodeListNode SelectClause
	{
		get
		{
			return selectClause;
		}
		set
		{
			// Assigning null clears the slot without touching any parent link. A non-null node
			// gets this node as its parent, while the node it replaced keeps its old parent link.
			selectClause = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal ToggleOptionNode FromClause
	{
		get
		{
			return fromClause;
		}
		set
		{
			fromClause = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal FullyQualifiedNameNode WhereClause
	{
		get
		{
			return whereClause;
		}
		set
		{
			whereClause = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal TableSourceList GroupByClause
	{
		get
		{
			return groupByClause;
		}
		set
		{
			groupByClause = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal WhereClause2 HavingClause
	{
		get
		{
			return havingClause;
		}
		set
		{
			havingClause = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal GroupByClause2 OrderByClause
	{
		get
		{
			return orderByClause;
		}
		set
		{
			orderByClause = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal SqlExpression ComputeClause
	{
		get
		{
			return computeClause;
		}
		set
		{
			computeClause = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal EntryListNode2 ForClause
	{
		get
		{
			return forClause;
		}
		set
		{
			forClause = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322563542);

	public QuerySpecification(Parser.Base.TextRange textRange)
		: base(textRange)
	{
	}

	/// <summary>
	/// The distinct flag is plain state rather than a child node, so visitors never reach it. It
	/// stays false until SetDistinct is called.
	/// </summary>
	internal bool IsDistinct()
	{
		return isDistinct;
	}

	internal void SetDistinct(bool value)
	{
		isDistinct = value;
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// Slots are visited in the order select, from, where, group by, having, order by, compute,
		// for, and empty slots are skipped. A visitor that depends on order sees exactly this
		// sequence.
		if (SelectClause != null)
		{
			visitor.Visit(SelectClause);
		}
		if (FromClause != null)
		{
			visitor.Visit(FromClause);
		}
		if (WhereClause != null)
		{
			visitor.Visit(WhereClause);
		}
		if (GroupByClause != null)
		{
			visitor.Visit(GroupByClause);
		}
		if (HavingClause != null)
		{
			visitor.Visit(HavingClause);
		}
		if (OrderByClause != null)
		{
			visitor.Visit(OrderByClause);
		}
		if (ComputeClause != null)
		{
			visitor.Visit(ComputeClause);
		}
		if (ForClause != null)
		{
			visitor.Visit(ForClause);
		}
		// The base node's children are visited after all of this node's clauses.
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
