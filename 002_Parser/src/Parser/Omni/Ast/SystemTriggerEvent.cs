/*
 * Wraps one trigger event, which may carry a DDL event, a database event or both. The visitor sees
 * the DDL event first and skips whichever one is null, then the base class children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class SystemTriggerEvent : AstNode
{
	public SystemTriggerEvent(TextRange textRange) : base(textRange) { }
	
	[Child]
	public DdlEvent? DdlEvent { get; init => SetProperty(ref field, value); }
	
	[Child]
	public DatabaseEvent? DatabaseEvent { get; init => SetProperty(ref field, value); }
	
	public override string NodeName => "System Trigger Event";
	
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (DdlEvent is not null) visitor.Visit(DdlEvent);
		if (DatabaseEvent is not null) visitor.Visit(DatabaseEvent); 
		
		base.AcceptChildren(ref visitor);
	}
}
