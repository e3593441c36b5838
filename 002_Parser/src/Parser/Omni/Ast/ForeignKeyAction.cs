/*
 * Records one referential action as its ReferentialActionType, plus an optional IntegerLiteral for
 * the current timestamp precision that is parented to this node and visited when present.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class ForeignKeyAction : AstNode
    {
        private readonly ReferentialActionType type;

        /// <summary>
        /// The field's spelling differs in case from the CurrentTimestampPrecision property, but
        /// both hold the same value, and it stays null when no precision is assigned.
        /// </summary>
        private IntegerLiteral currentTimeStampPrecision;

        public ForeignKeyAction(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public IntegerLiteral CurrentTimestampPrecision
        {
            get => currentTimeStampPrecision;
            init
            {
                currentTimeStampPrecision = value;
                value?.SetParentNode(this);
            }
        }

        public ReferentialActionType Type
        {
            get => type;
            init => type = value;
        }

        public override string NodeName => "ForeignKeyAction";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (CurrentTimestampPrecision != null)
                visitor.Visit(CurrentTimestampPrecision);

            base.AcceptChildren(ref visitor);
        }
    }
}
