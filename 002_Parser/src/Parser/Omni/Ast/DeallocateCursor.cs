/*
 * Models releasing a named cursor. The cursor identifier is set once at init, parented to this
 * node and visited before the base children when present.
 */
using Parser.Base;

namespace Parser.Omni.Ast{
    public sealed class DeallocateCursor : Statement
    {
        private bool _global;
        private Identifier _cursor;

        public DeallocateCursor(TextRange textRange) : base(textRange)
        {
        }

        [Child] public Identifier Cursor { get => _cursor; init {
            _cursor = value;
            value?.SetParentNode(this);
        }
         }
        /// <summary>
        /// Unlike Cursor, Global has a normal setter, so it can change after construction; it is
        /// false unless set.
        /// </summary>
        public bool Global { get => _global; set => _global = value; }

        public override string NodeName => "DeallocateCursor";
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Cursor != null)
            {
                visitor.Visit(Cursor);
            }
            base.AcceptChildren(ref visitor);
        }
    }
}
