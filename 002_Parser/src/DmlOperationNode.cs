/*
 * The timing and operation of a DML trigger event (AFTER INSERT, AFTER UPDATE, BEFORE DELETE,
 * BEFORE UPDATE), read by ParseDmlTriggerEvent; the operation is held only as its type.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class DmlOperationNode : AstNode
{
    private BlockDmlOperationType _operationType;

    public DmlOperationNode(TextRange textRange) : base(textRange)
    {
    }

    internal BlockDmlOperationType GetOperationType() => _operationType;

    internal void SetOperationType(BlockDmlOperationType value) => _operationType = value;

    public override string NodeName => nameof(DmlOperationNode);
}
