/*
 * Groups one quoted-string head, one numeric tail and a list of further quoted strings into a
 * single T-SQL node. The parser fills it through the properties, each of which makes this node the
 * parent of what it stores. AcceptChildren passes the head, the tail, each non-null list entry and
 * then the base content to the visitor.
 */
namespace Parser.TSQL.Base
{
    using Parser.Base;
    using System;
    using System.Text;
    using System.Text.Json;
    using System.Text.Json.Serialization;

    internal sealed class PairedClauseNode3 : Parser.Base.AstNode
    {
        // Collections
        Parser.Base.OwnedList<global::QuotedStringLiteral> clauses;
        // Directives
        global::QuotedStringLiteral head;
        global::NumericLiteral tail;

        // Methods
        public PairedClauseNode3(Parser.Base.TextRange range) : base(range)
        {
        }

        // Overrides

        /// <summary>
        /// Returns the node name.
        /// </summary>
        public override string NodeName => StringResolver.GetString(-322563599);

        /// <summary>
        /// Accepts the children of the node.
        /// </summary>
        /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
        /// <param name="visitor">Visitor.</param>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // One nodes
            if (this.Head != null) visitor.Visit(this.Head);
            // Head and Tail are both optional; a null one is skipped rather than handed to the
            // visitor.
            if (this.Tail != null) visitor.Visit(this.Tail);
            // Many nodes
            foreach (var item in this.Clauses) if (item != null) visitor.Visit(item);
            // Tokens and simple objects
            base.AcceptChildren(ref visitor);
        }

        // Properties
        [Parser.Base.Child]
        internal global::QuotedStringLiteral Head
        {
            get
            {
                return this.head;
            }
            set
            {
                this.head = value;
                // Only a non-null head gets this node as parent; assigning null just empties the
                // field.
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::NumericLiteral Tail
        {
            get
            {
                return this.tail;
            }
            set
            {
                this.tail = value;
                value?.SetParentNode(this);
            }
        }

        // Collections
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<global::QuotedStringLiteral> Clauses
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                // The list is owned by this node from creation and is made on first read,
                // including the read that AcceptChildren performs.
                return this.clauses ?? (this.clauses = new Parser.Base.OwnedList<global::QuotedStringLiteral>(this));
            }
        }
    }
}
