/*
 * Describes a single cube measure made of a measure name, a base-measure clause and a
 * calculated-measure clause. Each is set once through init and parented to this node.
 * AcceptChildren visits the two clauses before the name, skipping any that are null, then calls
 * the base implementation.
 */
using Parser.Base;

namespace Parser.Omni.Ast {

    public sealed class CubeMeas : AstNode {

        private BaseMeasClause _baseMeasClause;
        private CalcMeasClause _calcMeasClause;
        private Identifier _measName;

        public CubeMeas(TextRange textRange) : base(textRange) {
        }

        [Child]
        public BaseMeasClause BaseMeasClause {
            get {
                return _baseMeasClause;
            }
            init {
                _baseMeasClause = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public CalcMeasClause CalcMeasClause {
            get {
                return _calcMeasClause;
            }
            init {
                _calcMeasClause = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Identifier MeasName {
            get {
                return _measName;
            }
            init {
                _measName = value;
                value?.SetParentNode(this);
            }
        }

        public override string NodeName => nameof(CubeMeas);

        /// <summary>
        /// The visiting order is base clause, calculated clause, then name, so a visitor that needs
        /// the name first must fetch it from MeasName rather than wait for this walk.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
            if (BaseMeasClause != null) { visitor.Visit(BaseMeasClause); }
            if (CalcMeasClause != null) { visitor.Visit(CalcMeasClause); }
            if (MeasName != null) { visitor.Visit(MeasName); }

            base.AcceptChildren(ref visitor);
        }
    }
}
