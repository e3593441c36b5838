/*
 * Groups the statements of an initialize section in source order. Statements are linked to this
 * node when the array is assigned and visited one by one in array order, with null entries skipped
 * on both paths.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast
{
    public sealed class InitializeSection : AstNode
    {
        public InitializeSection(TextRange textRange) : base(textRange)
        { }

        private Statement[] _statements;

        [Child]
        public Statement[] Statements
        {
            get => _statements;
            init
            {
                _statements = value;
                if (value != null)
                {
                    foreach (var item in value)
                    {
                        item?.SetParentNode(this);
                    }
                }
            }
        }

        public override String NodeName => "Initialize section";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Statements != null)
            {
                // An empty array visits nothing, leaving the base call as the only work done.
                foreach (var child in Statements)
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
