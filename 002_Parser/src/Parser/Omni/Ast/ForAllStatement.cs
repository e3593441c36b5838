/*
 * Models a labelable FORALL statement. A BoundsClause, the DML statement it carries and an index
 * identifier are children parented to this node, while SaveExceptions is fixed once the node is
 * initialized. AcceptChildren visits the bounds, then the DML statement, then the index identifier
 * last, skipping any that are null, before passing control to LabelableStatement.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class ForAllStatement : LabelableStatement
    {
        /// <summary>
        /// The field is readonly, so it can be set only in the constructor or in the init accessor
        /// of SaveExceptions.
        /// </summary>
        private readonly bool saveExceptions;
        private BoundsClause boundsClause;
        private Statement dmlStatement;
        private Identifier index;

        public ForAllStatement(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public BoundsClause BoundsClause
        {
            get => boundsClause;
            init
            {
                boundsClause = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Statement DmlStatement
        {
            get => dmlStatement;
            init
            {
                dmlStatement = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Identifier Index
        {
            get => index;
            init
            {
                index = value;
                value?.SetParentNode(this);
            }
        }

        public bool SaveExceptions
        {
            get => saveExceptions;
            init => saveExceptions = value;
        }

        public override string NodeName => "ForAllStatement";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (BoundsClause != null)
                visitor.Visit(BoundsClause);

            if (DmlStatement != null)
                visitor.Visit(DmlStatement);

            if (Index != null)
                visitor.Visit(Index);

            base.AcceptChildren(ref visitor);
        }
    }
}
