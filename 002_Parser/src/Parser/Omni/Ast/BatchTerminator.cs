/*
 * Marks the end of a batch and adds no children beyond the base class's.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class BatchTerminator : Statement
{
    public BatchTerminator(
        TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(BatchTerminator);
}
