/*
 * Nodes for a LIKE test and for one LIKE option setting. LikeExpression holds the tested
 * expression, the pattern and an optional escape as children, visited in that order, while Not and
 * CaseInsensitive are flags kept off the walk. Its properties use set rather than init, so a node
 * can still be changed after it is built. LikeOptionItem only pairs two enum values and keeps the
 * base walk.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class LikeExpression(Parser.Base.TextRange textRange) : Expression(textRange)
    {
        [Child]
        public Expression? Expression { get; set => SetNode(ref field, value); }
        [Child]
        public Expression? Pattern { get; set => SetNode(ref field, value); }
        public bool Not { get; set; }
        public bool CaseInsensitive { get; set; }
        [Child]
        public Expression? Escape { get; set => SetNode(ref field, value); }

        public override string NodeName => nameof(LikeExpression);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Expression is not null)
                visitor.Visit(Expression);

            if (Pattern is not null)
                visitor.Visit(Pattern);

            if (Escape is not null)
                visitor.Visit(Escape);

            base.AcceptChildren(ref visitor);
        }
    }

    public sealed class LikeOptionItem(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        public LikeOption Option { get; init; }
        public LikeType Type { get; init; }

        public override string NodeName => nameof(LikeOptionItem);
    }
}
