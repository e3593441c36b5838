/*
 * Describes a FOR UPDATE clause. An optional wait expression and a list of name expressions are
 * children, while NoWait and SkipLocked are flags fixed after initialization. The flags and
 * WaitInt are stored independently of one another, exactly as the parser supplies them. Visiting
 * goes to the wait expression first, then to the names in array order.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class ForUpdateClause : AstNode
    {
        private readonly bool noWait;
        private readonly bool skipLocked;

        private Expression waitInt;
        private Expression[] names;

        public ForUpdateClause(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public Expression WaitInt
        {
            get => waitInt;
            init
            {
                waitInt = value;
                value?.SetParentNode(this);
            }
        }

        public bool NoWait
        {
            get => noWait;
            init => noWait = value;
        }

        public bool SkipLocked
        {
            get => skipLocked;
            init => skipLocked = value;
        }

        [Child]
        public Expression[] Names
        {
            get => names;
            init
            {
                names = value;
                // Every non-null name is parented; null entries stay in the array and are skipped
                // during visiting.
                if (value != null)
                    foreach (Expression item in value)
                        item?.SetParentNode(this);
            }
        }

        public override string NodeName => "ForUpdateClause";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (WaitInt != null)
                visitor.Visit(WaitInt);

            if (Names != null)
                foreach (var item in Names)
                    if (item != null)
                        visitor.Visit(item);

            base.AcceptChildren(ref visitor);
        }
    }
}
