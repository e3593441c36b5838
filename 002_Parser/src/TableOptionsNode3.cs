/*
 * A typed node that groups a table name, up to three bound expressions and a list of assignment
 * items. Each setter makes this node the parent of its value, and the item list is created on
 * first read. AcceptChildren visits the table, then the bounds in order, then the items, and calls
 * the base class last.
 */
using Parser.Base;

internal sealed class TableOptionsNode3 : TypedNodeBase
{
	private OwnedList<AssignmentNode2> items;

	private FullyQualifiedNameNode table;

	/// <summary>
	/// Each bound is optional; an unset bound stays null and is skipped during a visit.
	/// </summary>
	private SqlExpression firstBound;

	private SqlExpression secondBound;

	private SqlExpression thirdBound;

	public TableOptionsNode3(TextRange range) : base(range)
	{
	}

	[Parser.Base.Child]
	internal FullyQualifiedNameNode Table
	{
		get => table;
		set
		{
			table = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal SqlExpression FirstBound
	{
		get => firstBound;
		set
		{
			firstBound = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal SqlExpression SecondBound
	{
		get => secondBound;
		set
		{
			secondBound = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal SqlExpression ThirdBound
	{
		get => thirdBound;
		set
		{
			thirdBound = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal OwnedList<AssignmentNode2> Items => items ??= new OwnedList<AssignmentNode2>(this);

	public override string NodeName => StringResolver.GetString(-322536201);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Table != null)
			visitor.Visit(Table);

		if (FirstBound != null)
			visitor.Visit(FirstBound);

		if (SecondBound != null)
			visitor.Visit(SecondBound);

		if (ThirdBound != null)
			visitor.Visit(ThirdBound);

		if (Items != null)
			foreach (var child in Items)
				if (child != null)
					visitor.Visit(child);

		base.AcceptChildren(ref visitor);
	}
}
