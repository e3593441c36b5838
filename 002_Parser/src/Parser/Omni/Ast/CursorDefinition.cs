/*
 * Describes a cursor declaration: its parameters, the Select it runs and two optional return-type
 * children, a cast and a data type definition. Each child set through init becomes a child of this
 * node. AcceptChildren visits the return cast, the query and the return data type, then each
 * parameter, then the base class.
 */
using Parser.Base;
using System;

namespace Parser.Omni.Ast {

    public sealed class CursorDefinition : ItemDeclaration {

        /// <summary>
        /// Starts as an empty array so a cursor built without parameters can be enumerated without
        /// a null check; init can still assign null, which is why AcceptChildren checks for it.
        /// </summary>
        private ParameterDeclaration[] _parameters = Array.Empty<ParameterDeclaration>();
        private SuffixCast _returnCastType;
        private Select _select;
        private DataTypeDefinition _returnDataType;

        public CursorDefinition(TextRange textRange) : base(textRange) {
        }

        [Child]
        public SuffixCast ReturnCastType {
            get {
                return _returnCastType;
            }
            init {
                _returnCastType = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Select Select {
            get {
                return _select;
            }
            init {
                _select = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public DataTypeDefinition ReturnDataType {
            get {
                return _returnDataType;
            }
            init {
                _returnDataType = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public ParameterDeclaration[] Parameters {
            get {
                return _parameters;
            }
            init {
                _parameters = value;
                if (value != null) {
                    // Null entries are tolerated and simply left unparented.
                    foreach (ParameterDeclaration i in value) { i?.SetParentNode(this); }
                }
            }
        }

        public override string NodeName => nameof(CursorDefinition);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
            if (ReturnCastType != null) { visitor.Visit(ReturnCastType); }
            if (Select != null) { visitor.Visit(Select); }
            if (ReturnDataType != null) { visitor.Visit(ReturnDataType); }

            if (Parameters != null) {
                foreach (ParameterDeclaration c in Parameters) {
                    if (c != null) { visitor.Visit(c); }
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }
}
