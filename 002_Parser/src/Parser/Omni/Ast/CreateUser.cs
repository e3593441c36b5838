/*
 * Represents a CREATE USER statement with a user name, an optional login and default schema, and a
 * Type value of the enum CreateUserType.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.Omni.Ast
{
    public sealed class CreateUser : Statement
    {
        public CreateUser(TextRange textRange) : base(textRange)
        {
        }
        private readonly CreateUserType type;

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

        [Child]
        public Identifier Login
        {
            get => login;
            init
            {
                login = value;
                value?.SetParentNode(this);
            }
        }
        private Identifier login;

        [Child]
        public Identifier DefaultSchema
        {
            get => defaultSchema;
            init
            {
                defaultSchema = value;
                value?.SetParentNode(this);
            }
        }
        private Identifier defaultSchema;

        /// <summary>
        /// Type is a plain enum value, so only the three identifiers are parented and visited.
        /// </summary>
        public CreateUserType Type { get => type; init => type = value; }

        public override string NodeName => "CREATE USER";

        /// <summary>
        /// Visits Name, Login and DefaultSchema in that order, skipping any that are null.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Name != null) visitor.Visit(Name);
            if (Login != null) visitor.Visit(Login);
            if (DefaultSchema != null) visitor.Visit(DefaultSchema);
            base.AcceptChildren(ref visitor);
        }
    }
}
