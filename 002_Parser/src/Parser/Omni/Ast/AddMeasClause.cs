/*
 * Holds the cube measure entries of an ADD MEASURES clause, visiting each non-null entry in array
 * order before the base child walk.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class AddMeasClause(TextRange textRange) : AstNode(textRange)
{
	[Child] public CubeMeas[]? Cubes { get; init; }
	
	public override string NodeName => "ADD MEASURES";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(Cubes is not null)
			foreach (var c in Cubes)
				if (c is not null)
					visitor.Visit(c);
		base.AcceptChildren(ref visitor);
	}
}
