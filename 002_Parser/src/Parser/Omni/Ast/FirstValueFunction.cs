/*
 * Wraps the single expression argument of a first-value call on top of PartitioningFunction,
 * parenting it when assigned and visiting it before delegating to the base class.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class FirstValueFunction : PartitioningFunction
    {
        private Expression expression;

        public FirstValueFunction(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public Expression Expression
        {
            get => expression;
            init
            {
                expression = value;
                // Only a non-null expression gets this node as its parent.
                value?.SetParentNode(this);
            }
        }

        public override string NodeName => "FirstValueFunction";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Expression != null)
                visitor.Visit(Expression);

            base.AcceptChildren(ref visitor);
        }
    }
}
