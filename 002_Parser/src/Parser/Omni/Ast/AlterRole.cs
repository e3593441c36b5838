/*
 * An ALTER ROLE statement: the role name plus optional principals to add or drop and an optional
 * new name. All are identifiers, visited in that order when present.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class AlterRole(TextRange textRange): Statement(textRange)
{
	[Child]	public Identifier?		Name				{ get; init; }
	[Child]	public Identifier?			AddPrincipal	{ get; init; }
	[Child]	public Identifier?			DropPrincipal	{ get; init; }
	[Child]	public Identifier?			NewName			{ get; init; }
	
	
	public override string NodeName => "ALTER ROLE";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(Name is not null)
			visitor.Visit(Name);
		if(AddPrincipal is not null)
			visitor.Visit(AddPrincipal);
		if(DropPrincipal is not null)
			visitor.Visit(DropPrincipal);
		if(NewName is not null)
			visitor.Visit(NewName);
		
		base.AcceptChildren(ref visitor);
	}
}
