/*
 * Nodes for an ACCESSIBLE BY clause: the clause owns an array of accessors, and each accessor may
 * name one unit.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class AccessibleByAccessor(TextRange textRange): AstNode(textRange)
{
   [Child]	public FullName? UnitName { get; init; }
	
	public override string NodeName => "ACCESSIBLE BY ACCESSOR";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (UnitName is not null)
			visitor.Visit(UnitName);
		base.AcceptChildren(ref visitor);
	}

}

public class AccessibleByClause(TextRange textRange): AstNode(textRange)
{
	[Child] public AccessibleByAccessor[]? Accessors { get; init; }
	
	public override string NodeName => "ACCESSIBLE BY";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// A null array and null entries are both skipped, so a partly built clause can still be
		// walked, and accessors are visited in array order.
		if(Accessors is not null)
			foreach (var c in Accessors)
				if (c is not null)
					visitor.Visit(c);
		base.AcceptChildren(ref visitor);
	}
}
