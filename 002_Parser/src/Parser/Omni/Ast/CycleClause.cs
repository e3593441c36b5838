/*
 * Holds a CYCLE clause attached to a Cte: two value expressions, a mark alias and a list of alias
 * identifiers, all set through init and parented to this node. AcceptChildren visits CycleValue,
 * NoCycleValue and CycleMarkAlias, then every non-null alias in array order, then the base class.
 */
using Parser.Base;

namespace Parser.Omni.Ast {

    public sealed class CycleClause : AstNode {

        /// <summary>
        /// Both value expressions are typed as a general Expression, so any expression node, not
        /// only a literal, can be stored.
        /// </summary>
        private Expression _cycleValue;
        private Expression _noCycleValue;
        private Identifier _cycleMarkAlias;
        private Identifier[] _aliases;

        public CycleClause(TextRange textRange) : base(textRange) {
        }

        [Child]
        public Expression CycleValue {
            get {
                return _cycleValue;
            }
            init {
                _cycleValue = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Expression NoCycleValue {
            get {
                return _noCycleValue;
            }
            init {
                _noCycleValue = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Identifier CycleMarkAlias {
            get {
                return _cycleMarkAlias;
            }
            init {
                _cycleMarkAlias = value;
                value?.SetParentNode(this);
            }
        }

        /// <summary>
        /// The array may be null or hold null entries; only the identifiers that are present get
        /// parented, and AcceptChildren applies the same null checks.
        /// </summary>
        [Child]
        public Identifier[] Aliases {
            get {
                return _aliases;
            }
            init {
                _aliases = value;
                if (value != null) {
                    foreach (Identifier i in value) { i?.SetParentNode(this); }
                }
            }
        }

        public override string NodeName => nameof(CycleClause);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
            if (CycleValue != null) { visitor.Visit(CycleValue); }
            if (NoCycleValue != null) { visitor.Visit(NoCycleValue); }
            if (CycleMarkAlias != null) { visitor.Visit(CycleMarkAlias); }

            if (Aliases != null) {
                foreach (Identifier c in Aliases) {
                    if (c != null) { visitor.Visit(c); }
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }
}
