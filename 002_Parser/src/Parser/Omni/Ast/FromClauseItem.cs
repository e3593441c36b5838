/*
 * Wraps one entry of a FROM clause. Its FromClauseItemType is fixed at initialization and decides
 * how AllInfos is produced, and the optional TableReference child is parented here and visited
 * before the base class.
 */
using Parser.Base;
using Parser.Base.Binding;

namespace Parser.Omni.Ast
{
    public class FromClauseItem : AstNode
    {
        private readonly FromClauseItemType type;

        private TableReference tableReference;

        public FromClauseItem(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public TableReference TableReference
        {
            get => tableReference;
            init
            {
                tableReference = value;
                value?.SetParentNode(this);
            }
        }

        public FromClauseItemType Type
        {
            get => type;
            init => type = value;
        }

        public IEnumerable<ContextInfo> AllInfos
        {
            get
            {
                switch (Type)
                {
                    // Only a TableReference item delegates to its reference for context infos.
                    case FromClauseItemType.TableReference:
                        return TableReference.GetContextInfos();
                    // Inline analytic views and every other item type contribute no context infos,
                    // so FromClause.AllInfos adds nothing for them.
                    case FromClauseItemType.InlineAnalyticView:
                        return Array.Empty<ContextInfo>();
                    default:
                        return Array.Empty<ContextInfo>();
                }
            }
        }

        public override string NodeName => "FromClauseItem";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (TableReference != null)
                visitor.Visit(TableReference);

            base.AcceptChildren(ref visitor);
        }
    }
}
