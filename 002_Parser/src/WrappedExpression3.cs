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

	public override Parser.Omni.Ast.Expression AsOmniExpression() => Operand?.AsOmniExpression();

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

/// <summary>
/// EXISTS (query): the subquery is its one child, and it converts to the Omni EXISTS predicate.
/// </summary>
internal sealed class ExistsExpression(TextRange textRange) : Parser.Teradata.Ast.Expression(textRange)
{
	private SubqueryExpression query;

	[Child]
	internal SubqueryExpression Query
	{
		get => query;
		set
		{
			query = value;
			value?.SetParentNode(this);
		}
	}

	public override Parser.Omni.Ast.Expression AsOmniExpression()
		=> new Parser.Omni.Ast.ExistsPredicate(TextRange) { Query = Query.BuildSubquery() };

	public override string NodeName => nameof(ExistsExpression);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Query != null)
		{
			visitor.Visit(Query);
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
