/*
 * Holds three optional identifier children, Value, Lower and Upper, each parented here by its
 * setter. A visit passes whichever are set in that fixed order, then the base children.
 */
using Parser.Base;

internal sealed class RangeExpression : AstNode
{
	private IdentifierNode? _value;
	private IdentifierNode? _lower;
	private IdentifierNode? _upper;

	public RangeExpression(TextRange text) : base(text)
	{
	}

	[Child]
	internal IdentifierNode? Value
	{
		get => _value;
		set
		{
			_value = value;
			// A null assignment empties the slot and calls nothing on the node it replaced.
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal IdentifierNode? Lower
	{
		get => _lower;
		set
		{
			_lower = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal IdentifierNode? Upper
	{
		get => _upper;
		set
		{
			_upper = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322515504);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Value is not null)
			visitor.Visit(Value);
		if (Lower is not null)
			visitor.Visit(Lower);
		if (Upper is not null)
			visitor.Visit(Upper);

		base.AcceptChildren(ref visitor);
	}
}
