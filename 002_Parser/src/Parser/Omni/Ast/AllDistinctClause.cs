/*
 * Wraps one optional expression for an ALL or DISTINCT clause. Unlike most nodes here it can be
 * set after construction, and the walk visits it when present.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class AllDistinctClause(TextRange textRange): AstNode(textRange)
{
	[Child]	public Expression? Expression	{ get; set; }
	
	
	public override string NodeName => "ALL DISTICT CLAUSE";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(Expression is not null)
			visitor.Visit(Expression);
		
		base.AcceptChildren(ref visitor);
	}
}
