/*
 * An expression node with no operands or children; only its text range distinguishes it.
 */
using Parser.Base;

namespace Parser.Omni.Ast{
    public sealed class DefaultExpression : Expression
    {
        
        public DefaultExpression(TextRange textRange) : base(textRange)
        {
        }

        public override string NodeName => "DefaultExpression";
    }
}
