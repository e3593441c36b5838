/*
 * Holds a parsed T-SQL statement that creates a server audit. It keeps an audit type set through
 * Get/SetAuditType, a name and a target as single children, and two lists of option clauses and
 * file options. Child properties make this statement the parent of what they store, and each list
 * is created empty on first read with this statement as owner. AcceptChildren visits the name, the
 * target, every option and every filter, then the base content.
 */
namespace Parser.TSQL.Base
{
    using Parser.Base;
    using System;
    using System.Text;
    using System.Text.Json;
    using System.Text.Json.Serialization;

    /// <summary>
    /// Represents the create server audit statement.
    /// </summary>
    internal sealed class CreateServerAuditStatement : Parser.TSQL.Base.Ast.Statement
    {
        // Properties
        Parser.TSQL.Base.CreateServerAuditType auditType;
        // Collections
        Parser.Base.OwnedList<global::AuditOptionClause> options;
        /// <summary>
        /// The two lists are separate, so a visitor meets their entries in two runs rather than
        /// interleaved.
        /// </summary>
        Parser.Base.OwnedList<global::AlterServerAuditFileOption> filters;
        // Directives
        global::SimpleName name;
        /// <summary>
        /// Target is typed as a general SqlExpression, not a name, so any expression node can be
        /// stored here.
        /// </summary>
        global::SqlExpression target;

        // Methods
        public CreateServerAuditStatement(Parser.Base.TextRange range) : base(range)
        {
        }

        /// <summary>
        /// The audit type is a plain field with the enum default until set, and AcceptChildren does
        /// not pass it to the visitor.
        /// </summary>
        internal Parser.TSQL.Base.CreateServerAuditType GetAuditType()
        {
            return this.auditType;
        }
        internal void SetAuditType(Parser.TSQL.Base.CreateServerAuditType value)
        {
            this.auditType = value;
        }

        // Overrides

        /// <summary>
        /// Returns the node name.
        /// </summary>
        public override string NodeName => StringResolver.GetString(-322553963);

        /// <summary>
        /// Accepts the children of the node.
        /// </summary>
        /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
        /// <param name="visitor">Visitor.</param>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // One nodes
            if (this.Name != null) visitor.Visit(this.Name);
            if (this.Target != null) visitor.Visit(this.Target);
            // Many nodes
            foreach (var item in this.Options) if (item != null) visitor.Visit(item);
            // Filters are visited only after every option, and null entries in either list are
            // skipped.
            foreach (var item in this.Filters) if (item != null) visitor.Visit(item);
            // Tokens and simple objects
            base.AcceptChildren(ref visitor);
        }

        // Properties
        [Parser.Base.Child]
        internal global::SimpleName Name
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
        [Parser.Base.Child]
        internal global::SqlExpression Target
        {
            get
            {
                return this.target;
            }
            set
            {
                this.target = value;
                value?.SetParentNode(this);
            }
        }

        // Collections
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<global::AuditOptionClause> Options
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                return this.options ?? (this.options = new Parser.Base.OwnedList<global::AuditOptionClause>(this));
            }
        }
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<global::AlterServerAuditFileOption> Filters
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                // Like Options, this list is made on first read, so visiting allocates both lists.
                return this.filters ?? (this.filters = new Parser.Base.OwnedList<global::AlterServerAuditFileOption>(this));
            }
        }
    }
}
