/*
 * Represents a CROSS JOIN between a left and a right table reference. Both sides use ordinary
 * setters, so they can be replaced after construction, and each new value is re-parented to the
 * join.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class CrossJoin : AstNode
    {
        public CrossJoin(TextRange textRange) : base(textRange)
        {
        }

        [Child]
        public TableReference Left
        {
            get => left;
            set
            {
                left = value;
                value?.SetParentNode(this);
            }
        }
        private TableReference left;

        [Child]
        public TableReference Right
        {
            get => right;
            set
            {
                right = value;
                value?.SetParentNode(this);
            }
        }
        private TableReference right;

        public override string NodeName => "CROSS JOIN";

        /// <summary>
        /// Left is visited before Right, keeping the order of the two sides.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Left != null) visitor.Visit(Left);
            if (Right != null) visitor.Visit(Right);
            base.AcceptChildren(ref visitor);
        }
    }
}
