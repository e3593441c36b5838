/*
 * Groups item declarations, such as constants, cursors and exceptions, into one section node.
 * Items has a normal setter, so the list can be replaced after construction. AcceptChildren visits
 * the items in array order, skipping nulls, then the base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast{
    public sealed class DeclareSection : AstNode
    {
        private ItemDeclaration[] _items;

        public DeclareSection(TextRange textRange) : base(textRange)
        {
        }
        
        /// <summary>
        /// Every non-null item in a newly assigned array becomes a child of this section. Null
        /// entries are kept in the array but are never parented or visited.
        /// </summary>
        [Child] public ItemDeclaration[] Items { 
            get => _items; 
            set
            {
                _items = value;
                if (value != null)
                {
                    foreach (var item in value)
                    {
                        item?.SetParentNode(this);
                    }
                }
            }
         }
        public override string NodeName => "DeclareSection";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Items != null)
            {
                foreach (var item in Items)
                {
                    if (item != null)
                    {
                        visitor.Visit(item);
                    }
                }
            }
            base.AcceptChildren(ref visitor);
        }
    }
}
