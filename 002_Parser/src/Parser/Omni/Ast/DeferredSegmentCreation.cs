/*
 * A marker node with no fields or children; it carries only its text range.
 */
using Parser.Base;

namespace Parser.Omni.Ast{
    public sealed class DeferredSegmentCreation : AstNode
    {
        public DeferredSegmentCreation(TextRange textRange) : base(textRange)
        {
        }
        
        public override string NodeName => "DeferredSegmentCreation";
    }
}
