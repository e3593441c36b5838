/*
 * Marks a handler declaration statement; it holds only its text range.
 */
using Parser.Base;

namespace Parser.Omni.Ast{
    public sealed class DeclareHandler : Statement
    {
        public DeclareHandler(TextRange textRange) : base(textRange)
        {
        }
        
        public override string NodeName => "DeclareHandler";
    }
}
