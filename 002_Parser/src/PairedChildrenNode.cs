/*
 * Holds a node with two optional children, a quoted string literal and an SQL expression. Each
 * setter stores the child and makes this node its parent. AcceptChildren visits the string before
 * the expression, skipping nulls, then hands off to the base walk.
 */
using Parser.Db2;
using Parser.Base;

internal sealed class PairedChildrenNode : Parser.Base.AstNode
{
	private QuotedStringLiteral firstChild;

	private SqlExpression secondChild;

	[Parser.Base.Child]
	internal QuotedStringLiteral FirstChild
	{
		get
		{
			return firstChild;
		}
		set
		{
			firstChild = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal SqlExpression SecondChild
	{
		get
		{
			return secondChild;
		}
		set
		{
			secondChild = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322572309);

	public PairedChildrenNode(Parser.Base.TextRange textRange)
		: base(textRange)
	{
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (FirstChild != null)
		{
			visitor.Visit(FirstChild);
		}
		if (SecondChild != null)
		{
			visitor.Visit(SecondChild);
		}
		base.AcceptChildren(ref visitor);
	}
}
