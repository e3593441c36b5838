/*
 * Represents one item of an index subpartition clause: an optional subpartition name, tablespace,
 * compression setting and a nested index subpartition clause. Each init accessor stores its value
 * and makes this node the value's parent, so the tree can be followed upward from any child.
 * AcceptChildren hands the non-null children to the visitor in a fixed order and then lets the
 * base class visit whatever it owns.
 */
using Parser.Base;
namespace Parser.Omni.Ast
{
    public class IndexSubpartitionClauseItem : AstNode
    {
        private Identifier _subPartitionName;

        public IndexSubpartitionClauseItem(TextRange textRange) : base(textRange)
        {
        }

        [Child]
        public Identifier SubPartitionName
        {
            get => _subPartitionName;
            init
            {
                _subPartitionName = value;
                value?.SetParentNode(this);
            }
        }

        private Identifier _subPartitionTablespace;

        [Child]
        public Identifier SubPartitionTablespace
        {
            get => _subPartitionTablespace;
            init
            {
                _subPartitionTablespace = value;
                value?.SetParentNode(this);
            }
        }

        private IndexCompression _indexCompression;

        [Child]
        public IndexCompression IndexCompression
        {
            get => _indexCompression;
            init
            {
                _indexCompression = value;
                value?.SetParentNode(this);
            }
        }

        private IndexSubpartitionClause _indexSubpartition;

        /// <summary>
        /// Holds a whole IndexSubpartitionClause, so items and clauses can nest, and a visitor
        /// walking this property descends into the nested clause like any other child.
        /// </summary>
        [Child]
        public IndexSubpartitionClause IndexSubpartition
        {
            get => _indexSubpartition;
            init
            {
                _indexSubpartition = value;
                value?.SetParentNode(this);
            }
        }

        public override string NodeName => "Index subpartition clause";

        /// <summary>
        /// Null children are skipped, so the visitor never receives null; it sees name, tablespace,
        /// compression and nested clause in that order.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (SubPartitionName != null)
            {
                visitor.Visit(SubPartitionName);
            }
            if (SubPartitionTablespace != null)
            {
                visitor.Visit(SubPartitionTablespace);
            }
            if (IndexCompression != null)
            {
                visitor.Visit(IndexCompression);
            }
            if (IndexSubpartition != null)
            {
                visitor.Visit(IndexSubpartition);
            }

            base.AcceptChildren(ref visitor);
        }
    }
}
