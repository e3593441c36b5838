/*
 * Defines three node types for parsed statements and expressions. Each node keeps its parts in
 * private fields and makes itself the parent of every child assigned to it. AcceptChildren visits
 * the non-null parts in a fixed order and then hands control to the base class. NodeName is looked
 * up through StringResolver by a numeric key.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class RowSourceStatement : Statement
{
	private SimpleName? target;
	private SimpleName? source;
	private QuotedStringLiteral? condition;
	private OnOffOptionNode? alias;
	private SimpleName? fallback;
	public RowSourceStatement(TextRange nameRange) : base(nameRange) { }
	/// <summary>
	/// Every child setter stores the value and, when it is not null, makes this node its parent;
	/// assigning null only clears the slot and leaves the old child's parent link as it was.
	/// </summary>
	[Child] internal SimpleName? Target { get => target; set { target = value; value?.SetParentNode(this); } }
	[Child] internal SimpleName? Source { get => source; set { source = value; value?.SetParentNode(this); } }
	[Child] internal QuotedStringLiteral? Condition { get => condition; set { condition = value; value?.SetParentNode(this); } }
	[Child] internal OnOffOptionNode? Alias { get => alias; set { alias = value; value?.SetParentNode(this); } }
	[Child] internal SimpleName? Fallback { get => fallback; set { fallback = value; value?.SetParentNode(this); } }
	public override string NodeName => StringResolver.GetString(-322555310);
	/// <summary>
	/// Visits Target, Source, Condition, Alias, then Fallback, skipping empty slots, so a visitor
	/// always sees them in that order no matter which ones the parser filled.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Target is not null) visitor.Visit(Target);
		if (Source is not null) visitor.Visit(Source);
		if (Condition is not null) visitor.Visit(Condition);
		if (Alias is not null) visitor.Visit(Alias);
		if (Fallback is not null) visitor.Visit(Fallback);
		base.AcceptChildren(ref visitor);
	}
}

internal sealed class AliasedExpression2 : SqlExpression
{
	private SimpleName? operand;
	private SqlExpression? expression;
	public AliasedExpression2(TextRange nameRange) : base(nameRange) { }
	[Child] internal SimpleName? Operand { get => operand; set { operand = value; value?.SetParentNode(this); } }
	[Child] internal SqlExpression? Expression { get => expression; set { expression = value; value?.SetParentNode(this); } }
	public override string NodeName => StringResolver.GetString(-322532475);
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Operand is not null) visitor.Visit(Operand);
		if (Expression is not null) visitor.Visit(Expression);
		base.AcceptChildren(ref visitor);
	}
}

internal sealed class ConstraintAlterationItem : AstNode
{
	private Parser.Db2.ConstraintAlterationItemType itemType;
	public ConstraintAlterationItem(TextRange nameRange) : base(nameRange) { }
	internal Parser.Db2.ConstraintAlterationItemType GetItemType() => itemType;
	internal void SetItemType(Parser.Db2.ConstraintAlterationItemType t) => itemType = t;
	public override string NodeName => StringResolver.GetString(-322511278);
}
