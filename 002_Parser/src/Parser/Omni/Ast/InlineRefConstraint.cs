/*
 * Describes an inline constraint on a reference column, which can carry a scope table, a
 * constraint name, a state and a references clause. All four are optional node children linked to
 * this node on assignment. AcceptChildren visits them as state, scope table, name, references
 * clause, which puts state before name, the reverse of InlineConstraint, so order-sensitive
 * visitors should not assume the two nodes match.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast
{
    public sealed class InlineRefConstraint : AstNode
    {
        public InlineRefConstraint(TextRange textRange) : base(textRange)
        { }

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

        private FullName _scopeTable;

        [Child]
        public FullName ScopeTable
        {
            get => _scopeTable;
            init
            {
                _scopeTable = value;
                value?.SetParentNode(this);
            }
        }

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

        /// <summary>
        /// Uses the same ReferencesClause type as the References property of InlineConstraint.
        /// </summary>
        private ReferencesClause _referencesClause;

        [Child]
        public ReferencesClause ReferencesClause
        {
            get => _referencesClause;
            init
            {
                _referencesClause = value;
                value?.SetParentNode(this);
            }
        }

        public override String NodeName => "Inline ref constraint";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (ConstraintState != null)
            {
                visitor.Visit(ConstraintState);
            }
            if (ScopeTable != null)
            {
                visitor.Visit(ScopeTable);
            }
            if (ConstraintName != null)
            {
                visitor.Visit(ConstraintName);
            }
            if (ReferencesClause != null)
            {
                visitor.Visit(ReferencesClause);
            }

            base.AcceptChildren(ref visitor);
        }
    }
}
