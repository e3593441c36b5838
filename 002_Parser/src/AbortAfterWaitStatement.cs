/*
 * The WAIT_AT_LOW_PRIORITY option of an online index or partition operation (ResumableIndexOptionNode.Name, AlterTableStatement3.Partition). Its parse method is not written yet.
 */
using Parser.Base;

internal sealed class AbortAfterWaitStatement : AstNode
{
    public AbortAfterWaitStatement(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(AbortAfterWaitStatement);
}
