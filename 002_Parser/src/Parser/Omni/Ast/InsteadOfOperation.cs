/*
 * A leaf node naming one operation an INSTEAD OF trigger replaces; its Type is a plain value set
 * once at initialization, and no children are visited.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast
{
    public class InsteadOfOperation : AstNode
    {
        public InsteadOfOperation(TextRange textRange) : base(textRange)
        { }

        private readonly InsteadOfOperationType _type;

        public InsteadOfOperationType Type
        {
            get => _type;
            init
            {
                _type = value;
            }
        }

        public override String NodeName => "Instead of operation";
    }
}
