/*
 * An ALTER SEQUENCE statement naming the sequence and its list of options. The walk visits the
 * name, then every non-null option in array order.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class AlterSequence(TextRange textRange): Statement(textRange)
{
	[Child]	public FullName?			Name				{ get; init; }
	[Child]	public SequenceOption[]?	Options				{ get; init; }
	
	
	public override string NodeName => "ALTER SEQUENCE";
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if(Name is not null)
			visitor.Visit(Name);
		
		if(Options is not null)
			foreach (var c in Options)
				if (c is not null)
					visitor.Visit(c);
		
		base.AcceptChildren(ref visitor);
	}
}
