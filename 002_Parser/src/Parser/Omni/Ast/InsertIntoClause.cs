/*
 * Represents the INTO target of an insert, naming either a table through Name or a subquery, with
 * an optional alias and column list. Name, Subquery and Columns are fixed at initialization, while
 * Alias is internal with a normal setter, so code in this assembly can attach or replace the alias
 * after the node is built. AcceptChildren visits name, subquery, alias and then each non-null
 * column.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast
{
    public sealed class InsertIntoClause : Subclause
    {
        public InsertIntoClause(TextRange textRange) : base(textRange)
        { }

        private FullName _name;

        [Child]
        public FullName Name
        {
            get => _name;
            init
            {
                _name = value;
                value?.SetParentNode(this);
            }
        }

        private Subquery _subquery;

        [Child]
        public Subquery Subquery
        {
            get => _subquery;
            init
            {
                _subquery = value;
                value?.SetParentNode(this);
            }
        }

        private Identifier _alias;

        /// <summary>
        /// Each assignment links the new value to this node; an earlier alias is simply replaced in
        /// the field.
        /// </summary>
        [Child]
        internal Identifier Alias
        {
            get => _alias;
            set
            {
                _alias = value;
                value?.SetParentNode(this);
            }
        }

        /// <summary>
        /// Null entries in the column list are accepted and skipped when linking and when visiting.
        /// </summary>
        private FullName[] _columns;

        [Child]
        public FullName[] Columns
        {
            get => _columns;
            init
            {
                _columns = value;
                if (value != null)
                {
                    foreach (var item in value)
                    {
                        item?.SetParentNode(this);
                    }
                }
            }
        }

        public override String NodeName => "Insert into clause";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Name != null)
            {
                visitor.Visit(Name);
            }
            if (Subquery != null)
            {
                visitor.Visit(Subquery);
            }
            if (Alias != null)
            {
                visitor.Visit(Alias);
            }
            if (Columns != null)
            {
                foreach (var child in Columns)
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
