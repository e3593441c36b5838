/*
 * An ALTER AGGREGATE statement with the aggregate's name, an optional new name, new schema and
 * owner, and parameter and ORDER BY parameter lists. OwnerScope, OrderType and Type are plain
 * values outside the walk.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

[UseLeaves(typeof(OwnerScopeType))]
[UseLeaves(typeof(AlterAggregateOrderType))]
[UseLeaves(typeof(AlterAggregateType))]
public sealed partial class AlterAggregate(TextRange textRange): Statement(textRange)
{
	[Child]	public FullName?			NewAggregateName	{ get; init; }
	[Child]	public FullName?			AggregateName		{ get; init; }
	[Child]	public FullName?			NewSchemaName		{ get; init; }
	[Child]	public Identifier?			OwnerName			{ get; init; }
	
	public OwnerScopeType				OwnerScope			{ get; init; }
	public AlterAggregateOrderType		OrderType			{ get; init; }
	public AlterAggregateType			Type				{ get; init; }
	
	[Child]	public ParameterDeclaration[]? Parameters		{ get; init; }
	[Child]	public AggregateFunctionOrderByParameter[]? OrderByParameters	{ get; init; }
	
	
	public override string NodeName => "ALTER AGGREGATE";
	/// <summary>
	/// Children are visited in a fixed order: new name, current name, new schema, owner, then every
	/// non-null parameter and ORDER BY parameter in array order. A visitor that depends on sequence
	/// therefore sees the new name before the current one.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(NewAggregateName is not null)
			visitor.Visit(NewAggregateName);
		if(AggregateName is not null)
			visitor.Visit(AggregateName);
		if(NewSchemaName is not null)
			visitor.Visit(NewSchemaName);
		if(OwnerName is not null)
			visitor.Visit(OwnerName);
		if(Parameters is not null)
			foreach (var c in Parameters)
				if (c is not null)
					visitor.Visit(c);
		if(OrderByParameters is not null)
			foreach (var c in OrderByParameters)
				if (c is not null)
					visitor.Visit(c);
		
		base.AcceptChildren(ref visitor);
	}
}
