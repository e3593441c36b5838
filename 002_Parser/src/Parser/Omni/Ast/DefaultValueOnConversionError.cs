/*
 * Holds the expression returned when a conversion fails. The expression is set at init, parented
 * to this node and visited before the base children when it is not null.
 */
using Parser.Base;

namespace Parser.Omni.Ast{
    public class DefaultValueOnConversionError : AstNode
    {
        private Expression _returnValue;

        public DefaultValueOnConversionError(TextRange textRange) : base(textRange)
        {
        }

        [Child] public Expression ReturnValue { get => _returnValue; init {
            _returnValue = value;
            value?.SetParentNode(this);
        }
         }
        public override string NodeName => "DefaultValueOnConversionError";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (ReturnValue != null)
            {
                visitor.Visit(ReturnValue);
            }
            base.AcceptChildren(ref visitor);
        }
    }
}
