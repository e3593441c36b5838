/*
 * Represents a free-text search function with a parameter type fixed at initialization, an
 * optional language, a search condition and a set of column names. Children are parented to this
 * node when assigned. They are visited as language, then search condition, then each column, ahead
 * of the BaseFunctionExpression base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class FreeTextFunction : BaseFunctionExpression
    {
        private FreeTextFunctionParameterType parameterType;

        /// <summary>
        /// Starts as an empty array so Columns is non-null when the initializer leaves it out; an
        /// explicit null still replaces it, and then no columns are visited.
        /// </summary>
        private FullName[] columns = Array.Empty<FullName>();
        private Expression language;
        private Expression searchCondition;

        public FreeTextFunction(TextRange textRange) : base(textRange)
        {

        }

        public FreeTextFunctionParameterType ParameterType
        {
            get => parameterType;
            set => parameterType = value;
        }

        [Child]
        public Expression Language
        {
            get => language;
            set
            {
                language = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Expression SearchCondition
        {
            get => searchCondition;
            set
            {
                searchCondition = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public FullName[] Columns
        {
            get => columns;
            set
            {
                columns = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            }
        }

        public override string NodeName => "FreeTextFunction";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // Language is visited before the search condition, which differs from
            // FreeTextTableFunction, where the search condition comes first.
            if (Language != null)
                visitor.Visit(Language);

            if (SearchCondition != null)
                visitor.Visit(SearchCondition);

            if (Columns != null)
                foreach (var item in Columns)
                    if (item != null)
                        visitor.Visit(item);

            base.AcceptChildren(ref visitor);
        }
    }
}
