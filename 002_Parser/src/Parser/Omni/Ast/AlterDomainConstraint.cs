/*
 * A constraint inside ALTER DOMAIN: an optional constraint name and an optional CHECK constraint
 * are visited in that order. Type and the NotNull flag are plain values outside the walk.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

[UseLeaves(typeof(AlterDomainConstraintType))]
public sealed partial class AlterDomainConstraint(TextRange textRange): AstNode(textRange)
{
	[Child]	public FullName?			ConstraintName		{ get; init; }
	[Child]	public CheckConstraint?		Check				{ get; init; }
	
	public AlterDomainConstraintType	Type				{ get; init; }
	public bool							NotNull				{ get; init; }
	
	public override string NodeName => "ALTER DOMAIN CONSTRAINT";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(ConstraintName is not null)
			visitor.Visit(ConstraintName);
		if(Check is not null)
			visitor.Visit(Check);
		
		base.AcceptChildren(ref visitor);
	}
}
