/*
 * Models a system trigger: its body, an ordering clause, a schema identifier and a list of events,
 * plus a Timing value kept as plain data. All members are init-only, so a node is fully built by
 * its object initializer and after that is only read by visitors.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class SystemTrigger : AstNode
{
	// Props
	private readonly TriggerTiming timing;

	
	public SystemTrigger(TextRange textRange) : base(textRange) { }

	[Child]
	public TriggerBody? TriggerBody { get; init => SetProperty(ref field, value); }

	[Child]
	public TriggerOrderingClause? TriggerOrderingClause { get; init => SetProperty(ref field, value); }

	[Child]
	public Identifier? SchemaParent { get; init => SetProperty(ref field, value); }

	public TriggerTiming Timing 
	{ 
		get => timing; 
		init => timing = value; 
	}
	
	[Child]
	public SystemTriggerEvent[]? Events { get; init => SetProperty(ref field, value); }

	public override string NodeName => "System Trigger";
	
	/// <summary>
	/// Timing is never visited; the events go last, and each null entry is skipped.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (TriggerBody is not null) visitor.Visit(TriggerBody);
		if (TriggerOrderingClause is not null) visitor.Visit(TriggerOrderingClause);
		if (SchemaParent is not null) visitor.Visit(SchemaParent);

		if (Events is not null)
		{
			foreach (var node in Events)
				if (node is not null)
					visitor.Visit(node);
		}
		
		base.AcceptChildren(ref visitor);
	}
}
