/*
 * Adds only a node name. Children and traversal come from PartitioningFunction.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// <c>RANK(rank_expr)</c>
/// </summary>
public sealed class RankFunction(TextRange textRange) : PartitioningFunction(textRange)
{
    public override string NodeName => nameof(RankFunction);
}
