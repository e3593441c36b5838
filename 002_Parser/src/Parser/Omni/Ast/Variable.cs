/*
 * Identifier subtype that only changes the reported node name, to VARIABLE.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Variable(TextRange textRange) : Identifier(textRange)
{
    public override string NodeName { get; } = nameof(Variable).ToUpper();
}
