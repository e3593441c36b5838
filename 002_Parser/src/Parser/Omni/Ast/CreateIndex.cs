/*
 * Models a create-index statement: the index name, the table and column expressions it covers, and
 * an optional tablespace, filter, included columns, storage parameters, bitmap-join clause and
 * index properties. Enum and boolean settings record the index kind, method, target kind and the
 * concurrently and if-not-exists modifiers, and take no part in traversal. Node children are
 * linked to the index when initialized; single-valued children are visited first, then the arrays.
 */
using System;
using Parser.Base;
using Parser.Base.Interfaces.Ast;

namespace Parser.Omni.Ast
{
    /// <summary>
    /// Kind of index; CreateIndex.Type records Parser.Omni.IndexType, shared with TableIndex. Bitmap also appears in IndexMethod, but the two
    /// enums are separate, so each value must be read from its own property.
    /// </summary>
    public enum IndexType
    {
        Default,
        Unique,
        Bitmap
    }
    /// <summary>
    /// Recorded on CreateIndex.UsingMethod; Btree, as the first member, is the value of an index
    /// whose method was never set.
    /// </summary>
    public enum IndexMethod
    {
        Btree,
        Hash,
        Reversed,
        Rtree,
        Bitmap,
        Doc,
        Ctxcat,
        Maxdepth,
        Maxleafgap,
        Maxnodesize,
        Mergefactor,
        Lexer,
        Language,
        Lexer_Preferences,
        Section_Group,
        Memory,
        Storage,
        Storelist,
        Stoplist,
    }

    /// <summary>
    /// Recorded on CreateIndex.OnType; Table, as the first member, is the value when nothing sets
    /// it.
    /// </summary>
    public enum CreateIndexOnType
    {
        Table,
        BitmapJoinIndex
    }

    public class CreateIndex
        : ObjectDeclaration
    {
        public CreateIndex(TextRange textRange)
            : base(textRange)
        {
        }

        [Child]
        public Identifier Name { get { return field; } init { field = value; value?.SetParentNode(this); } }

        public Parser.Omni.IndexType Type { get { return field; } init { field = value; } }

        [Child]
        public FullName OnTable { get { return field; } init { field = value; value?.SetParentNode(this); } }

        /// <summary>
        /// None of the array children here has a default, so each is null unless initialized; null
        /// entries inside an array are neither parented nor visited.
        /// </summary>
        [Child]
        public DescendableExpression[] OnColumns { get { return field; } init { field = value; if (value != null) { foreach (var i in value) { i?.SetParentNode(this); } } } }

        public IndexMethod UsingMethod { get { return field; } init { field = value; } }

        public bool Concurrently { get { return field; } init { field = value; } }

        public bool IfNotExists { get { return field; } init { field = value; } }

        [Child]
        public Identifier TablespaceName { get { return field; } init { field = value; value?.SetParentNode(this); } }

        [Child]
        public Expression WhereExpression { get { return field; } init { field = value; value?.SetParentNode(this); } }

        [Child]
        public Identifier[] IncludeColumns { get { return field; } init { field = value; if (value != null) { foreach (var i in value) { i?.SetParentNode(this); } } } }

        [Child]
        public IndexStorageParameter[] IndexStorageParameters { get { return field; } init { field = value; if (value != null) { foreach (var i in value) { i?.SetParentNode(this); } } } }

        [Child]
        public BitmapJoinIndexClause BitmapJoinIndexClause { get { return field; } init { field = value; value?.SetParentNode(this); } }

        [Child]
        public IndexProperties IndexProperties { get { return field; } init { field = value; value?.SetParentNode(this); } }

        public CreateIndexOnType OnType { get { return field; } init { field = value; } }

        /// <summary>
        /// Uses the index's own Name, not the table's, and dereferences it, so Name must be set
        /// first.
        /// </summary>
        public override Meta.FullyQualifiedName GetObjectName()
                    => this.Name.FullName2;

        public override string NodeName => $"Create Index";

        /// <summary>
        /// Single-valued children are visited first, in the order Name, OnTable, TablespaceName,
        /// WhereExpression, BitmapJoinIndexClause and IndexProperties. The arrays follow, so key
        /// columns are visited after the where expression even though they are declared earlier.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (this.Name is not null)
            { visitor.Visit(this.Name); }
            if (this.OnTable is not null)
            { visitor.Visit(this.OnTable); }
            if (this.TablespaceName is not null)
            { visitor.Visit(this.TablespaceName); }
            if (this.WhereExpression is not null)
            { visitor.Visit(this.WhereExpression); }
            if (this.BitmapJoinIndexClause is not null)
            { visitor.Visit(this.BitmapJoinIndexClause); }
            if (this.IndexProperties is not null)
            { visitor.Visit(this.IndexProperties); }
            if (this.OnColumns is not null)
            {
                foreach (var c in this.OnColumns)
                {
                    if (c is not null)
                    { visitor.Visit(c); }
                }
            }
            if (this.IncludeColumns is not null)
            {
                foreach (var n in this.IncludeColumns)
                {
                    if (n is not null)
                    { visitor.Visit(n); }
                }
            }
            if (this.IndexStorageParameters is not null)
            {
                foreach (var x in this.IndexStorageParameters)
                {
                    if (x is not null)
                    { visitor.Visit(x); }
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }
}
