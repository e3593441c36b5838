/*
 * A leaf node that records one declaration flag as an enum value and has no children to visit.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class FunctionDeclarationFlag(TextRange textRange) : AstNode(textRange) {
	public FunctionDeclarationFlagType Type {
		get;
		init;
	}

	public override string NodeName => "FUNC_DECL_FLAG";
}
