/*
 * Represents a cursor FOR loop with its record variable, a cursor name or inline Select, cursor
 * parameters, the body statements and an optional end label. Children assigned through init are
 * parented to this node. AcceptChildren walks the record, the cursor name, the inline Select, the end
 * label, the body statements in order, and then the cursor parameters, before the base class.
 */
using Parser.Base;
using System;

namespace Parser.Omni.Ast {

    public sealed class CursorForLoopStatement : LabelableStatement {

        /// <summary>
        /// These readonly fields can still be assigned because init accessors run during object
        /// initialization; after that they are fixed.
        /// </summary>
        private readonly CursorForLoopInType _inType;
        private readonly Select _select;
        /// <summary>
        /// Defaults to an empty array so a loop without cursor arguments enumerates cleanly; init
        /// may still replace it with null.
        /// </summary>
        private readonly CursorParameterDeclaration[] _cursorParameters = Array.Empty<CursorParameterDeclaration>();
        private Identifier _record;
        private FullName _cursorName;
        private Identifier _endLabel;
        /// <summary>
        /// Unlike the parameters, the body has no default and stays null until assigned.
        /// </summary>
        private Statement[] _statements;

        public CursorForLoopStatement(TextRange textRange) : base(textRange) {
        }

        public CursorForLoopInType InType {
            get {
                return _inType;
            }
            init {
                _inType = value;
            }
        }

        [Child]
        public Identifier Record {
            get {
                return _record;
            }
            init {
                _record = value;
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
        public FullName CursorName {
            get {
                return _cursorName;
            }
            init {
                _cursorName = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Identifier EndLabel {
            get {
                return _endLabel;
            }
            init {
                _endLabel = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Statement[] Statements {
            get {
                return _statements;
            }
            init {
                _statements = value;
                if (value != null) {
                    foreach (Statement i in value) { i?.SetParentNode(this); }
                }
            }
        }

        public CursorParameterDeclaration[] CursorParameters {
            get {
                return _cursorParameters;
            }
            init {
                _cursorParameters = value;
                if (value != null) {
                    foreach (CursorParameterDeclaration i in value) { i?.SetParentNode(this); }
                }
            }
        }

        public override string NodeName => nameof(CursorForLoopStatement);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
            if (Record != null) { visitor.Visit(Record); }
            if (CursorName != null) { visitor.Visit(CursorName); }
            if (Select != null) { visitor.Visit(Select); }
            if (EndLabel != null) { visitor.Visit(EndLabel); }

            // The body is visited in array order, so statements are seen in the order they were
            // stored; null slots are skipped.
            if (Statements != null) {
                foreach (Statement c in Statements) {
                    if (c != null) { visitor.Visit(c); }
                }
            }

            if (CursorParameters != null) {
                foreach (CursorParameterDeclaration n in CursorParameters) {
                    if (n != null) { visitor.Visit(n); }
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }
}
