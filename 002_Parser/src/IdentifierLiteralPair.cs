/*
 * Pairs an identifier expression with a string literal. Both are child nodes linked back to this
 * pair when set and visited identifier first. The constructor is internal, so only this assembly
 * creates pairs.
 */
using Parser.Base;

internal sealed class IdentifierLiteralPair : AstNode
{
	internal IdentifierLiteralPair(TextRange range) : base(range)
	{
	}

	[Child]
	internal IdentifierExpression First
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal StringLiteralNode Second
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322518425);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (First is not null) visitor.Visit(First);
		if (Second is not null) visitor.Visit(Second);
		base.AcceptChildren(ref visitor);
	}
}
