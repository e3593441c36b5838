/*
 * Abstract base for aggregate function definitions. Three optional child nodes are walked by the
 * visitor, while the option type, modify and parallel values are plain fields that the walk never
 * reaches.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

[UseLeaves(typeof(AggregateFunctionOptionType))]
[UseLeaves(typeof(Modify))]
[UseLeaves(typeof(Parallel))]
public abstract partial class AggregateFunction(TextRange textRange): AstNode(textRange)
{
	[Child]	public FullName?			FinalFunctionName	{ get; init; }
	[Child]	public StringLiteral?		InitialCondition	{ get; init; }
	[Child]	public IntegerLiteral?		StateDataSize		{ get; init; }
	
	public AggregateFunctionOptionType	Type			{ get; init; }
	public Modify						ModifyType		{ get; init; }
	public Parallel						ParallelType	{ get; init; }
	
	/// <summary>
	/// Visits the final function name, then the initial condition, then the state data size,
	/// skipping any that are null.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(FinalFunctionName is not null)
			visitor.Visit(FinalFunctionName);
		if(InitialCondition is not null)
			visitor.Visit(InitialCondition);
		if(StateDataSize is not null)
			visitor.Visit(StateDataSize);
		base.AcceptChildren(ref visitor);
	}
}
