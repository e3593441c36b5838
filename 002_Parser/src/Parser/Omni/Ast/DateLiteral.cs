/*
 * Wraps a string literal as a date literal expression. The literal is set once at init and becomes
 * a child of this node. AcceptChildren visits it, when present, before the base class children.
 */
using Parser.Base;

namespace Parser.Omni.Ast{
    public sealed class DateLiteral : Expression
    {
        private StringLiteral _literal;
        public DateLiteral(TextRange textRange) : base(textRange)
        {
        }
        
        [Child] public StringLiteral Literal { get => _literal; init {
            _literal = value;
            value?.SetParentNode(this);
        }
         }

        public override string NodeName => "DateLiteral";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Literal != null)
            {
                visitor.Visit(Literal);
            }
            base.AcceptChildren(ref visitor);
        }
    }
}
