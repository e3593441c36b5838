/*
 * Expression node that records only a limited table hint kind; it has no children and does not
 * override child visiting.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class TableHintLimited : Expression
{
	private readonly TableHintLimitedType type;
	
	public TableHintLimited(TextRange textRange) : base(textRange) { }

	public TableHintLimitedType Type 
	{ 
		get => type; 
		init => type = value; 
	}
	
	public override string NodeName => "Hint Limited Table";
}
