/*
 * Marks the cumulative distribution function; everything beyond NodeName is inherited from
 * PartitioningFunction.
 */
using Parser.Base;

namespace Parser.Omni.Ast {

    public sealed class CumeDistFunction : PartitioningFunction {

        public CumeDistFunction(TextRange textRange) : base(textRange) {
        }

        public override string NodeName => nameof(CumeDistFunction);
    }
}
