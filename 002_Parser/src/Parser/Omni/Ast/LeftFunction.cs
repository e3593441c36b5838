/*
 * SpecificFunction node holding a character expression and a count of characters, both as
 * Expression children. They are visited in that order, CharExpression first and then NumChars,
 * with nulls skipped, before the SpecificFunction walk.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class LeftFunction(Parser.Base.TextRange textRange) : SpecificFunction(textRange)
    {
        [Child]
        public Expression? CharExpression { get; init => SetNode(ref field, value); }
        [Child]
        public Expression? NumChars { get; init => SetNode(ref field, value); }

        public override string NodeName => nameof(LeftFunction);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (CharExpression is not null)
                visitor.Visit(CharExpression);

            if (NumChars is not null)
                visitor.Visit(NumChars);

            base.AcceptChildren(ref visitor);
        }
    }
}
