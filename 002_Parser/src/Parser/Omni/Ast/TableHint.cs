/*
 * One table hint: its kind, an optional force-seek index with its columns, and a list of index
 * values.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class TableHint : AstNode
{
	private readonly TableHintType type;
	
	public TableHint(TextRange textRange) : base(textRange) { }
	
	[Child]
	public Identifier? ForceSeekIndex { get; init => SetProperty(ref field, value); }
	
	public TableHintType Type 
	{ 
		get => type; 
		init => type = value; 
	}
	
	[Child]
	public Expression[]? IndexValues { get; init => SetProperty(ref field, value); }
	
	[Child]
	public Identifier[]? ForceSeekIndexColumns { get; init => SetProperty(ref field, value); }

	public override string NodeName => "Table Hint";

	/// <summary>
	/// The order is ForceSeekIndex, then IndexValues, then ForceSeekIndexColumns, so the columns
	/// come after the values even though they belong to the index. Null array entries are skipped.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (ForceSeekIndex is not null) visitor.Visit(ForceSeekIndex);

		if (IndexValues is not null)
		{
			foreach (var node in IndexValues)
				if (node is not null)
					visitor.Visit(node);
		}
		
		if (ForceSeekIndexColumns is not null)
		{
			foreach (var node in ForceSeekIndexColumns)
				if (node is not null)
					visitor.Visit(node);
		}
		
		base.AcceptChildren(ref visitor);
	}
}
