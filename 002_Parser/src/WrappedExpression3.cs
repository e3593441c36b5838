/*
 * Wraps a single subquery expression as a Teradata expression node, visited before the base node's
 * children when set.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed class WrappedExpression3 : Parser.Teradata.Ast.Expression
{
	private SubqueryExpression operand;

	public WrappedExpression3(TextRange textRange)
		: base(textRange)
	{
	}

	[Child]
	internal SubqueryExpression Operand
	{
		get => operand;
		set
		{
			// Assigning a subquery makes this node its parent; null clears it.
			operand = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322544205);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Operand != null)
		{
			visitor.Visit(Operand);
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
