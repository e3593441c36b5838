/*
 * Analytic-function node holding a KeepType value and an optional OrderByClause child. A visitor
 * is given the OrderBy node when it is set and then base.AcceptChildren runs, while Type is never
 * visited.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class KeepAnalyticFunction(Parser.Base.TextRange textRange) : AstNode(textRange)
    {
        [Child]
        public OrderByClause? OrderBy { get; init => SetNode(ref field, value); }
        public KeepType Type { get; init; }

        public override string NodeName => nameof(KeepAnalyticFunction);

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (OrderBy is not null)
                visitor.Visit(OrderBy);

            base.AcceptChildren(ref visitor);
        }
    }
}
