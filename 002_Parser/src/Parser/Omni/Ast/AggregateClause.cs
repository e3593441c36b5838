/*
 * An AGGREGATE clause naming the type that implements the aggregate; the walk visits that name
 * when it is set, then the base node's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class AggregateClause(TextRange textRange): AstNode(textRange)
{
	[Child] public FullName? ImplementationType	{ get; init; }
	
	public override string NodeName => "AGGREGATE";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(ImplementationType is not null)
			visitor.Visit(ImplementationType);
		base.AcceptChildren(ref visitor);
	}
}
