/*
 * Plain tree node with a single optional QualifiedName2 operand that its setter parents here; a
 * visit hands over the operand, if present, before the base children.
 */
using Parser.Base;

internal sealed class WrapperNode : AstNode
{
	private QualifiedName2? _operand;

	public WrapperNode(TextRange text) : base(text)
	{
	}

	[Child]
	internal QualifiedName2? Operand
	{
		get => _operand;
		set
		{
			_operand = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322518235);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Operand is not null) visitor.Visit(Operand);
		base.AcceptChildren(ref visitor);
	}
}
