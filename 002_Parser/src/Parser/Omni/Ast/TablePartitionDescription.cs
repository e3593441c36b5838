/*
 * Gathers the storage and physical clauses that may describe one table partition, from JSON and
 * LOB storage through segment attributes, compression, in-memory and ILM clauses. Every member is
 * optional and init-only. A visitor receives the members that are present in a fixed order,
 * followed by the base class children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class TablePartitionDescription : AstNode
{
	public TablePartitionDescription(TextRange textRange) : base(textRange) { }
	
	[Child]
	public JsonStorageClause? JsonStorage { get; init => SetProperty(ref field, value); }
	
	[Child]
	public LobStorageClause? LobStorage { get; init => SetProperty(ref field, value); }
	
	[Child]
	public NestedTableColProperties? NestedTableColProperties { get; init => SetProperty(ref field, value); }
	
	[Child]
	public VarrayColProperties? VarrayColProperties { get; init => SetProperty(ref field, value); }
	
	[Child]
	public IndexCompression? IndexCompression { get; init => SetProperty(ref field, value); }
	
	[Child]
	public DeferredSegmentCreation? DeferredSegmentCreation { get; init => SetProperty(ref field, value); }
	
	[Child]
	public ReadOnlyClause? ReadOnly { get; init => SetProperty(ref field, value); }
	
	[Child]
	public IndexingClause? Indexing { get; init => SetProperty(ref field, value); }
	
	/// <summary>
	/// SegmentAttribute and SegmentAttributes have the same type but are separate slots. Both are
	/// visited when set: this one before TableOrIndexCompression, and SegmentAttributes last.
	/// </summary>
	[Child]
	public SegmentAttributesClause? SegmentAttribute { get; init => SetProperty(ref field, value); }
	
	[Child]
	public TableOrIndexCompression? TableOrIndexCompression { get; init => SetProperty(ref field, value); }
	
	[Child]
	public InMemoryClause? InMemory { get; init => SetProperty(ref field, value); }
	
	[Child]
	public IlmClause? Ilm { get; init => SetProperty(ref field, value); }

	[Child]
	public SegmentAttributesClause? SegmentAttributes { get; init => SetProperty(ref field, value); }
	
	public override string NodeName => "Table Partition Description";
	
	/// <summary>
	/// Each check is independent, so an absent clause is skipped without affecting the rest, and
	/// the visit order matches declaration order.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (JsonStorage is not null) visitor.Visit(JsonStorage);
		if (LobStorage is not null) visitor.Visit(LobStorage);
		if (NestedTableColProperties is not null) visitor.Visit(NestedTableColProperties);
		if (VarrayColProperties is not null) visitor.Visit(VarrayColProperties);
		if (IndexCompression is not null) visitor.Visit(IndexCompression);
		if (DeferredSegmentCreation is not null) visitor.Visit(DeferredSegmentCreation);
		if (ReadOnly is not null) visitor.Visit(ReadOnly);
		if (Indexing is not null) visitor.Visit(Indexing);
		if (SegmentAttribute is not null) visitor.Visit(SegmentAttribute);
		if (TableOrIndexCompression is not null) visitor.Visit(TableOrIndexCompression);
		if (InMemory is not null) visitor.Visit(InMemory);
		if (Ilm is not null) visitor.Visit(Ilm);
		if (SegmentAttributes is not null) visitor.Visit(SegmentAttributes);
		
		base.AcceptChildren(ref visitor);
	}
}
