/*
 * One replica entry of ALTER AVAILABILITY GROUP (AlterAvailabilityGroupStatement.Replicas) and an extra entry of the node in Ast_g.cs (Extras).
 */
using Parser.Base;

internal sealed class PairNode2 : AstNode
{
    public PairNode2(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(PairNode2);
}
