/*
 * An ALTER DATABASE statement holding the database name and an optional owner identifier.
 * OwnerScope and Type are plain values, and the walk visits the name before the owner.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

[UseLeaves(typeof(OwnerScopeType))]
[UseLeaves(typeof(AlterDatabaseType))]
public sealed partial class AlterDatabase(TextRange textRange): Statement(textRange)
{
	[Child]	public FullName?			Name				{ get; init; }
	[Child]	public Identifier?			OwnerName			{ get; init; }

	public OwnerScopeType				OwnerScope			{ get; init; }
	public AlterDatabaseType			Type				{ get; init; }
	
	public override string NodeName => "ALTER DATABASE";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(Name is not null)
			visitor.Visit(Name);
		if(OwnerName is not null)
			visitor.Visit(OwnerName);
		
		base.AcceptChildren(ref visitor);
	}
}
