/*
 * A PARALLEL / NOPARALLEL clause of a storage or index definition.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ParallelClause(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(ParallelClause);
}
