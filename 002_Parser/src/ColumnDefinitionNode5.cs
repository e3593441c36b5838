/*
 * A typed node pairing a column name, held as a four-part node, with an expression for its data
 * type. Both are optional children, re-parented on assignment, and a visit reaches the name before
 * the type.
 */
using Parser.Base;

internal sealed class ColumnDefinitionNode5 : TypedNodeBase
{
	private FourPartNode columnName;

	private SqlExpression dataType;

	public ColumnDefinitionNode5(TextRange range) : base(range)
	{
	}

	[Parser.Base.Child]
	internal FourPartNode ColumnName
	{
		get => columnName;
		set
		{
			columnName = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal SqlExpression DataType
	{
		get => dataType;
		set
		{
			dataType = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322541539);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (ColumnName != null)
			visitor.Visit(ColumnName);

		if (DataType != null)
			visitor.Visit(DataType);

		base.AcceptChildren(ref visitor);
	}
}
