/*
 * Wraps one Teradata expression with a negation flag; the flag is plain state, and only Inner is
 * handed to the visitor.
 */
using Parser.Base;

internal sealed class FlaggedExpression : Parser.Teradata.Ast.Expression
{
	private bool negated;

	private Parser.Teradata.Ast.Expression inner;

	public FlaggedExpression(TextRange textRange)
		: base(textRange)
	{
	}

	/// <summary>
	/// x IS [NOT] NULL as the Omni IsNullExpression, with Not from the negation flag.
	/// </summary>
	public override Parser.Omni.Ast.Expression AsOmniExpression()
	=> new Parser.Omni.Ast.IsNullExpression(TextRange) { Expression = Inner.AsOmniExpression(), Not = GetNegated() };

	internal bool GetNegated()
	=> negated;

	internal void SetNegated(bool value)
	=> negated = value;

	[Child]
	internal Parser.Teradata.Ast.Expression Inner
	{
		get => inner;
		set
		{
			// Assigning a node also makes this node its parent; null just clears the field.
			inner = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322516600);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Inner != null)
		{
			visitor.Visit(Inner);
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
