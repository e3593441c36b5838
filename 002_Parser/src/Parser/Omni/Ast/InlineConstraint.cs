/*
 * Describes a constraint written inline with a column: an optional name and state, a kind, a NOT
 * NULL flag and, depending on the kind, a references clause or a check expression. Node-typed
 * values are linked to this node when assigned, while Type and NotNull are plain values that are
 * neither linked nor visited.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast
{
    public sealed class InlineConstraint : AstNode
    {
        public InlineConstraint(TextRange textRange) : base(textRange)
        { }

        private Identifier _constraintName;

        [Child]
        public Identifier ConstraintName
        {
            get => _constraintName;
            init
            {
                _constraintName = value;
                value?.SetParentNode(this);
            }
        }

        private ConstraintState _constraintState;

        [Child]
        public ConstraintState ConstraintState
        {
            get => _constraintState;
            init
            {
                _constraintState = value;
                value?.SetParentNode(this);
            }
        }

        /// <summary>
        /// A readonly field can still be written in the accessor below because init accessors run
        /// during object initialization.
        /// </summary>
        private readonly InlineConstraintType _type;

        public InlineConstraintType Type
        {
            get => _type;
            init
            {
                _type = value;
            }
        }

        private Boolean _notNull;

        public Boolean NotNull
        {
            get => _notNull;
            init
            {
                _notNull = value;
            }
        }

        //REFERENCES and CHECK
        private ReferencesClause _references;

        /// <summary>
        /// Nothing in this class ties References or CheckExpression to Type, so keeping them
        /// consistent with the kind depends on whoever builds the node.
        /// </summary>
        [Child]
        public ReferencesClause References
        {
            get => _references;
            init
            {
                _references = value;
                value?.SetParentNode(this);
            }
        }

        private Expression _checkExpression;

        [Child]
        public Expression CheckExpression
        {
            get => _checkExpression;
            init
            {
                _checkExpression = value;
                value?.SetParentNode(this);
            }
        }


        public override String NodeName => "Inline constraint";

        /// <summary>
        /// Visits name, state, references and check expression in that order, skipping nulls; an
        /// unnamed constraint with only NotNull set visits nothing here.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (ConstraintName != null)
            {
                visitor.Visit(ConstraintName);
            }
            if (ConstraintState != null)
            {
                visitor.Visit(ConstraintState);
            }
            if (References != null)
            {
                visitor.Visit(References);
            }
            if (CheckExpression != null)
            {
                visitor.Visit(CheckExpression);
            }
            base.AcceptChildren(ref visitor);
        }
    }
}
