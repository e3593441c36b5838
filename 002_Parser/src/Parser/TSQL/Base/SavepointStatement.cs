/*
 * Holds a Db2 savepoint statement whose release, rollback and chained variants are recorded as
 * three flags behind Get/Set pairs, with the savepoint name as its only child node.
 * CreateOmniSavepoint produces the dialect-neutral Omni Savepoint from the text range and the name
 * converted by ToOmniIdentifier.
 */
namespace Parser.TSQL.Base
{
    using Parser.Base;
    using Parser.Db2.Ast;
    using System;
    using System.Text;
    using System.Text.Json;
    using System.Text.Json.Serialization;

    internal sealed class SavepointStatement : Parser.Db2.Ast.Statement
    {
        // Properties
        bool isRelease;
        /// <summary>
        /// The flags are independent booleans, so any combination can be stored; each starts false
        /// until set.
        /// </summary>
        bool isRollback;
        bool isChained;
        // Directives
        IdentifierExpression name;

        // Methods
        public SavepointStatement(Parser.Base.TextRange range) : base(range)
        {
        }

        // Overrides

        /// <summary>
        /// Returns the converted node.
        /// </summary>
        internal Parser.Omni.Ast.Savepoint CreateOmniSavepoint() => new Parser.Omni.Ast.Savepoint(this.TextRange)
        {
            Name = this.Name.ToOmniIdentifier(),
        };
        /// <summary>
        /// CreateOmniSavepoint reads Name without a null check, so a name must be set before
        /// conversion, and none of these three flags is copied to the Omni node.
        /// </summary>
        internal bool GetIsRelease()
        {
            return this.isRelease;
        }
        internal void SetIsRelease(bool value)
        {
            this.isRelease = value;
        }
        internal bool GetIsRollback()
        {
            return this.isRollback;
        }
        internal void SetIsRollback(bool value)
        {
            this.isRollback = value;
        }
        internal bool GetIsChained()
        {
            return this.isChained;
        }
        internal void SetIsChained(bool value)
        {
            this.isChained = value;
        }

        /// <summary>
        /// Returns the node name.
        /// </summary>
        public override string NodeName => StringResolver.GetString(-322514977);

        /// <summary>
        /// Accepts the children of the node.
        /// </summary>
        /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
        /// <param name="visitor">Visitor.</param>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // One nodes
            if (this.Name != null) visitor.Visit(this.Name);
            // Tokens and simple objects
            base.AcceptChildren(ref visitor);
        }

        // Properties
        [Parser.Base.Child]
        internal IdentifierExpression Name
        {
            get
            {
                return this.name;
            }
            set
            {
                this.name = value;
                // Only a non-null name is given this statement as parent; null just clears the
                // field.
                value?.SetParentNode(this);
            }
        }
    }
}
