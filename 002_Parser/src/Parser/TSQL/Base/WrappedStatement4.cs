/*
 * Holds a T-SQL statement whose only content is an optional simple name. The property that stores
 * the name makes this statement its parent, and AcceptChildren visits it, when present, before the
 * base content.
 */
namespace Parser.TSQL.Base
{
    using Parser.Base;
    using System;
    using System.Text;
    using System.Text.Json;
    using System.Text.Json.Serialization;

    /// <summary>
    /// Has no flags or lists, so the single name is its whole child state.
    /// </summary>
    internal sealed class WrappedStatement4 : Parser.TSQL.Base.Ast.Statement
    {
        // Directives
        global::SimpleName inner;

        // Methods
        public WrappedStatement4(Parser.Base.TextRange range) : base(range)
        {
        }

        // Overrides

        /// <summary>
        /// Returns the node name.
        /// </summary>
        public override string NodeName => StringResolver.GetString(-322555986);

        /// <summary>
        /// Accepts the children of the node.
        /// </summary>
        /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
        /// <param name="visitor">Visitor.</param>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // One nodes
            if (this.Inner != null) visitor.Visit(this.Inner);
            // Tokens and simple objects
            base.AcceptChildren(ref visitor);
        }

        // Properties
        [Parser.Base.Child]
        internal global::SimpleName Inner
        {
            get
            {
                return this.inner;
            }
            set
            {
                this.inner = value;
                // A non-null name is linked to this statement as parent; assigning null clears the
                // field and does not detach the name held before.
                value?.SetParentNode(this);
            }
        }
    }
}
