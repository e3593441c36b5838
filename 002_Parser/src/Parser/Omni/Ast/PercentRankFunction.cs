namespace Parser.Omni.Ast;

/// <summary>
/// Relpresents PercentRank function.
/// </summary>
public sealed class PercentRankFunction : PartitioningFunction
{
    /// <inheritdoc />
    public PercentRankFunction(TextRange textRange)
        : base(textRange)
    {
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PercentRankFunction);
}
