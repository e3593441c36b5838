/*
 * Statement node with one optional SimpleName child, Body, which its setter parents to this node;
 * a visit passes Body, if it is set, before the base statement's children.
 */
using Parser.Base;
using Statement = Parser.TSQL.Base.Ast.Statement;

internal sealed class WrappedStatement3 : Statement
{
	private SimpleName? _body;

	public WrappedStatement3(TextRange text) : base(text)
	{
	}

	[Child]
	internal SimpleName? Body
	{
		get => _body;
		set
		{
			_body = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322556768);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Body is not null) visitor.Visit(Body);
		base.AcceptChildren(ref visitor);
	}
}
