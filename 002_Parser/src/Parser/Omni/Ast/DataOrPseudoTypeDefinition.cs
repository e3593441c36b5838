/*
 * Holds a type position that can carry a DataTypeDefinition, a PseudoType, or both, alongside a
 * DataOrPseudoTypeType value in Type. Both children are set through init and parented here.
 * AcceptChildren visits whichever is non-null, the data type first, then the base class.
 */
using Parser.Base;

namespace Parser.Omni.Ast {

    public sealed class DataOrPseudoTypeDefinition : AstNode {

        private readonly DataOrPseudoTypeType _type;
        private DataTypeDefinition _dataType;
        private PseudoType _pseudoType;

        public DataOrPseudoTypeDefinition(TextRange textRange) : base(textRange) {
        }

        /// <summary>
        /// Type is a plain value, not a child node, so the walk never reaches it.
        /// </summary>
        public DataOrPseudoTypeType Type {
            get {
                return _type;
            }
            init {
                _type = value;
            }
        }

        [Child]
        public DataTypeDefinition DataType {
            get {
                return _dataType;
            }
            init {
                _dataType = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public PseudoType PseudoType {
            get {
                return _pseudoType;
            }
            init {
                _pseudoType = value;
                value?.SetParentNode(this);
            }
        }

        public override string NodeName => nameof(DataOrPseudoTypeDefinition);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
            if (DataType != null) { visitor.Visit(DataType); }
            if (PseudoType != null) { visitor.Visit(PseudoType); }

            base.AcceptChildren(ref visitor);
        }
    }
}
