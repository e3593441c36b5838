/*
 * A clause node with no fields or children; only its text range and node name identify it.
 */
using Parser.Base;

namespace Parser.Omni.Ast{
    public class DefaultCollationClause : AstNode
    {
        
        public DefaultCollationClause(TextRange textRange) : base(textRange)
        {
        }
        
        public override string NodeName => "DefaultCollationClause";
    }
}
