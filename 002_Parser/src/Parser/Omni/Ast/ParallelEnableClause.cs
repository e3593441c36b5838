/*
 * The PARALLEL_ENABLE clause of a function.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ParallelEnableClause(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(ParallelEnableClause);
}
