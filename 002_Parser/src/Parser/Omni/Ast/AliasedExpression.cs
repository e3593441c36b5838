/*
 * An expression paired with an optional alias. Being an Expression itself, it can stand wherever
 * an expression is expected, and the walk visits the inner expression before the alias.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class AliasedExpression(TextRange textRange): Expression(textRange)
{
	[Child]	public required Expression	Expression	{ get; init; }
	[Child]	public Alias?				Alias		{ get; init; }
	
	public override string NodeName => "ALIASED EXPRESSION";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(Expression is not null)
			visitor.Visit(Expression);
		if(Alias is not null)
			visitor.Visit(Alias);
		base.AcceptChildren(ref visitor);
	}
}
