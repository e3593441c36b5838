/*
 * Table compression settings stored as three independent flags; the node has no child nodes, so
 * visitors only see the node itself.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class TableCompression : AstNode
{
	public TableCompression(TextRange textRange) : base(textRange) { }

	public bool All { get; init; } 
	
	public bool Direct { get; init; }
	
	public bool NoComp { get; init; }
	
	public override string NodeName => "Table Compression";
}
