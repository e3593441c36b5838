/*
 * An out-of-line REF constraint of an object property list.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OutOfLineRefConstraint(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(OutOfLineRefConstraint);
}
