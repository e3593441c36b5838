/*
 * Holds a Teradata statement with an identifier source, a qualified name body and a string literal
 * alternative. They are visited in that order, each only when set, before the base node's
 * children.
 */
using Parser.Base;

internal sealed class CompoundStatement6 : Parser.Teradata.Ast.Statement
{
	private IdentifierNode source;

	private QualifiedNameExpression body;

	private StringLiteral2 alternative;

	public CompoundStatement6(TextRange textRange)
		: base(textRange)
	{
	}

	[Child]
	internal IdentifierNode Source
	{
		get => source;
		set
		{
			// Each setter makes this node the parent of the assigned child; null just clears the
			// field.
			source = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal QualifiedNameExpression Body
	{
		get => body;
		set
		{
			body = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal StringLiteral2 Alternative
	{
		get => alternative;
		set
		{
			alternative = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322620745);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Source != null)
		{
			visitor.Visit(Source);
		}
		if (Body != null)
		{
			visitor.Visit(Body);
		}
		if (Alternative != null)
		{
			visitor.Visit(Alternative);
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
