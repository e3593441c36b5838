/*
 * Represents a TSQL try-convert call with a target data type and two expression operands. Visitors
 * see the type first, then Left and Right, skipping any that are unset, then the base node's
 * children.
 */
using Parser.Base;

internal sealed class TryConvertFunction : TypedNodeBase
{
	public TryConvertFunction(TextRange range) : base(range)
	{
	}

	[Child]
	internal DataTypeReference Source
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression Left
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression Right
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322544084);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Source is not null) visitor.Visit(Source);
		if (Left is not null) visitor.Visit(Left);
		if (Right is not null) visitor.Visit(Right);
		base.AcceptChildren(ref visitor);
	}
}
