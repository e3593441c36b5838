/*
 * A DENSE_RANK call node that adds only its display name; its children and traversal come from
 * PartitioningFunction.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DenseRankFunction : PartitioningFunction
{
    public DenseRankFunction(TextRange textRange) 
        : base(textRange)
    {
    }

    public override string NodeName => "DENSE_RANK";
}
