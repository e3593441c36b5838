/*
 * Represents comparing two expressions with IS DISTINCT FROM, where Not marks the negated form.
 * Both operands are linked to this node on assignment, while Not is a plain flag. AcceptChildren
 * visits the left operand before the right one, then the base class.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast
{
    public sealed class IsDistinctFromExpression : Expression
    {
        private readonly Boolean _not;

        public Boolean Not
        {
            get => _not;
            init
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

        /// <summary>
        /// The right-hand operand; when either operand is null, the other is still visited alone.
        /// </summary>
        private Expression _distinctFromExpression;

        [Child]
        public Expression DistinctFromExpression
        {
            get => _distinctFromExpression;
            init
            {
                _distinctFromExpression = value;
                value?.SetParentNode(this);
            }
        }

        public IsDistinctFromExpression(TextRange textRange) : base(textRange)
        { }

        public override String NodeName => "Is Distinct From Expression";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Expression != null)
            {
                visitor.Visit(Expression);
            }
            if (DistinctFromExpression != null)
            {
                visitor.Visit(DistinctFromExpression);
            }
            base.AcceptChildren(ref visitor);
        }
    }
}
