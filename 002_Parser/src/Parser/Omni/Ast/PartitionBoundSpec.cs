/*
 * The partition bound specification of a CREATE TABLE ... PARTITION OF.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class PartitionBoundSpec(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(PartitionBoundSpec);
}
