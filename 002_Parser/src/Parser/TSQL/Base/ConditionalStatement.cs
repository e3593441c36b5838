/*
 * Holds a Teradata conditional statement: a condition expression, two identifier children for the
 * true and false sides, and a list of nested statements. Child properties link each stored node to
 * this statement as parent. The statement list is created on first read with this statement as
 * owner. AcceptChildren visits TrueBranch, Condition and FalseBranch, then each non-null nested
 * statement, then the base content.
 */
namespace Parser.TSQL.Base
{
    using Parser.Base;
    using System;
    using System.Text;
    using System.Text.Json;
    using System.Text.Json.Serialization;

    internal sealed class ConditionalStatement : Parser.Teradata.Ast.Statement
    {
        // Collections
        Parser.Base.OwnedList<Parser.Teradata.Ast.Statement> branches;
        // Directives
        global::IdentifierNode trueBranch;
        Parser.Teradata.Ast.Expression condition;
        /// <summary>
        /// Both branch fields are identifier nodes, not statements; nested statements live only in
        /// the branches list.
        /// </summary>
        global::IdentifierNode falseBranch;

        // Methods
        public ConditionalStatement(Parser.Base.TextRange range) : base(range)
        {
        }

        // Overrides

        /// <summary>
        /// Returns the node name.
        /// </summary>
        public override string NodeName => StringResolver.GetString(-322515924);

        /// <summary>
        /// Accepts the children of the node.
        /// </summary>
        /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
        /// <param name="visitor">Visitor.</param>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // One nodes
            if (this.TrueBranch != null) visitor.Visit(this.TrueBranch);
            // The condition is visited after TrueBranch, so a visitor that must see the condition
            // first cannot rely on this order.
            if (this.Condition != null) visitor.Visit(this.Condition);
            if (this.FalseBranch != null) visitor.Visit(this.FalseBranch);
            // Many nodes
            foreach (var item in this.Branches) if (item != null) visitor.Visit(item);
            // Tokens and simple objects
            base.AcceptChildren(ref visitor);
        }

        // Properties
        [Parser.Base.Child]
        internal global::IdentifierNode TrueBranch
        {
            get
            {
                return this.trueBranch;
            }
            set
            {
                this.trueBranch = value;
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal Parser.Teradata.Ast.Expression Condition
        {
            get
            {
                return this.condition;
            }
            set
            {
                this.condition = value;
                // Only a non-null expression gets this statement as parent; assigning null clears
                // the field without detaching the old one.
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::IdentifierNode FalseBranch
        {
            get
            {
                return this.falseBranch;
            }
            set
            {
                this.falseBranch = value;
                value?.SetParentNode(this);
            }
        }

        // Collections
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<Parser.Teradata.Ast.Statement> Branches
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                // Reading Branches creates the list if needed, including during AcceptChildren.
                return this.branches ?? (this.branches = new Parser.Base.OwnedList<Parser.Teradata.Ast.Statement>(this));
            }
        }
    }
}
