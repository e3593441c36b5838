/*
 * A Db2 GO batch terminator: the statement covers that one token and holds no children. It
 * converts to the neutral batch terminator with the same range.
 */
using Parser.Base;

internal sealed class BatchTerminatorStatement : Parser.Db2.Ast.Statement
{
    public BatchTerminatorStatement(TextRange textRange) : base(textRange)
    {
    }

    internal Parser.Omni.Ast.BatchTerminator CreateBatchTerminator() => new(TextRange);

    public override string NodeName => nameof(BatchTerminatorStatement);
}
