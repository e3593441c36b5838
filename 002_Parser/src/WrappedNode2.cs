/*
 * Wraps a single QueryExpressionNode as the child of a TypedNodeBase node. The node sets itself as
 * the child's parent on assignment and visits the child, when present, before the base walk.
 */
using Parser.Db2;
using Parser.Base;

internal sealed class WrappedNode2 : TypedNodeBase
{
	private QueryExpressionNode inner;

	[Parser.Base.Child]
	internal QueryExpressionNode Inner2
	{
		get
		{
			return inner;
		}
		set
		{
			inner = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322514192);

	public WrappedNode2(Parser.Base.TextRange textRange)
		: base(textRange)
	{
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Inner2 != null)
		{
			visitor.Visit(Inner2);
		}
		base.AcceptChildren(ref visitor);
	}
}
