/*
 * Holds two name operands, visited left then right, each only when set, before the base node's
 * children.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed class OperandPair : AstNode
{
	private SimpleName left;

	private SimpleName right;

	public OperandPair(TextRange textRange)
		: base(textRange)
	{
	}

	[Child]
	internal SimpleName Left
	{
		get => left;
		set
		{
			// Each setter makes this node the parent of the assigned name, so both sides share one
			// owner.
			left = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SimpleName Right
	{
		get => right;
		set
		{
			right = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322552277);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Left != null)
		{
			visitor.Visit(Left);
		}
		if (Right != null)
		{
			visitor.Visit(Right);
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
