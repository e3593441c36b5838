/*
 * Describes a system partitioning clause: an optional partition count, a kind held in Type,
 * identifier items, a value and reference partition descriptors, all set once through the object
 * initializer. Only the node-valued members are walked by a visitor; Type is plain data and is
 * never visited.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class SystemPartitioning : AstNode
{
	private readonly SystemPartitioningType type;
	
	public SystemPartitioning(TextRange textRange) : base(textRange) { }
	
	[Child]
	public IntegerLiteral? Partitions { get; init => SetProperty(ref field, value); }
	
	public SystemPartitioningType Type 
	{ 
		get => type; 
		init => type = value; 
	}
	
	[Child]
	public Identifier[]? Items { get; init => SetProperty(ref field, value); }
	
	[Child]
	public IntegerLiteral? Value { get; init => SetProperty(ref field, value); }
	
	[Child]
	public ReferencePartitionDesc[]? ReferencePartitionDescriptors { get; init => SetProperty(ref field, value); }
	
	public override string NodeName => "System Partition Description";
	
	/// <summary>
	/// Visits in the order Partitions, Value, Items, descriptors, which is not declaration order.
	/// Null arrays and null elements are skipped, so an empty array visits nothing.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Partitions is not null) visitor.Visit(Partitions);
		if (Value is not null) visitor.Visit(Value);
		
		if (Items is not null)
		{
			foreach (var item in Items)
				if (item is not null)
					visitor.Visit(item);
		}
		
		if (ReferencePartitionDescriptors is not null)
		{
			foreach (var item in ReferencePartitionDescriptors)
				if (item is not null)
					visitor.Visit(item);
		}
		
		base.AcceptChildren(ref visitor);
	}
}
