/*
 * Names a procedure by owner and name, with a list of argument data types and a designator type
 * drawn from the Db2 enums. Owner and name are QualifiedName2 children linked to this node when
 * set. The arguments sit in a list created on first read with this node as owner. AcceptChildren
 * visits the owner, the name and every non-null argument, then the base content.
 */
namespace Parser.TSQL.Base
{
    using Parser.Base;
    using System;
    using System.Text;
    using System.Text.Json;
    using System.Text.Json.Serialization;

    internal sealed class ProcedureDesignatorNode : Parser.Base.AstNode
    {
        // Properties
        Parser.Db2.ProcedureDesignatorType designatorType;
        // Collections
        Parser.Base.OwnedList<global::DataTypeNode> arguments;
        // Directives
        global::QualifiedName2 owner;
        /// <summary>
        /// Owner and Name share one type, so only the property used tells them apart; nothing here
        /// inspects their content.
        /// </summary>
        global::QualifiedName2 name;

        // Methods
        public ProcedureDesignatorNode(Parser.Base.TextRange range) : base(range)
        {
        }

        /// <summary>
        /// The designator type is not a child and is not passed to the visitor by AcceptChildren;
        /// it holds the enum default until set.
        /// </summary>
        internal Parser.Db2.ProcedureDesignatorType GetDesignatorType()
        {
            return this.designatorType;
        }
        internal void SetDesignatorType(Parser.Db2.ProcedureDesignatorType value)
        {
            this.designatorType = value;
        }

        // Overrides

        /// <summary>
        /// Returns the node name.
        /// </summary>
        public override string NodeName => StringResolver.GetString(-322515704);

        /// <summary>
        /// Accepts the children of the node.
        /// </summary>
        /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
        /// <param name="visitor">Visitor.</param>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // One nodes
            if (this.Owner != null) visitor.Visit(this.Owner);
            if (this.Name != null) visitor.Visit(this.Name);
            // Many nodes
            foreach (var item in this.Arguments) if (item != null) visitor.Visit(item);
            // Tokens and simple objects
            base.AcceptChildren(ref visitor);
        }

        // Properties
        [Parser.Base.Child]
        internal global::QualifiedName2 Owner
        {
            get
            {
                return this.owner;
            }
            set
            {
                this.owner = value;
                // A null owner clears the field and skips SetParentNode.
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::QualifiedName2 Name
        {
            get
            {
                return this.name;
            }
            set
            {
                this.name = value;
                value?.SetParentNode(this);
            }
        }

        // Collections
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<global::DataTypeNode> Arguments
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                // The list is made on first access, including the access in AcceptChildren, which
                // skips null entries.
                return this.arguments ?? (this.arguments = new Parser.Base.OwnedList<global::DataTypeNode>(this));
            }
        }
    }
}
