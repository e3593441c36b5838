/*
 * Defines parse-tree nodes that hold child nodes in typed slots and hand them to a visitor. Each
 * single-child setter stores the value and, when it is not null, makes this node its parent, so a
 * later walk can climb from a child to its owner. List children are created lazily on first read
 * and are bound to their owner through the node passed to OwnedList. AcceptChildren visits single
 * children in declaration order, then list items, skipping nulls. It defers to the base class
 * last, so inherited children are walked after the ones declared here.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ConditionalStatement5 : Parser.TSQL.Base.Ast.Statement
{
	private SimpleName first;
	private FullyQualifiedNameNode second;
	private SimpleName third;

	public ConditionalStatement5(Parser.Base.TextRange textRange) : base(textRange) { }

	[Child]
	internal SimpleName First
	{
		get { return first; }
		// Null is stored as-is and skips SetParentNode, so a slot can be cleared by assigning
		// null.
		set { first = value; if (null != value) value.SetParentNode(this); }
	}

	[Child]
	internal FullyQualifiedNameNode Second
	{
		get { return second; }
		set { second = value; if (null != value) value.SetParentNode(this); }
	}

	[Child]
	internal SimpleName Third
	{
		get { return third; }
		set { third = value; if (null != value) value.SetParentNode(this); }
	}

	/// <summary>
	/// The display name is looked up from StringResolver by a fixed key rather than held as a
	/// literal in this class.
	/// </summary>
	public override string NodeName { get { return StringResolver.GetString(-322554468); } }

	/// <summary>
	/// Children reach the visitor in the order First, Second, Third, skipping empty slots, and
	/// always before any base-class children.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (null != First) visitor.Visit(First);
		if (null != Second) visitor.Visit(Second);
		if (null != Third) visitor.Visit(Third);

		base.AcceptChildren(ref visitor);
	}
}

internal sealed class WrapperNode8 : Parser.Base.AstNode
{
	private FullyQualifiedNameNode inner;

	public WrapperNode8(Parser.Base.TextRange textRange) : base(textRange) { }

	[Child]
	internal FullyQualifiedNameNode Inner
	{
		get { return inner; }
		set { inner = value; if (null != value) value.SetParentNode(this); }
	}

	public override string NodeName { get { return StringResolver.GetString(-322559349); } }

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (null != Inner) visitor.Visit(Inner);

		base.AcceptChildren(ref visitor);
	}
}

internal sealed class CompoundStatement4 : Parser.TSQL.Base.Ast.Statement
{
	private OwnedList<SimpleName> clauses;
	private OwnedList<AlwaysOnOption> groups;
	private OwnedList<CaseExpression> orders;
	private OwnedList<PairNode2> extras;
	private SimpleName head;
	private QuotedStringLiteral body;
	private Parser.TSQL.Base.PairedClauseNode3 tail;

	public CompoundStatement4(Parser.Base.TextRange textRange) : base(textRange) { }

	[Child]
	internal SimpleName Head
	{
		get { return head; }
		set { head = value; if (null != value) value.SetParentNode(this); }
	}

	[Child]
	internal QuotedStringLiteral Body
	{
		get { return body; }
		set { body = value; if (null != value) value.SetParentNode(this); }
	}

	[Child]
	internal Parser.TSQL.Base.PairedClauseNode3 Tail
	{
		get { return tail; }
		set { tail = value; if (null != value) value.SetParentNode(this); }
	}

	[Child]
	internal OwnedList<SimpleName> Clauses { [MethodImpl(MethodImplOptions.AggressiveInlining)] get { return null != clauses ? clauses : (clauses = new OwnedList<SimpleName>(this)); } }

	[Child]
	internal OwnedList<AlwaysOnOption> Groups { [MethodImpl(MethodImplOptions.AggressiveInlining)] get { return null != groups ? groups : (groups = new OwnedList<AlwaysOnOption>(this)); } }

	[Child]
	internal OwnedList<CaseExpression> Orders { [MethodImpl(MethodImplOptions.AggressiveInlining)] get { return null != orders ? orders : (orders = new OwnedList<CaseExpression>(this)); } }

	[Child]
	internal OwnedList<PairNode2> Extras { [MethodImpl(MethodImplOptions.AggressiveInlining)] get { return null != extras ? extras : (extras = new OwnedList<PairNode2>(this)); } }

	public override string NodeName { get { return StringResolver.GetString(-322555538); } }

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (null != Head) visitor.Visit(Head);
		if (null != Body) visitor.Visit(Body);
		if (null != Tail) visitor.Visit(Tail);
		// Because the list getters allocate on first read, these null checks always pass and a
		// single walk leaves all four lists allocated. Null entries inside a list are skipped.
		if (null != Clauses) foreach (var item in Clauses) if (null != item) visitor.Visit(item);
		if (null != Groups) foreach (var item in Groups) if (null != item) visitor.Visit(item);
		if (null != Orders) foreach (var item in Orders) if (null != item) visitor.Visit(item);
		if (null != Extras) foreach (var item in Extras) if (null != item) visitor.Visit(item);

		base.AcceptChildren(ref visitor);
	}
}

internal sealed class ExpressionWithList : TeradataExpressionBase
{
	private OwnedList<ColumnDefinition3> items;
	private Parser.Teradata.Ast.Expression operand;
	private DataTypeNode2 suffix;

	public ExpressionWithList(Parser.Base.TextRange textRange) : base(textRange) { }

	/// <summary>
	/// CAST(x AS type) as the Omni CastFunction; a cast with attributes (FORMAT, TITLE, ...) or
	/// without a type stays untranslatable.
	/// </summary>
	public override Parser.Omni.Ast.Expression AsOmniExpression()
	{
		if (null == Suffix || Items.Count > 0) return base.AsOmniExpression();
		return new Parser.Omni.Ast.CastFunction(TextRange) { Expression = Operand.AsOmniExpression(), DataType = Suffix.ToDataTypeDefinition() };
	}

	[Child]
	internal Parser.Teradata.Ast.Expression Operand
	{
		get { return operand; }
		set { operand = value; if (null != value) value.SetParentNode(this); }
	}

	[Child]
	internal DataTypeNode2 Suffix
	{
		get { return suffix; }
		set { suffix = value; if (null != value) value.SetParentNode(this); }
	}

	[Child]
	internal OwnedList<ColumnDefinition3> Items { [MethodImpl(MethodImplOptions.AggressiveInlining)] get { return null != items ? items : (items = new OwnedList<ColumnDefinition3>(this)); } }

	public override string NodeName { get { return StringResolver.GetString(-322510933); } }

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (null != Operand) visitor.Visit(Operand);
		if (null != Suffix) visitor.Visit(Suffix);
		if (null != Items) foreach (var item in Items) if (null != item) visitor.Visit(item);

		base.AcceptChildren(ref visitor);
	}
}

internal sealed class FramePair : Parser.Base.AstNode
{
	/// <summary>
	/// A plain setting with no child role: AcceptChildren never visits it, and CreateDefault leaves
	/// it false.
	/// </summary>
	private bool flag;
	private SqlExpression lowerBound;
	private SqlExpression upperBound;

	public FramePair(Parser.Base.TextRange textRange) : base(textRange) { }

	internal bool GetFlag() { return flag; }
	internal void SetFlag(bool value) { flag = value; }

	[Child]
	internal SqlExpression LowerBound
	{
		get { return lowerBound; }
		set { lowerBound = value; if (null != value) value.SetParentNode(this); }
	}

	[Child]
	internal SqlExpression UpperBound
	{
		get { return upperBound; }
		set { upperBound = value; if (null != value) value.SetParentNode(this); }
	}

	/// <summary>
	/// Builds a frame with an empty text range and sets both bounds from separate
	/// NumericLiteral.FromValue(1) calls. Because the bounds go through the setters, this frame becomes
	/// the parent of each one.
	/// </summary>
	internal static FramePair CreateDefault()
	{
		FramePair result = new FramePair(Parser.Base.TextRange.Empty);
		result.UpperBound = NumericLiteral.FromValue(1);
		result.LowerBound = NumericLiteral.FromValue(1);
		return result;
	}

	public override string NodeName { get { return StringResolver.GetString(-322560471); } }

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// The lower bound is always visited before the upper bound, whatever order the bounds were
		// assigned in.
		if (null != LowerBound) visitor.Visit(LowerBound);
		if (null != UpperBound) visitor.Visit(UpperBound);

		base.AcceptChildren(ref visitor);
	}
}

/// <summary>
/// An empty class with no base type and no members, so it is not a tree node and takes no part in
/// visiting.
/// </summary>
internal sealed class PlaceholderNode5
{ }
