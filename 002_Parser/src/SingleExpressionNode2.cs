/*
 * A node whose single child is a quoted string literal, exposed as Expression. Assigning it
 * re-parents the literal, and a visit reaches it, when set, before the base class.
 */
using Parser.Base;

internal sealed class SingleExpressionNode2 : AstNode
{
	private QuotedStringLiteral expression;

	public SingleExpressionNode2(TextRange range) : base(range)
	{
	}

	[Parser.Base.Child]
	internal QuotedStringLiteral Expression
	{
		get => expression;
		set
		{
			expression = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322552716);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Expression != null)
			visitor.Visit(Expression);

		base.AcceptChildren(ref visitor);
	}
}
