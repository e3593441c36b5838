/*
 * Table or index compression clause with its kind held in Type and an optional key integer, which
 * is the only child a visitor reaches; Type is plain data and is never visited.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class TableOrIndexCompression : AstNode
{
	private readonly TableOrIndexCompressionType type;
	
	public TableOrIndexCompression(TextRange textRange) : base(textRange) { }
	
	[Child]
	public IntegerLiteral? KeyInteger { get; init => SetProperty(ref field, value); }
	
	public TableOrIndexCompressionType Type 
	{ 
		get => type; 
		init => type = value; 
	}

	public override string NodeName => "Table / Index Compression";
	
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (KeyInteger is not null) visitor.Visit(KeyInteger);
		
		base.AcceptChildren(ref visitor);
	}
}
