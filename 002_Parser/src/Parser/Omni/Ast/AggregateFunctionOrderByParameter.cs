/*
 * One parameter in an aggregate's ORDER BY parameter list, with an optional name and an optional
 * data or pseudo type, visited in that order. The declaration type is a plain value that the walk
 * does not reach.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

[UseLeaves(typeof(ParameterDeclarationType))]
public sealed partial class AggregateFunctionOrderByParameter(TextRange textRange): AstNode(textRange)
{
	[Child]	public Identifier?					ArgumentName		{ get; init; }
	[Child]	public DataOrPseudoTypeDefinition?	ArgumentType		{ get; init; }
	
	public ParameterDeclarationType				Type				{ get; init; }
	
	public override string NodeName => "AGGREGATE FUNCTION ORDER BY PARAMETER";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(ArgumentName is not null)
			visitor.Visit(ArgumentName);
		if(ArgumentType is not null)
			visitor.Visit(ArgumentType);
		base.AcceptChildren(ref visitor);
	}
}
