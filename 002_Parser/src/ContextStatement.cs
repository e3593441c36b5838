/*
 * Teradata statement node holding one optional QualifiedNameExpression body, which its setter
 * parents to this node; a visit passes the body, if it is set, then the base statement's children.
 */
using Parser.Base;
using Statement = Parser.Teradata.Ast.Statement;

internal sealed class ContextStatement : Statement
{
	private QualifiedNameExpression? _body;

	public ContextStatement(TextRange text) : base(text)
	{
	}

	[Child]
	internal QualifiedNameExpression? Body
	{
		get => _body;
		set
		{
			_body = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322518025);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Body is not null) visitor.Visit(Body);
		base.AcceptChildren(ref visitor);
	}
}
