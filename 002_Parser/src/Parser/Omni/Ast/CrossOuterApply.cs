/*
 * Represents an APPLY join between two table references, with Type holding a CrossOuterApplyType
 * value. Both sides are set once through init accessors, which also make this node their parent.
 * AcceptChildren walks the left side before the right, then defers to the base class.
 */
using Parser.Base;

namespace Parser.Omni.Ast {

    public sealed class CrossOuterApply : AstNode {

        private readonly CrossOuterApplyType _type;
        private TableReference _left;
        private TableReference _right;

        public CrossOuterApply(TextRange textRange) : base(textRange) {
        }

        public CrossOuterApplyType Type {
            get {
                return _type;
            }
            init {
                _type = value;
            }
        }

        [Child]
        public TableReference Left {
            get {
                return _left;
            }
            init {
                _left = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public TableReference Right {
            get {
                return _right;
            }
            init {
                _right = value;
                value?.SetParentNode(this);
            }
        }

        public override string NodeName => nameof(CrossOuterApply);

        /// <summary>
        /// A null side is skipped rather than visited, so a partly built node can still be walked.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
            if (Left != null) { visitor.Visit(Left); }
            if (Right != null) { visitor.Visit(Right); }

            base.AcceptChildren(ref visitor);
        }
    }
}
