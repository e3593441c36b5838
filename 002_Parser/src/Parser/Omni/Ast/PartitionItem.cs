namespace Parser.Omni.Ast;

/// <summary>
/// Represents Partition.
/// </summary>
public class PartitionItem : AstNode
{
    /// <inheritdoc />
    public PartitionItem(TextRange textRange)
        : base(textRange)
    {
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PartitionItem);
}
