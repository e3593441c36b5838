/*
 * Holds a T-SQL statement built from two simple names, an on/off option node and a list of
 * column-alter statements. It keeps no flags of its own, so all of its state is child nodes. Those
 * children are set through properties that make this statement their parent, and the list is
 * created on demand and owned by this statement. AcceptChildren visits First, Second and Third,
 * then each non-null item, then the base content.
 */
namespace Parser.TSQL.Base
{
    using Parser.Base;
    using System;
    using System.Linq;
    using System.Text;
    using System.Text.Json;
    using System.Text.Json.Serialization;

    internal sealed class MultiPartStatement2 : Parser.TSQL.Base.Ast.Statement
    {
        // Collections
        Parser.Base.OwnedList<global::ColumnAlterStatement> items;
        // Directives
        global::SimpleName first;
        global::SimpleName second;
        global::OnOffOptionNode third;

        // Methods
        public MultiPartStatement2(Parser.Base.TextRange range) : base(range)
        {
        }

        // Overrides

        /// <summary>
        /// Returns the node name.
        /// </summary>
        public override string NodeName => StringResolver.GetString(-322549982);

        /// <summary>
        /// Accepts the children of the node.
        /// </summary>
        /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
        /// <param name="visitor">Visitor.</param>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // One nodes
            if (this.First != null) visitor.Visit(this.First);
            if (this.Second != null) visitor.Visit(this.Second);
            // Third is an option node rather than a name, yet it is visited in the same
            // single-child pass, before any list item.
            if (this.Third != null) visitor.Visit(this.Third);
            // Many nodes
            foreach (var item in this.Items) if (item != null) visitor.Visit(item);
            // Tokens and simple objects
            base.AcceptChildren(ref visitor);
        }

        // Properties
        [Parser.Base.Child]
        internal global::SimpleName First
        {
            get
            {
                return this.first;
            }
            set
            {
                this.first = value;
                // Assign through this property, not the field, so the name is linked to this
                // statement as parent; null clears the field without a parent call.
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::SimpleName Second
        {
            get
            {
                return this.second;
            }
            set
            {
                this.second = value;
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::OnOffOptionNode Third
        {
            get
            {
                return this.third;
            }
            set
            {
                this.third = value;
                value?.SetParentNode(this);
            }
        }

        // Collections
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<global::ColumnAlterStatement> Items
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                // Reading Items creates the list if needed, so AcceptChildren leaves every visited
                // statement with an allocated, possibly empty list.
                return this.items ?? (this.items = new Parser.Base.OwnedList<global::ColumnAlterStatement>(this));
            }
        }
    }
}
