/*
 * Declares one field with a name, a data type, an optional default and a NOT NULL flag. The three
 * children are required members, so an object initializer must assign each of them. Null is still
 * accepted and is then neither parented nor visited. Children are visited in the order name, data
 * type, default.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class FieldDeclaration : AstNode
    {
        private readonly bool notNull;

        private Identifier name;
        private DataTypeDefinition dataType;
        /// <summary>
        /// The @ prefix escapes the default keyword.
        /// </summary>
        private Expression @default;

        public FieldDeclaration(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public required Identifier Name
        {
            get => name;
            init
            {
                name = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public required DataTypeDefinition DataType
        {
            get => dataType;
            init
            {
                dataType = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public required Expression Default
        {
            get => @default;
            init
            {
                @default = value;
                value?.SetParentNode(this);
            }
        }

        public bool NotNull
        {
            get => notNull;
            init => notNull = value;
        }

        /// <summary>
        /// NodeName reports TypeConstructorHead.Pair rather than the class name, so code that
        /// matches on NodeName must use that string.
        /// </summary>
        public override string NodeName => "TypeConstructorHead.Pair";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Name != null)
                visitor.Visit(Name);

            if (DataType != null)
                visitor.Visit(DataType);

            if (Default != null)
                visitor.Visit(Default);

            base.AcceptChildren(ref visitor);
        }
    }
}
