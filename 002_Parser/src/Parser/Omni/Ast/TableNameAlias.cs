/*
 * A table reference with an optional alias, sample clause and temporal clause, all settable after
 * construction and visited in that order.
 */
using Parser.Base;
using Meta;
namespace Parser.Omni.Ast;

public class TableNameAlias : AstNode
{
	public TableNameAlias(TextRange textRange) : base(textRange) { }
	
	[Child]
	public FullName? Name { get; set => SetProperty(ref field, value); }

	[Child]
	public Identifier? Alias { get; set => SetProperty(ref field, value); }

	[Child] 
	public TableSampleClause? TableSample { get; set => SetProperty(ref field, value); }
	
	[Child]
	public TemporalClause? Temporal { get; set => SetProperty(ref field, value); }

	/// <summary>
	/// An alias hides the table name: when Alias is set, only the alias is compared, so for a table
	/// t aliased a the call matches a but not t. Without an alias, Name must be set or the call
	/// throws.
	/// </summary>
	internal bool MatchesNameOrAlias(string tableIdentifier)
	{
		return Alias?.Is(tableIdentifier) ?? Name!.Is(tableIdentifier);
	}

	/// <summary>
	/// Returns the alias wrapped as a new name when there is one, otherwise the table's own full
	/// name; like the match above, it needs Name when Alias is null.
	/// </summary>
	internal FullyQualifiedName GetFullyQualifiedName()
	{
		var fqn = Alias is null
			? Name!.FullName2
			: new(Alias.Name, false);

		return fqn;
	}
	
	public override string NodeName => "Table / Alias";
	
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Name is not null) visitor.Visit(Name);
		if (Alias is not null) visitor.Visit(Alias);
		if (TableSample is not null) visitor.Visit(TableSample);
		if (Temporal is not null) visitor.Visit(Temporal);
		
		base.AcceptChildren(ref visitor);
	}
}
