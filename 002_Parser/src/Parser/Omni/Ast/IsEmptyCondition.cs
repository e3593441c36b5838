/*
 * Represents an IS EMPTY test on one expression, with Not marking IS NOT EMPTY; only the
 * expression is a child and is visited.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast
{
    public sealed class IsEmptyCondition : Expression
    {
        public IsEmptyCondition(TextRange textRange) : base(textRange)
        { }

        private Boolean _not;

        /// <summary>
        /// Unlike the expression, Not has a public setter, so the negation can be flipped after the
        /// node is built.
        /// </summary>
        public Boolean Not
        {
            get => _not;
            set
            {
                _not = value;
            }
        }

        private Expression _expression;

        [Child]
        public Expression Expression
        {
            get => _expression;
            init
            {
                _expression = value;
                value?.SetParentNode(this);
            }
        }

        public override String NodeName => "Is Empty Condition";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Expression != null)
            {
                visitor.Visit(Expression);
            }

            base.AcceptChildren(ref visitor);
        }
    }
}
