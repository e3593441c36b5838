/*
 * Holds a T-SQL period definition: a period unit kept as a plain value and three optional
 * children. The children are a fully qualified name, a numeric literal and an on/off option. Child
 * setters record this node as the parent of what they store, and AcceptChildren visits Start, End
 * and Range in that order before the base content.
 */
namespace Parser.TSQL.Base
{
    using Parser.Base;
    using System;
    using System.Text;
    using System.Text.Json;
    using System.Text.Json.Serialization;

    internal sealed class PeriodDefinition : Parser.Base.AstNode
    {
        // Properties
        Parser.TSQL.Base.PeriodUnit periodUnit;
        // Directives
        global::FullyQualifiedNameNode start;
        global::NumericLiteral end;
        /// <summary>
        /// rangeNode backs the Range property and is a child node, unrelated to the TextRange
        /// passed to the constructor.
        /// </summary>
        global::OnOffOptionNode rangeNode;

        // Methods
        public PeriodDefinition(Parser.Base.TextRange range) : base(range)
        {
        }

        /// <summary>
        /// The unit is not a child, so AcceptChildren does not pass it to the visitor; it holds the
        /// enum default until set.
        /// </summary>
        internal Parser.TSQL.Base.PeriodUnit GetPeriodUnit()
        {
            return this.periodUnit;
        }
        internal void SetPeriodUnit(Parser.TSQL.Base.PeriodUnit value)
        {
            this.periodUnit = value;
        }

        // Overrides

        /// <summary>
        /// Returns the node name.
        /// </summary>
        public override string NodeName => StringResolver.GetString(-322562432);

        /// <summary>
        /// Accepts the children of the node.
        /// </summary>
        /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
        /// <param name="visitor">Visitor.</param>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // One nodes
            if (this.Start != null) visitor.Visit(this.Start);
            if (this.End != null) visitor.Visit(this.End);
            // Range is visited last of the three and skipped when null, like Start and End.
            if (this.Range != null) visitor.Visit(this.Range);
            // Tokens and simple objects
            base.AcceptChildren(ref visitor);
        }

        // Properties
        [Parser.Base.Child]
        internal global::FullyQualifiedNameNode Start
        {
            get
            {
                return this.start;
            }
            set
            {
                this.start = value;
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::NumericLiteral End
        {
            get
            {
                return this.end;
            }
            set
            {
                this.end = value;
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::OnOffOptionNode Range
        {
            get
            {
                return this.rangeNode;
            }
            set
            {
                this.rangeNode = value;
                // Only a non-null option is linked to this node as parent; null just empties the
                // field.
                value?.SetParentNode(this);
            }
        }
    }
}
