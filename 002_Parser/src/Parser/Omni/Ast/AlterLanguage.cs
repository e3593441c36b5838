/*
 * An ALTER LANGUAGE statement with the language name, an optional owner and an optional new name.
 * OwnerScope, Type and the Procedural flag are plain values outside the walk.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

[UseLeaves(typeof(OwnerScopeType))]
[UseLeaves(typeof(AlterLanguageType))]
public sealed partial class AlterLanguage(TextRange textRange) : Statement(textRange)
{
	[Child]	public FullName?			Name				{ get; init; }
	[Child]	public Identifier?			OwnerName			{ get; init; }
	[Child]	public Identifier?			NewName				{ get; init; }
	
	public OwnerScopeType				OwnerScope			{ get; init; }
	public bool							Procedural			{ get; init; }
	public AlterLanguageType			Type				{ get; init; }
	
	public override string NodeName => "ALTER LANGUAGE";
	/// <summary>
	/// Visits the name, then the owner, then the new name, skipping any that are null, before the
	/// base node's children.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(Name is not null)
			visitor.Visit(Name);
		if(OwnerName is not null)
			visitor.Visit(OwnerName);
		if (NewName is not null)
			visitor.Visit(NewName);
		
		base.AcceptChildren(ref visitor);
	}
	
}
