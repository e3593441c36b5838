/*
 * A typed node wrapping a single four-part node, exposed as Inner3. Setting it re-parents the
 * value, and a visit reaches it, when set, before the base class.
 */
using Parser.Base;

internal sealed class ParenthesizedNode2 : TypedNodeBase
{
	private FourPartNode inner;

	public ParenthesizedNode2(TextRange range) : base(range)
	{
	}

	[Parser.Base.Child]
	internal FourPartNode Inner3
	{
		get => inner;
		set
		{
			inner = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322542801);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Inner3 != null)
			visitor.Visit(Inner3);

		base.AcceptChildren(ref visitor);
	}
}
