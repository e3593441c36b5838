/*
 * A statement node holding a negation flag, two qualified-name targets and three expressions, all
 * optional. Each setter makes this node the parent of its value. The flag is a plain bool and
 * takes no part in traversal.
 */
using Parser.Base;

internal sealed class ConditionalStatement4 : Parser.Db2.Ast.Statement
{
	/// <summary>
	/// Stays false until SetIsNegated is called.
	/// </summary>
	private bool isNegated;

	private QualifiedName2 firstTarget;

	private QualifiedName2 secondTarget;

	private Parser.Db2.Ast.Expression firstExpression;

	private Parser.Db2.Ast.Expression secondExpression;

	private Parser.Db2.Ast.Expression thirdExpression;

	public ConditionalStatement4(TextRange range) : base(range)
	{
		
	}

	internal bool GetIsNegated()
	{
		return isNegated;
	}

	internal void SetIsNegated(bool value)
	{
		isNegated = value;
	}

	[Parser.Base.Child]
	internal QualifiedName2 FirstTarget
	{
		get => firstTarget;
		set
		{
			firstTarget = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal QualifiedName2 SecondTarget
	{
		get => secondTarget;
		set
		{
			secondTarget = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal Parser.Db2.Ast.Expression FirstExpression
	{
		get => firstExpression;
		set
		{
			firstExpression = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal Parser.Db2.Ast.Expression SecondExpression
	{
		get => secondExpression;
		set
		{
			secondExpression = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal Parser.Db2.Ast.Expression ThirdExpression
	{
		get => thirdExpression;
		set
		{
			thirdExpression = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322511356);

	/// <summary>
	/// Visits both targets before any expression, then the expressions in first, second, third
	/// order. Unset members are skipped, so a visitor cannot tell from position alone which slot a
	/// node came from.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (FirstTarget != null)
			visitor.Visit(FirstTarget);

		if (SecondTarget != null)
			visitor.Visit(SecondTarget);

		if (FirstExpression != null)
			visitor.Visit(FirstExpression);

		if (SecondExpression != null)
			visitor.Visit(SecondExpression);

		if (ThirdExpression != null)
			visitor.Visit(ThirdExpression);

		base.AcceptChildren(ref visitor);
	}
}
