/*
 * A statement made of one subquery expression, which can be converted to a neutral Select.
 */
using Parser.Base;
using Parser.Omni.Ast;

internal sealed class SubquerySelectStatement : Parser.Teradata.Ast.Statement
{
	/// <summary>
	/// Subquery expression.
	/// </summary>
	private SubqueryExpression query;

	public SubquerySelectStatement(TextRange range) : base(range)
	{
	}

	/// <summary>
	/// Reads the backing field directly, so Query must be set. The Select keeps this statement's
	/// range, and its subquery comes from BuildSubquery.
	/// </summary>
	internal Select ToOmniSelect()
	{
		return new Select(TextRange)
		{
			Subquery = query.BuildSubquery()
		};
	}

	[Parser.Base.Child]
	internal SubqueryExpression Query
	{
		get => query;
		set
		{
			query = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322515162);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Query != null)
			visitor.Visit(Query);

		base.AcceptChildren(ref visitor);
	}
}
