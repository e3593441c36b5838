/*
 * Describes an encryption mechanism: a mechanism type kept as a plain value, three simple-name
 * children and a quoted-string option. The three names are the key name, the value and the
 * password. Each child property makes this node the parent of what it stores. AcceptChildren
 * visits the key name, value, password and option in that order before the base content.
 */
namespace Parser.TSQL.Base
{
    using Parser.Base;
    using Parser.Db2.Ast;
    using System;
    using System.Text;
    using System.Text.Json;
    using System.Text.Json.Serialization;

    internal sealed class EncryptionMechanismNode : Parser.Base.AstNode
    {
        // Properties
        Parser.TSQL.Base.EncryptingMechanismType mechanismType;
        // Directives
        global::SimpleName keyName;
        /// <summary>
        /// valueNode backs the Value property; inside that setter, value is the incoming node, not
        /// this field.
        /// </summary>
        global::SimpleName valueNode;
        /// <summary>
        /// The password is a SimpleName node like the key name, so it is linked and visited as an
        /// ordinary child.
        /// </summary>
        global::SimpleName password;
        global::QuotedStringLiteral option;

        // Methods
        public EncryptionMechanismNode(Parser.Base.TextRange range) : base(range)
        {
        }

        /// <summary>
        /// The mechanism type is not passed to the visitor by AcceptChildren and holds the enum
        /// default until set.
        /// </summary>
        internal Parser.TSQL.Base.EncryptingMechanismType GetMechanismType()
        {
            return this.mechanismType;
        }
        internal void SetMechanismType(Parser.TSQL.Base.EncryptingMechanismType value)
        {
            this.mechanismType = value;
        }

        // Overrides

        /// <summary>
        /// Returns the node name.
        /// </summary>
        public override string NodeName => StringResolver.GetString(-322559103);

        /// <summary>
        /// Accepts the children of the node.
        /// </summary>
        /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
        /// <param name="visitor">Visitor.</param>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // One nodes
            if (this.KeyName != null) visitor.Visit(this.KeyName);
            if (this.Value != null) visitor.Visit(this.Value);
            if (this.Password != null) visitor.Visit(this.Password);
            // Option is the only quoted-string child and is visited last of the four, skipped when
            // null.
            if (this.Option != null) visitor.Visit(this.Option);
            // Tokens and simple objects
            base.AcceptChildren(ref visitor);
        }

        // Properties
        [Parser.Base.Child]
        internal global::SimpleName KeyName
        {
            get
            {
                return this.keyName;
            }
            set
            {
                this.keyName = value;
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::SimpleName Value
        {
            get
            {
                return this.valueNode;
            }
            set
            {
                this.valueNode = value;
                // Only a non-null node is given this node as parent; null clears the field.
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::SimpleName Password
        {
            get
            {
                return this.password;
            }
            set
            {
                this.password = value;
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::QuotedStringLiteral Option
        {
            get
            {
                return this.option;
            }
            set
            {
                this.option = value;
                value?.SetParentNode(this);
            }
        }
    }
}
