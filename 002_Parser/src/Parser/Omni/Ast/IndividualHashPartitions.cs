/*
 * Holds the list of individual hash partition items. The init accessor links every non-null item
 * to this node, and AcceptChildren visits them in array order, skipping null slots, before the
 * base class runs.
 */
using Parser.Base;
namespace Parser.Omni.Ast
{
    public class IndividualHashPartitions : AstNode
    {
        private IndividualHashPartitionsItem[] _items;

        public IndividualHashPartitions(TextRange textRange) : base(textRange)
        {
        }

        [Child]
        public IndividualHashPartitionsItem[] Items
        {
            get => _items;
            init
            {
                _items = value;
                // A null array is allowed and leaves Items null; null entries inside the array are
                // tolerated and skipped.
                if (value != null)
                {
                    foreach (var item in value)
                    {
                        item?.SetParentNode(this);
                    }
                }
            }
        }

        public override string NodeName => "Individual hash partitions";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Items != null)
            {
                foreach (var child in Items)
                {
                    if (child != null)
                    {
                        visitor.Visit(child);
                    }
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }
}
