/*
 * Models the end bound of a window frame as a FrameEndType plus an optional offset expression,
 * which is parented here and visited before the base class children.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class FrameEnd : AstNode
    {
        private readonly FrameEndType type;

        private Expression offsetStop;

        public FrameEnd(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public Expression OffsetStop
        {
            get => offsetStop;
            init
            {
                offsetStop = value;
                value?.SetParentNode(this);
            }
        }

        public FrameEndType Type
        {
            get => type;
            init => type = value;
        }

        /// <summary>
        /// NodeName is FrameExtent.End rather than FrameEnd, so matching by name must use this
        /// string.
        /// </summary>
        public override string NodeName => "FrameExtent.End";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (OffsetStop != null)
                visitor.Visit(OffsetStop);

            base.AcceptChildren(ref visitor);
        }
    }
}
