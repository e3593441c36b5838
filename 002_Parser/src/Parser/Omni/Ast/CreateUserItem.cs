/*
 * Represents a single CREATE USER item made of a name identifier and a password expression; each
 * is parented to the item when set, and the name is visited first.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class CreateUserItem : AstNode
    {
        public CreateUserItem(TextRange textRange) : base(textRange)
        {
        }

        [Child]
        public Identifier Name
        {
            get => name;
            init
            {
                name = value;
                value?.SetParentNode(this);
            }
        }
        private Identifier name;

        /// <summary>
        /// Password is held as a general Expression node, so any expression the parser builds can
        /// sit here.
        /// </summary>
        [Child]
        public Expression Password
        {
            get => password;
            init
            {
                password = value;
                value?.SetParentNode(this);
            }
        }
        private Expression password;

        public override string NodeName => "CREATE USER item";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Name != null) visitor.Visit(Name);
            if (Password != null) visitor.Visit(Password);
            base.AcceptChildren(ref visitor);
        }
    }
}
