/*
 * Models a DBCC statement as a function expression plus an array of options. The function is set
 * at init, parented to this node and visited before the base children. The options are kept as a
 * plain init-only array with no parent linking.
 */
using Parser.Base;

namespace Parser.Omni.Ast{
    public sealed class DbccStatement : Statement
    {
        private readonly DbccOption[] _options;
        private Expression _function;

        public DbccStatement(TextRange textRange) : base(textRange)
        {
        }

        [Child] public Expression Function { get => _function; init {
            _function = value;
            value?.SetParentNode(this);
        }
         }
        public DbccOption[] Options { get => _options; init => _options = value; }

        public override string NodeName => "DbccStatement";
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Function != null)
            {
                visitor.Visit(Function);
            }
            base.AcceptChildren(ref visitor);
        }
    }
}
