/*
 * Models a CURRENT OF reference as an expression whose only child is the cursor name. The name is
 * parented on init, and AcceptChildren visits it when present before deferring to the base class.
 */
using Parser.Base;

namespace Parser.Omni.Ast {

    public sealed class CurrentOfClause : Expression {

        private Identifier _cursorName;

        public CurrentOfClause(TextRange textRange) : base(textRange) {
        }

        [Child]
        public Identifier CursorName {
            get {
                return _cursorName;
            }
            init {
                _cursorName = value;
                value?.SetParentNode(this);
            }
        }

        public override string NodeName => nameof(CurrentOfClause);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
            if (CursorName != null) { visitor.Visit(CursorName); }

            base.AcceptChildren(ref visitor);
        }
    }
}
