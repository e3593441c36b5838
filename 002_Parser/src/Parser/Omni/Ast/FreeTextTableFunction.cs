/*
 * Holds a free-text table function call: a table name, a search condition, an optional language,
 * an optional top-N expression and a select list, all parented to this node when assigned.
 * AcceptChildren visits them in that fixed sequence, skipping null children and null list items,
 * before the SpecificFunction base children. Unlike FreeTextFunction, the list here has no default
 * and stays null when it is not assigned.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public sealed class FreeTextTableFunction : SpecificFunction
    {
        private FullName tableName;
        private Expression searchCondition;
        private Expression language;
        private Expression topN;
        private SelectListItem[] selectList;

        public FreeTextTableFunction(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public FullName TableName
        {
            get => tableName;
            init
            {
                tableName = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Expression SearchCondition
        {
            get => searchCondition;
            init
            {
                searchCondition = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Expression Language
        {
            get => language;
            init
            {
                language = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public Expression TopN
        {
            get => topN;
            init
            {
                topN = value;
                value?.SetParentNode(this);
            }
        }

        [Child]
        public SelectListItem[] SelectList
        {
            get => selectList;
            init
            {
                selectList = value;
                // Each non-null SelectListItem gets this node as its parent; null entries remain
                // in the array without a parent.
                if (value != null)
                    foreach (SelectListItem item in value)
                        item?.SetParentNode(this);
            }
        }

        public override string NodeName => "FreeTextTableFunction";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (TableName != null)
                visitor.Visit(TableName);

            if (SearchCondition != null)
                visitor.Visit(SearchCondition);

            if (Language != null)
                visitor.Visit(Language);

            // Top-N comes after the language and before the select list, and a visitor that
            // collects expressions by position relies on this order.
            if (TopN != null)
                visitor.Visit(TopN);

            if (SelectList != null)
                foreach (var item in SelectList)
                    if (item != null)
                        visitor.Visit(item);

            base.AcceptChildren(ref visitor);
        }
    }
}
