/*
 * Models an INDICES OF control whose source may be an expression, a SQL statement, a named cursor
 * or a cursor variable, all optional and set once through init accessors. Each assignment makes
 * this node the child's parent, and AcceptChildren passes the non-null ones to the visitor in
 * declaration order before the base class runs.
 */
using Parser.Base;
namespace Parser.Omni.Ast
{
    public sealed class IndicesOfControl : AstNode
    {
        public IndicesOfControl(TextRange textRange) : base(textRange)
        { }

        private Expression _expression;

        [Child]
        public Expression Expression
        {
            get => _expression;
            init
            {
                _expression = value;
                value?.SetParentNode(this);
            }
        }

        private Statement _sqlStatement;

        /// <summary>
        /// Typed as the general Statement, so any Statement subtype is accepted here.
        /// </summary>
        [Child]
        public Statement SqlStatement
        {
            get => _sqlStatement;
            init
            {
                _sqlStatement = value;
                value?.SetParentNode(this);
            }
        }

        private FullName _cursor;

        [Child]
        public FullName Cursor
        {
            get => _cursor;
            init
            {
                _cursor = value;
                value?.SetParentNode(this);
            }
        }

        private Identifier _cursorVariable;

        [Child]
        public Identifier CursorVariable
        {
            get => _cursorVariable;
            init
            {
                _cursorVariable = value;
                value?.SetParentNode(this);
            }
        }

        public override string NodeName => "Indices Of Clause";

        /// <summary>
        /// Nothing here checks that only one source is set; if several are, every one of them is
        /// visited.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Expression != null)
            {
                visitor.Visit(Expression);
            }
            if (SqlStatement != null)
            {
                visitor.Visit(SqlStatement);
            }
            if (Cursor != null)
            {
                visitor.Visit(Cursor);
            }
            if (CursorVariable != null)
            {
                visitor.Visit(CursorVariable);
            }

            base.AcceptChildren(ref visitor);
        }
    }
}
