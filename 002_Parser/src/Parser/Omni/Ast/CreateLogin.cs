/*
 * Models a create-login statement with a login identifier and a password held as a general
 * expression; both are linked to the statement when initialized and visited login first, then
 * password, then the base class's children.
 */
using Parser.Base;
namespace Parser.Omni.Ast
{
    public sealed class CreateLogin : Statement
    {
        public CreateLogin(TextRange textRange)
                : base(textRange)
        {
        }

        [Child]
        public Identifier Login { get; init { field = value; value?.SetParentNode(this); } }

        [Child]
        public Expression Password { get; init { field = value; value?.SetParentNode(this); } }

        public override string NodeName => $"Create Login";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (this.Login is not null)
            { visitor.Visit(this.Login); }
            if (this.Password is not null)
            { visitor.Visit(this.Password); }

            base.AcceptChildren(ref visitor);
        }
    }
}
