/*
 * Wraps a single Db2 expression as a syntax node, visited before the base node's children when
 * set.
 */
using Parser.Base;

internal sealed class ExpressionHolder2 : AstNode
{
	private Parser.Db2.Ast.Expression expression;

	public ExpressionHolder2(TextRange textRange)
		: base(textRange)
	{
	}

	[Child]
	internal Parser.Db2.Ast.Expression Expression
	{
		get => expression;
		set
		{
			// Assigning an expression makes this node its parent; null clears it.
			expression = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322515996);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Expression != null)
		{
			visitor.Visit(Expression);
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
