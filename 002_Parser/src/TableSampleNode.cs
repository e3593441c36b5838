/*
 * The owner node of a named object reference (NamedObjectReference.Owner).
 */
using Parser.Base;

internal sealed class TableSampleNode : AstNode
{
    public TableSampleNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(TableSampleNode);
}
