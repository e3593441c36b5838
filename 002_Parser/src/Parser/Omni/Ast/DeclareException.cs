/*
 * Declares a named exception. The identifier is set once at init, parented to this node and
 * visited before the base children when it is not null.
 */
using Parser.Base;

namespace Parser.Omni.Ast{
    public sealed class DeclareException : ItemDeclaration
    {
        private Identifier _name;

        public DeclareException(TextRange textRange) : base(textRange)
        {
        }
        
        [Child] public Identifier Name { get => _name; 
            init {
                _name = value;
                value?.SetParentNode(this);
            }
        }


        public override string NodeName => "DeclareException";
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Name != null)
            {
                visitor.Visit(Name);
            }
            base.AcceptChildren(ref visitor);
        }
    }
}
