/*
 * Marker node for ADVANCED INDEX COMPRESSION that adds no fields or children of its own.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class AdvancedIndexCompression(TextRange textRange)	: AstNode(textRange)
{
	public override string NodeName => "ADVANCED INDEX COMPRESSION";
}
