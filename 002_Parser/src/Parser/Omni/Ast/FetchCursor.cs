/*
 * Describes a cursor fetch statement. The cursor identifier, an optional step expression, the INTO
 * target variables and an internal target expression are children parented to this node when
 * assigned, while Global and Mode are fixed after initialization. Unlike the other fields, the
 * collect-in-bulk flag stays mutable and is changed only through its internal getter and setter,
 * so it can be set after the node is built. AcceptChildren visits the step, the cursor and the
 * target expression, then each non-null INTO variable in array order, and finally the Statement
 * base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class FetchCursor : Statement
    {
        private bool global;
        private FetchMode mode;

        /// <summary>
        /// Defaults to false and is not exposed as a property, so it takes no part in visiting.
        /// </summary>
        private bool collectInBulk = false;
        private Expression stepNumber;
        private Identifier cursor;
        private Expression[] intoVariables;
        private Expression targetExpression;

        public FetchCursor(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public Expression StepNumber
        {
            get => stepNumber;
            init
            {
                stepNumber = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Identifier Cursor
        {
            get => cursor;
            set
            {
                cursor = value;
                value?.SetParentNode(this);
            }
        }

        public bool Global
        {
            get => global;
            set => global = value;
        }

        public FetchMode Mode
        {
            get => mode;
            set => mode = value;
        }

        [Child]
        public Expression[] IntoVariables
        {
            get => intoVariables;
            set
            {
                intoVariables = value;
                // Null entries inside the array are kept and left without a parent; AcceptChildren
                // skips them as well.
                if (value != null)
                    foreach (Expression item in value)
                        item?.SetParentNode(this);

            }
        }

        [Child]
        internal Expression TargetExpression
        {
            get => targetExpression;
            init
            {
                targetExpression = value;
                value?.SetParentNode(this);
            }
        }

        internal bool GetCollectInBulk()
        {
            return collectInBulk;
        }

        internal void SetCollectInBulk(bool collectInBulk)
        {
            this.collectInBulk = collectInBulk;
        }

        public override string NodeName => "FetchCursor";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (StepNumber != null)
                visitor.Visit(StepNumber);

            if (Cursor != null)
                visitor.Visit(Cursor);

            if (TargetExpression != null)
                visitor.Visit(TargetExpression);

            if (IntoVariables != null)
                foreach (var item in IntoVariables)
                    if (item != null)
                        visitor.Visit(item);

            base.AcceptChildren(ref visitor);
        }
    }
}
