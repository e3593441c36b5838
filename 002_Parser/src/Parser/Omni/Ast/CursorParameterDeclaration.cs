/*
 * Declares one cursor parameter as an expression node holding a name and a named data type. Both
 * are parented on init, and AcceptChildren visits the name before the data type, skipping nulls,
 * then calls the base class.
 */
using Parser.Base;

namespace Parser.Omni.Ast {

    public sealed class CursorParameterDeclaration : Expression {

        private Identifier _name;
        /// <summary>
        /// Typed as NamedDataType, so only a named type can be stored here, not a general
        /// DataTypeDefinition.
        /// </summary>
        private NamedDataType _dataType;

        public CursorParameterDeclaration(TextRange textRange) : base(textRange) {
        }

        [Child]
        public Identifier Name {
            get {
                return _name;
            }
            init {
                _name = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public NamedDataType DataType {
            get {
                return _dataType;
            }
            init {
                _dataType = value;
                value?.SetParentNode(this);
            }
        }

        public override string NodeName => nameof(CursorParameterDeclaration);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
            if (Name != null) { visitor.Visit(Name); }
            if (DataType != null) { visitor.Visit(DataType); }

            base.AcceptChildren(ref visitor);
        }
    }
}
