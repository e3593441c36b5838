/*
 * Lists the target expressions of an INTO clause in source order. The array is linked to this node
 * on assignment and visited element by element, skipping nulls.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast
{
    public sealed class IntoClause : AstNode
    {
        public IntoClause(TextRange textRange) : base(textRange)
        { }

        private Expression[] _expressions;

        /// <summary>
        /// Typed as Expression, so any expression node can be a target; nothing here checks the
        /// element kinds.
        /// </summary>
        [Child]
        public Expression[] Expressions
        {
            get => _expressions;
            init
            {
                _expressions = value;
                if (value != null)
                {
                    foreach (var item in value)
                    {
                        item?.SetParentNode(this);
                    }
                }
            }
        }

        public override String NodeName => "Into clause";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Expressions != null)
            {
                foreach (var child in Expressions)
                {
                    if (child != null)
                    {
                        visitor.Visit(child);
                    }
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }
}
