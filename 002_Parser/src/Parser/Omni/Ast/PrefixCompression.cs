/*
 * The prefix-compression clause of an index definition.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class PrefixCompression(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(PrefixCompression);
}
