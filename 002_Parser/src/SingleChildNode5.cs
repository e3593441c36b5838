/*
 * Holds a single name operand as a Db2 syntax node, visited before the base node's children when
 * set.
 */
using Parser.Base;
using Meta;
using Parser.Db2;
using Parser.Db2.Ast;
using Util.Extensions;

internal sealed class SingleChildNode5 : AstNode
{
	private SimpleName operand;

	public SingleChildNode5(TextRange textRange)
		: base(textRange)
	{
	}

	[Child]
	internal SimpleName Operand
	{
		get => operand;
		set
		{
			// Assigning a name makes this node its parent; null clears it.
			operand = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322562652);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Operand != null)
		{
			visitor.Visit(Operand);
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
