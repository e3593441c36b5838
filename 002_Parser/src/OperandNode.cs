/*
 * A node wrapping a single simple name as its operand. Assigning it makes this node the parent,
 * and a visit reaches it, when set, before the base class.
 */
using Parser.Base;

internal sealed class OperandNode : AstNode
{
	private SimpleName operand;

	public OperandNode(TextRange range) : base(range)
	{
	}

	[Parser.Base.Child]
	internal SimpleName Operand
	{
		get => operand;
		set
		{
			operand = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322562174);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Operand != null)
			visitor.Visit(Operand);

		base.AcceptChildren(ref visitor);
	}
}
