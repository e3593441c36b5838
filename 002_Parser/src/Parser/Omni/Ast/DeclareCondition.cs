/*
 * Marks a condition declaration statement; it stores nothing beyond its text range.
 */
using Parser.Base;

namespace Parser.Omni.Ast{
    public sealed class DeclareCondition : Statement
    {
        public DeclareCondition(TextRange textRange) : base(textRange)
        {
        }
        
        public override string NodeName => "DeclareCondition";
    }
}
