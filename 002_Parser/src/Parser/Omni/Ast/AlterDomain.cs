/*
 * An ALTER DOMAIN statement held in one node, with optional children for the domain, owner,
 * several constraint names, schema, default expression, new domain name and a constraint
 * definition. Type, OwnerScope and the IfExists, Cascade and Restrict flags are plain values
 * outside the walk.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

[UseLeaves(typeof(OwnerScopeType))]
[UseLeaves(typeof(AlterDomainType))]
public sealed partial class AlterDomain(TextRange textRange): Statement(textRange)
{
	[Child]	public FullName?			DomainName			{ get; init; }
	[Child]	public Identifier?			OwnerName			{ get; init; }
	[Child]	public FullName?			NewConstraintName	{ get; init; }
	[Child]	public FullName?			OldConstraintName	{ get; init; }
	[Child]	public FullName?			DropConstraintName	{ get; init; }
	[Child]	public FullName?			ValidateConstraintName	{ get; init; }
	[Child]	public FullName?			SchemaName			{ get; init; }
	[Child]	public Expression?			Default				{ get; init; }
	[Child]	public FullName?			NewDomainName		{ get; init; }
	[Child]	public AlterDomainConstraint? Constraint		{ get; init; }
	
	public OwnerScopeType				OwnerScope			{ get; init; }
	public AlterDomainType				Type				{ get; init; }
	public bool							IfExists			{ get; init; }
	public bool							Cascade				{ get; init; }
	public bool							Restrict			{ get; init; }
	
	public override string NodeName => "ALTER DOMAIN";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// Visits every non-null child in declaration order, from the domain name through to the
		// constraint definition. The Default expression subtree is therefore entered after the
		// schema name and before the new domain name.
		if(DomainName is not null)
			visitor.Visit(DomainName);
		if(OwnerName is not null)
			visitor.Visit(OwnerName);
		if(NewConstraintName is not null)
			visitor.Visit(NewConstraintName);
		if(OldConstraintName is not null)
			visitor.Visit(OldConstraintName);
		if(DropConstraintName is not null)
			visitor.Visit(DropConstraintName);
		if(ValidateConstraintName is not null)
			visitor.Visit(ValidateConstraintName);
		if(SchemaName is not null)
			visitor.Visit(SchemaName);
		if(Default is not null)
			visitor.Visit(Default);
		if(NewDomainName is not null)
			visitor.Visit(NewDomainName);
		if(Constraint is not null)
			visitor.Visit(Constraint);
		
		base.AcceptChildren(ref visitor);
	}
}
