/*
 * Wraps a single expression as an interval literal; the inner expression is linked to this node
 * and, when present, is the only child passed to visitors before the base class runs.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast
{
    public sealed class IntervalLiteral : Expression
    {
        public IntervalLiteral(TextRange textRange) : base(textRange)
        { }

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

        public override String NodeName => "Interval literal";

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
