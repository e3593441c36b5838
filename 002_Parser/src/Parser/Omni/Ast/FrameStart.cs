/*
 * Models the start bound of a window frame as a FrameStartType plus an optional offset expression,
 * which is parented when assigned and visited before the base class.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class FrameStart : AstNode
    {
        private readonly FrameStartType type;

        private Expression offsetStart;

        public FrameStart(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public Expression OffsetStart
        {
            get => offsetStart;
            init
            {
                offsetStart = value;
                value?.SetParentNode(this);
            }
        }

        public FrameStartType Type
        {
            get => type;
            init => type = value;
        }

        /// <summary>
        /// Unlike FrameEnd, which reports FrameExtent.End, this node reports its plain class name.
        /// </summary>
        public override string NodeName => "FrameStart";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (OffsetStart != null)
                visitor.Visit(OffsetStart);

            base.AcceptChildren(ref visitor);
        }
    }
}
