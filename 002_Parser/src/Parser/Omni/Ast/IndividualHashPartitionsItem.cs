/*
 * Describes one hash partition: its name plus optional indexing, storage and read-only clauses.
 * Every child is set once through an init accessor that links it back to this node, and
 * AcceptChildren passes the non-null children to the visitor as name, indexing, storage,
 * read-only, then defers to the base class.
 */
using Parser.Base;

namespace Parser.Omni.Ast
{
    public class IndividualHashPartitionsItem : AstNode
    {
        private Identifier _name;

        public IndividualHashPartitionsItem(TextRange textRange) : base(textRange)
        { }

        [Child]
        public Identifier Name
        {
            get => _name;
            init
            {
                _name = value;
                value?.SetParentNode(this);
            }
        }

        /// <summary>
        /// IndexingClause has no children of its own, so visiting it reaches only that leaf.
        /// </summary>
        private IndexingClause _indexingClause;

        [Child]
        public IndexingClause IndexingClause
        {
            get => _indexingClause;
            init
            {
                _indexingClause = value;
                value?.SetParentNode(this);
            }
        }

        private PartitioningStorageClause _partitioningStorageClause;

        [Child]
        public PartitioningStorageClause PartitioningStorageClause
        {
            get => _partitioningStorageClause;
            init
            {
                _partitioningStorageClause = value;
                value?.SetParentNode(this);
            }
        }

        private ReadOnlyClause _readOnlyClause;

        [Child]
        public ReadOnlyClause ReadOnlyClause
        {
            get => _readOnlyClause;
            init
            {
                _readOnlyClause = value;
                value?.SetParentNode(this);
            }
        }

        public override string NodeName => "Individual hash partitions item";

        /// <summary>
        /// Each check reads the property, so an item with only a name visits exactly one child, and
        /// one with all four set visits four.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Name != null)
            {
                visitor.Visit(Name);
            }
            if (IndexingClause != null)
            {
                visitor.Visit(IndexingClause);
            }
            if (PartitioningStorageClause != null)
            {
                visitor.Visit(PartitioningStorageClause);
            }
            if (ReadOnlyClause != null)
            {
                visitor.Visit(ReadOnlyClause);
            }

            base.AcceptChildren(ref visitor);
        }
    }
}
