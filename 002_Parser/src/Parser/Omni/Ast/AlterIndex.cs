/*
 * An ALTER INDEX statement with an optional index identifier and the object it is on. The walk
 * visits the index name, then the object, and Action stays outside it.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

[UseLeaves(typeof(AlterIndexAction))]
public sealed partial class AlterIndex(TextRange textRange): Statement(textRange)
{
	[Child] public	Identifier?	Name		{ get; init; }
	[Child] public	FullName?	OnObject	{ get; init; }
	
	public AlterIndexAction		Action		{ get; init; }
	
	public override string NodeName => "ALTER INDEX";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(Name is not null)
			visitor.Visit(Name);
		if(OnObject is not null)
			visitor.Visit(OnObject);
		
		base.AcceptChildren(ref visitor);
	}
}
