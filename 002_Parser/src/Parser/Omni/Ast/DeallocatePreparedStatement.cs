/*
 * Names the prepared statement to release through an Identifier held in _name and exposed as
 * StatementName. The identifier is parented at init and visited before the base children when
 * present.
 */
using Parser.Base;

namespace Parser.Omni.Ast{
    public sealed class DeallocatePreparedStatement : Statement
    {
        private Identifier _name;

        public DeallocatePreparedStatement(TextRange textRange) : base(textRange)
        {
        }
        
        [Child] public Identifier StatementName { get => _name; init {
            _name = value;
            value?.SetParentNode(this);
        }
         }

        public override string NodeName => "DeallocatePreparedStatement";
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (StatementName != null)
            {
                visitor.Visit(StatementName);
            }
            base.AcceptChildren(ref visitor);
        }
    }
}
