/*
 * Statement node whose target label is a bare Identifier rather than a Label node, so a visitor
 * here meets the identifier directly and then the Statement base walk.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class Leave(Parser.Base.TextRange textRange) : Statement(textRange)
    {
        [Child]
        public Identifier? Label { get; init => SetNode(ref field, value); }

        public override string NodeName => nameof(Leave);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Label is not null)
                visitor.Visit(Label);

            base.AcceptChildren(ref visitor);
        }
    }
}
