/*
 * Describes an array data type: an OmniType value plus a list of integer literal dimensions. The
 * dimensions are parented on init and visited in array order by AcceptChildren, skipping null
 * entries, before the base class runs.
 */
using Parser.Base;

namespace Parser.Omni.Ast {

    public sealed class DataTypeArray : AstNode {

        private readonly OmniType _type;
        private IntegerLiteral[] _dimensions;

        public DataTypeArray(TextRange textRange) : base(textRange) {
        }

        public OmniType Type {
            get {
                return _type;
            }
            init {
                _type = value;
            }
        }

        /// <summary>
        /// No default is given, so Dimensions is null until set; two literals give two visited
        /// children, and a null array gives none.
        /// </summary>
        [Child]
        public IntegerLiteral[] Dimensions {
            get {
                return _dimensions;
            }
            init {
                _dimensions = value;
                if (value != null) {
                    foreach (IntegerLiteral i in value) { i?.SetParentNode(this); }
                }
            }
        }

        public override string NodeName => nameof(DataTypeArray);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
            if (Dimensions != null) {
                foreach (IntegerLiteral c in Dimensions) {
                    if (c != null) { visitor.Visit(c); }
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }
}
