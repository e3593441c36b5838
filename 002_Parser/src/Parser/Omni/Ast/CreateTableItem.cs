/*
 * Represents one entry in a table body: a column definition, a table constraint, a table index, or
 * a LIKE source table with its options. Type records which kind the entry is, and CreateTable
 * reads Column, TableIndex or TableConstraint according to that Type. Each child property makes
 * this entry the parent of the value it stores.
 */
using Parser.Base;
using System;

namespace Parser.Omni.Ast
{
    public sealed class CreateTableItem : AstNode
    {
        public CreateTableItem(TextRange textRange) : base(textRange) { }
        private readonly CreateTableItemType type;

        [Child]
        public ColumnDefinition Column
        {
            get => column;
            init
            {
                column = value;
                value?.SetParentNode(this);
            }
        }
        private ColumnDefinition column;

        [Child]
        public FullName SourceTableName
        {
            get => sourceTableName;
            init
            {
                sourceTableName = value;
                value?.SetParentNode(this);
            }
        }
        private FullName sourceTableName;

        [Child]
        public TableConstraint TableConstraint
        {
            get => tableConstraint;
            init
            {
                tableConstraint = value;
                value?.SetParentNode(this);
            }
        }
        private TableConstraint tableConstraint;

        /// <summary>
        /// Type chooses how CreateTable reads the entry: for example, an item whose Type is Index
        /// shows up in CreateTable.TableIndexes through its TableIndex property, and its Column is
        /// ignored there.
        /// </summary>
        public CreateTableItemType Type { get => type; init => type = value; }

        [Child]
        public LikeOptionItem[] LikeOptionItem { get => likeOptionItems; init {
                likeOptionItems = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            } }
        /// <summary>
        /// Starts as an empty array, so the visitor loop finds nothing to walk unless options are
        /// assigned.
        /// </summary>
        private LikeOptionItem[] likeOptionItems = Array.Empty<LikeOptionItem>();

        [Child]
        public TableIndex TableIndex
        {
            get => tableIndex;
            init
            {
                tableIndex = value;
                value?.SetParentNode(this);
            }
        }
        private TableIndex tableIndex;

        public override string NodeName => "Table item";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Column != null) visitor.Visit(Column);
            if (SourceTableName != null) visitor.Visit(SourceTableName);
            if (this.TableConstraint != null) visitor.Visit(this.TableConstraint);
            if (this.TableIndex != null) visitor.Visit(this.TableIndex);
            if (this.LikeOptionItem != null) foreach (var item in this.LikeOptionItem) if (item != null) visitor.Visit(item);
            base.AcceptChildren(ref visitor);
        }
    }
}
