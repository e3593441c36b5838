/*
 * Declares a named constant with a data type, an optional default expression and an optional NOT
 * NULL flag. Name, DataType and Default are set once at init and parented to this node;
 * AcceptChildren visits them in that order and skips nulls.
 */
using Parser.Base;

namespace Parser.Omni.Ast{
    public sealed class DeclareConstant : ItemDeclaration
    {
        /// <summary>
        /// The nullable flag keeps three states: null when nullability was not stated, and true or
        /// false when it was.
        /// </summary>
        private readonly bool? _notNull;
        private Identifier _name;
        private DataTypeDefinition _dataType;
        private Expression _default;

        public DeclareConstant(TextRange textRange) : base(textRange)
        {
        }
        [Child] public Identifier Name { get => _name; init {
            _name = value;
            value?.SetParentNode(this);
        }
         }
        [Child] public DataTypeDefinition DataType { get => _dataType; init {
            _dataType = value;
            value?.SetParentNode(this);
        }
         }
        [Child] public Expression Default { get => _default; init {
            _default = value;
            value?.SetParentNode(this);
        }
         }
        public bool? NotNull { get => _notNull; init => _notNull = value; }

        public override string NodeName => "DeclareConstant";
        /// <summary>
        /// The order Name, DataType, Default follows the declaration's own order. The base children
        /// are visited last.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Name != null)
            {
                visitor.Visit(Name);
            }
            if (DataType != null)
            {
                visitor.Visit(DataType);
            }
            if (Default != null)
            {
                visitor.Visit(Default);
            }
                base.AcceptChildren(ref visitor);
        }
    }
}
