/*
 * A DETERMINISTIC marker node with no children; traversal falls through to the base AstNode.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class DeterministicClause : AstNode
{
    public DeterministicClause(TextRange textRange)
        : base(textRange)
    {
    }

    public override string NodeName => "DETERMINISTIC";
}
