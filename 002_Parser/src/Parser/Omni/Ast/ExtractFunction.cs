/*
 * Holds an extract function call whose ExtractFunctionType is fixed by an init accessor; the
 * single FromExpression child is parented to this node and visited before the SpecificFunction
 * base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class ExtractFunction : SpecificFunction
    {
        private readonly ExtractFunctionType type;

        private Expression fromExpression;

        public ExtractFunction(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public Expression FromExpression
        {
            get => fromExpression;
            init
            {
                fromExpression = value;
                value?.SetParentNode(this);
            }
        }

        public ExtractFunctionType Type
        {
            get => type;
            init => type = value;
        }

        public override string NodeName => "ExtractFunction";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // A missing FromExpression is skipped, so visitors never receive null.
            if (FromExpression != null)
                visitor.Visit(FromExpression);

            base.AcceptChildren(ref visitor);
        }
    }
}
