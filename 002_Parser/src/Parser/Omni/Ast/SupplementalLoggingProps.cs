/*
 * Holds the two optional supplemental logging clauses, the log group clause and the identity key
 * clause. It hands them to a visitor in that order, skipping either one that is absent, and then
 * lets the base class visit its own children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class SupplementalLoggingProps : AstNode
{
	public SupplementalLoggingProps(TextRange textRange) : base(textRange) { }
	
	[Child]
	public SupplementalLogGrpClause? SupplementalLogGrpClause { get; init => SetProperty(ref field, value); }
	
	[Child]
	public SupplementalIdKeyClause? SupplementalIdKeyClause { get; init => SetProperty(ref field, value); }

	public override string NodeName => "Supplemental Logging Props";
	
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (SupplementalLogGrpClause is not null) visitor.Visit(SupplementalLogGrpClause);
		if (SupplementalIdKeyClause is not null) visitor.Visit(SupplementalIdKeyClause); 
		
		base.AcceptChildren(ref visitor);
	}
}
