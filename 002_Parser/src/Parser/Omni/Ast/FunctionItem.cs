/*
 * Abstract base for function-related nodes; it adds nothing beyond the range constructor.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public abstract class FunctionItem : AstNode {
    protected FunctionItem(TextRange textRange) : base(textRange) { }
}
