/*
 * Defines syntax-tree nodes that keep their children either in single slots or in lists created on
 * first use, and hand those children to a generic visitor through AcceptChildren. Every setter
 * stores the child and sets that child's parent to the owning node. Every list is created with the
 * node as its owner, so parent links are kept as the tree is built. Each AcceptChildren visits
 * single slots first, in declaration order, then each list in order, skipping null entries. It
 * then calls the base class, so inherited children are walked after the node's own. Scalar
 * settings such as flags and kinds live in plain fields reached through Get/Set methods and are
 * never passed to the visitor.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using LimitKind = Parser.Teradata.LimitKind;
using LimitMetric = Parser.Teradata.LimitMetric;
using Statement = Parser.TSQL.Base.Ast.Statement;
using TriggerReferencingKind = Parser.Db2.TriggerReferencingKind;

/// <summary>
/// Holds two ordered child lists, each created only when its getter is first read.
/// </summary>
internal sealed class ChildListNode2 : AstNode
{
	/// <summary>
	/// Backing field that stays null until Elements is first read.
	/// </summary>
	private OwnedList<OrderByItem3> elements;

	private OwnedList<ComplexExpressionNode> attributes;

	[Child]
	internal OwnedList<OrderByItem3> Elements
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			// Created on first read with this node as owner, so the property never returns null
			// and items added to it belong to this node.
			return elements ?? (elements = new OwnedList<OrderByItem3>(this));
		}
	}

	[Child]
	internal OwnedList<ComplexExpressionNode> Attributes
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			return attributes ?? (attributes = new OwnedList<ComplexExpressionNode>(this));
		}
	}

	public override string NodeName => "SqlScript";

	public ChildListNode2(TextRange range)
		: base(range)
	{
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// Reading Elements goes through the lazy getter, so walking the node allocates an empty
		// list if none existed, and this test always passes.
		if (Elements != null)
		{
			foreach (OrderByItem3 item in Elements)
			{
				// Lists may hold null entries, which are skipped rather than visited.
				if (item != null)
				{
					visitor.Visit(item);
				}
			}
		}
		if (Attributes != null)
		{
			foreach (ComplexExpressionNode item2 in Attributes)
			{
				if (item2 != null)
				{
					visitor.Visit(item2);
				}
			}
		}
		// Inherited children are visited only after both lists.
		base.AcceptChildren(ref visitor);
	}
}
/// <summary>
/// Statement node whose only own child is the optional Body.
/// </summary>
internal sealed class WrappedStatement8 : Statement
{
	private SimpleName body;

	[Child]
	internal SimpleName Body
	{
		get
		{
			return body;
		}
		set
		{
			// Only the new value gets its parent set; assigning null just clears the field and
			// leaves the earlier child's parent link as it was.
			body = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => "EmptyStatement";

	public WrappedStatement8(TextRange range)
		: base(range)
	{
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Body != null)
		{
			visitor.Visit(Body);
		}
		base.AcceptChildren(ref visitor);
	}
}
/// <summary>
/// Combines scalar limit settings with four single child slots and four child lists.
/// </summary>
internal sealed class LimitClause2 : AstNode
{
	/// <summary>
	/// This flag and the ones below are plain values read and written through method pairs rather
	/// than properties, and AcceptChildren never reports them.
	/// </summary>
	private bool isPercent;

	/// <summary>
	/// Holds the enum's zero value until SetKind is called; the same holds for metric.
	/// </summary>
	private LimitKind kind;

	private LimitMetric metric;

	private bool withTies;

	private bool isOffset;

	private bool isOnly;

	private OwnedList<QueryLoggingNode> options;

	private OwnedList<NamedNodeBase> sortItems;

	private OwnedList<QualifiedNameExpression> names;

	private OwnedList<global::Parser.Teradata.Ast.Expression> arguments;

	private NamedNodeBase offset;

	private NamedNodeBase count;

	private QualifiedNameExpression percentValue;

	private global::Parser.Teradata.Ast.Expression rowValue;

	[Child]
	internal NamedNodeBase Offset
	{
		get
		{
			return offset;
		}
		set
		{
			offset = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal NamedNodeBase Count
	{
		get
		{
			return count;
		}
		set
		{
			count = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal QualifiedNameExpression PercentValue
	{
		get
		{
			return percentValue;
		}
		set
		{
			percentValue = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal global::Parser.Teradata.Ast.Expression RowValue
	{
		get
		{
			return rowValue;
		}
		set
		{
			rowValue = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OwnedList<QueryLoggingNode> Options
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			return options ?? (options = new OwnedList<QueryLoggingNode>(this));
		}
	}

	[Child]
	internal OwnedList<NamedNodeBase> SortItems
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			return sortItems ?? (sortItems = new OwnedList<NamedNodeBase>(this));
		}
	}

	[Child]
	internal OwnedList<QualifiedNameExpression> Names
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			return names ?? (names = new OwnedList<QualifiedNameExpression>(this));
		}
	}

	[Child]
	internal OwnedList<global::Parser.Teradata.Ast.Expression> Arguments
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			return arguments ?? (arguments = new OwnedList<global::Parser.Teradata.Ast.Expression>(this));
		}
	}

	public override string NodeName => "CreateTable";

	public LimitClause2(TextRange range)
		: base(range)
	{
	}

	internal bool IsPercent()
	{
		return isPercent;
	}

	internal void SetPercent(bool value)
	{
		isPercent = value;
	}

	internal LimitKind GetKind()
	{
		return kind;
	}

	internal void SetKind(LimitKind value)
	{
		kind = value;
	}

	internal LimitMetric GetMetric()
	{
		return metric;
	}

	internal void SetMetric(LimitMetric value)
	{
		metric = value;
	}

	internal bool HasWithTies()
	{
		return withTies;
	}

	internal void SetWithTies(bool value)
	{
		withTies = value;
	}

	internal bool IsOffset()
	{
		return isOffset;
	}

	internal void SetOffset(bool value)
	{
		isOffset = value;
	}

	internal bool IsOnly()
	{
		return isOnly;
	}

	internal void SetOnly(bool value)
	{
		isOnly = value;
	}

	/// <summary>
	/// Visit order is fixed: Offset, Count, PercentValue, RowValue, then Options, SortItems, Names
	/// and Arguments.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// Unset single slots are null and skipped, so a clause with only Count set reports just
		// that child before the lists.
		if (Offset != null)
		{
			visitor.Visit(Offset);
		}
		if (Count != null)
		{
			visitor.Visit(Count);
		}
		if (PercentValue != null)
		{
			visitor.Visit(PercentValue);
		}
		if (RowValue != null)
		{
			visitor.Visit(RowValue);
		}
		// Each list getter creates an empty list on first read, so after one visit all four lists
		// exist even if nothing was added.
		if (Options != null)
		{
			foreach (QueryLoggingNode item in Options)
			{
				if (item != null)
				{
					visitor.Visit(item);
				}
			}
		}
		if (SortItems != null)
		{
			foreach (NamedNodeBase item2 in SortItems)
			{
				if (item2 != null)
				{
					visitor.Visit(item2);
				}
			}
		}
		if (Names != null)
		{
			foreach (QualifiedNameExpression item3 in Names)
			{
				if (item3 != null)
				{
					visitor.Visit(item3);
				}
			}
		}
		if (Arguments != null)
		{
			foreach (global::Parser.Teradata.Ast.Expression item4 in Arguments)
			{
				if (item4 != null)
				{
					visitor.Visit(item4);
				}
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
/// <summary>
/// Holds five numeric literal slots and one list, each of which may be empty independently.
/// </summary>
internal sealed class ClauseNode2 : AstNode
{
	private OwnedList<Parser.Db2.Ast.FourChildNode> items;

	private NumericLiteral first;

	private NumericLiteral second;

	private NumericLiteral third;

	private NumericLiteral fourth;

	private NumericLiteral fifth;

	[Child]
	internal NumericLiteral First
	{
		get
		{
			return first;
		}
		set
		{
			first = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal NumericLiteral Second
	{
		get
		{
			return second;
		}
		set
		{
			second = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal NumericLiteral Third
	{
		get
		{
			return third;
		}
		set
		{
			third = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal NumericLiteral Fourth
	{
		get
		{
			return fourth;
		}
		set
		{
			fourth = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal NumericLiteral Fifth
	{
		get
		{
			return fifth;
		}
		set
		{
			fifth = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OwnedList<Parser.Db2.Ast.FourChildNode> Items
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			return items ?? (items = new OwnedList<Parser.Db2.Ast.FourChildNode>(this));
		}
	}

	public override string NodeName => "CreateTableWithImportBehavior";

	public ClauseNode2(TextRange range)
		: base(range)
	{
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// Literals are visited First through Fifth, skipping null slots; with only Second and
		// Fourth set, the visitor sees exactly those two, in that order.
		if (First != null)
		{
			visitor.Visit(First);
		}
		if (Second != null)
		{
			visitor.Visit(Second);
		}
		if (Third != null)
		{
			visitor.Visit(Third);
		}
		if (Fourth != null)
		{
			visitor.Visit(Fourth);
		}
		if (Fifth != null)
		{
			visitor.Visit(Fifth);
		}
		// Items are visited only after all five literal slots.
		if (Items != null)
		{
			foreach (Parser.Db2.Ast.FourChildNode item in Items)
			{
				if (item != null)
				{
					visitor.Visit(item);
				}
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
/// <summary>
/// Pairs a referencing kind value with one identifier child.
/// </summary>
internal sealed class TriggerReferencingNode : AstNode
{
	/// <summary>
	/// Holds the enum's zero value until SetReferencingKind is called, and is not a child node.
	/// </summary>
	private TriggerReferencingKind referencingKind;

	private IdentifierExpression target;

	[Child]
	internal IdentifierExpression Target
	{
		get
		{
			return target;
		}
		set
		{
			target = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => "DmlTriggerReferencingClause";

	public TriggerReferencingNode(TextRange range)
		: base(range)
	{
	}

	internal TriggerReferencingKind GetReferencingKind()
	{
		return referencingKind;
	}

	internal void SetReferencingKind(TriggerReferencingKind value)
	{
		referencingKind = value;
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// Target is the only own child reported; the referencing kind stays invisible to the
		// visitor.
		if (Target != null)
		{
			visitor.Visit(Target);
		}
		base.AcceptChildren(ref visitor);
	}
}
