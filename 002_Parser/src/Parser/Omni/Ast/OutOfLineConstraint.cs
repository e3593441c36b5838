/*
 * An out-of-line constraint of an object property list.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OutOfLineConstraint(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(OutOfLineConstraint);
}
