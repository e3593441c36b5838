/*
 * Holds an object definition with replace and volatile flags and an object kind from the Teradata
 * enums. It also has a name and a body as qualified-name children, plus two lists of logging
 * attributes and further qualified names. The flags and kind are plain fields behind Get/Set
 * pairs. Children are linked to this node as parent when set, and the lists are created on demand
 * with this node as owner. AcceptChildren visits Name, Body, every attribute and every item, then
 * the base content.
 */
namespace Parser.TSQL.Base
{
    using Parser.Base;
    using System;
    using System.Text;
    using System.Text.Json;
    using System.Text.Json.Serialization;

    internal sealed class ObjectDefinitionNode : Parser.Base.AstNode
    {
        // Properties
        bool isReplace;
        bool isVolatile;
        /// <summary>
        /// The kind keeps its enum default until set, so an unset kind reads the same as one set
        /// explicitly to that default.
        /// </summary>
        Parser.Teradata.ObjectKind objectKind;
        // Collections
        Parser.Base.OwnedList<global::LoggingNode> attributes;
        Parser.Base.OwnedList<global::QualifiedNameExpression> items;
        // Directives
        global::QualifiedNameExpression name;
        /// <summary>
        /// Body has the same type as Name, so the two are told apart only by which property the
        /// parser assigns.
        /// </summary>
        global::QualifiedNameExpression body;

        // Methods
        public ObjectDefinitionNode(Parser.Base.TextRange range) : base(range)
        {
        }

        /// <summary>
        /// These Get/Set pairs are plain field access; AcceptChildren does not pass the flags or
        /// the kind to the visitor.
        /// </summary>
        internal bool GetIsReplace()
        {
            return this.isReplace;
        }
        internal void SetIsReplace(bool value)
        {
            this.isReplace = value;
        }
        internal bool GetIsVolatile()
        {
            return this.isVolatile;
        }
        internal void SetIsVolatile(bool value)
        {
            this.isVolatile = value;
        }
        internal Parser.Teradata.ObjectKind GetObjectKind()
        {
            return this.objectKind;
        }
        internal void SetObjectKind(Parser.Teradata.ObjectKind value)
        {
            this.objectKind = value;
        }

        // Overrides

        /// <summary>
        /// Returns the node name.
        /// </summary>
        public override string NodeName => StringResolver.GetString(-322619505);

        /// <summary>
        /// Accepts the children of the node.
        /// </summary>
        /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
        /// <param name="visitor">Visitor.</param>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // One nodes
            if (this.Name != null) visitor.Visit(this.Name);
            if (this.Body != null) visitor.Visit(this.Body);
            // Many nodes
            foreach (var item in this.Attributes) if (item != null) visitor.Visit(item);
            // Items are visited after every attribute, so a visitor sees all LoggingNode entries
            // before any qualified-name item.
            foreach (var item in this.Items) if (item != null) visitor.Visit(item);
            // Tokens and simple objects
            base.AcceptChildren(ref visitor);
        }

        // Properties
        [Parser.Base.Child]
        internal global::QualifiedNameExpression Name
        {
            get
            {
                return this.name;
            }
            set
            {
                this.name = value;
                // Only a non-null name is given this node as parent; null clears the field without
                // detaching the previous name.
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::QualifiedNameExpression Body
        {
            get
            {
                return this.body;
            }
            set
            {
                this.body = value;
                value?.SetParentNode(this);
            }
        }

        // Collections
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<global::LoggingNode> Attributes
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                return this.attributes ?? (this.attributes = new Parser.Base.OwnedList<global::LoggingNode>(this));
            }
        }
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<global::QualifiedNameExpression> Items
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                // Reading Items creates the list on first access, so visiting allocates it even
                // when it is empty.
                return this.items ?? (this.items = new Parser.Base.OwnedList<global::QualifiedNameExpression>(this));
            }
        }
    }
}
