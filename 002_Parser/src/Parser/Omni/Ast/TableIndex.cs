/*
 * An index definition with its kind, an optional full name and an ordered list of column
 * expressions. Visitors see the name first and then each non-null column in list order, so a null
 * Columns array leaves only the name to visit.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class TableIndex : AstNode
{
	private readonly Parser.Omni.IndexType type;
	
	public TableIndex(TextRange textRange) : base(textRange) { }

	public Parser.Omni.IndexType Type 
	{ 
		get => type; 
		init => type = value; 
	}
	
	[Child]
	public FullName? Name { get; init => SetProperty(ref field, value); }
	
	[Child]
	public DescendableExpression[]? Columns { get; init => SetProperty(ref field, value); }
	
	public override string NodeName => "Index";
	
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Name is not null) visitor.Visit(Name);
		
		if (Columns is not null)
		{
			foreach (var node in Columns)
				if (node is not null)
					visitor.Visit(node);
		}
		
		base.AcceptChildren(ref visitor);
	}
}
