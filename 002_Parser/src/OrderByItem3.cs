/*
 * Holds one Db2 ordering expression with a null-ordering setting as a syntax node; only Expression
 * is visited, and the null ordering is plain state read through GetNullOrder.
 */
using Parser.Base;
using Meta;
using Parser.Db2;
using Parser.Db2.Ast;
using Util.Extensions;

internal sealed class OrderByItem3 : AstNode
{
	private Parser.Db2.OrderByNullOrderType nullOrder;

	private Parser.Db2.Ast.Expression expression;

	public OrderByItem3(TextRange textRange)
		: base(textRange)
	{
	}

	internal Parser.Db2.OrderByNullOrderType GetNullOrder()
	=> nullOrder;

	internal void SetNullOrder(Parser.Db2.OrderByNullOrderType value)
	=> nullOrder = value;

	[Child]
	internal Parser.Db2.Ast.Expression Expression
	{
		get => expression;
		set
		{
			// Assigning an expression makes this node its parent.
			expression = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322516363);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Expression != null)
		{
			visitor.Visit(Expression);
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
