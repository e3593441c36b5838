/*
 * Models the refresh clause of a materialized-view definition as three levels of nodes: the clause
 * holds refresh items, and each item may hold using items. Each level parents its children as they
 * are initialized and visits them in array order before its base class's children. A visitor
 * walking the clause therefore reaches every item and using item beneath it.
 */
using Parser.Base;
using System;

namespace Parser.Omni.Ast
{
    public sealed class CreateMVRefresh : Subclause
    {
        public CreateMVRefresh(TextRange textRange)
            : base(textRange)
        {
        }

        /// <summary>
        /// No default, so the clause has a null list unless initialized; null entries are skipped
        /// both when parenting and when visiting.
        /// </summary>
        [Child]
        public CreateMVRefreshItem[] RefreshItems { get { return field; } init { field = value; if (value != null) { foreach (var i in value) { i?.SetParentNode(this); } } } }

        public override string NodeName => $"Create MV Refresh";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (this.RefreshItems is not null)
            {
                foreach (var c in this.RefreshItems)
                {
                    if (c is not null)
                    { visitor.Visit(c); }
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }

    /// <summary>
    /// Kind of a refresh item; Complete, as the first member, is the value when Type is never set.
    /// </summary>
    public enum CreateMVRefreshItemType
    {
        Complete,
        Fast,
        Force,
        Never,
        OnCommit,
        OnStatement,
        OnDemand,
        Start
    }

    public sealed class CreateMVRefreshItem : Subclause
    {
        public CreateMVRefreshItem(TextRange textRange)
            : base(textRange)
        {
        }

        /// <summary>
        /// An Expression with no narrower type, visited before the using items.
        /// </summary>
        [Child]
        public Expression Date { get; init { field = value; value?.SetParentNode(this); } }
        public CreateMVRefreshItemType Type { get { return field; } init { field = value; } }

        [Child]
        public CreateMVRefreshItemUsingItem[] UsingItems { get { return field; } init { field = value; if (value != null) { foreach (var i in value) { i?.SetParentNode(this); } } } }

        public override string NodeName => $"Create MV Refresh Item";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (this.Date is not null)
            { visitor.Visit(this.Date); }
            if (this.UsingItems is not null)
            {
                foreach (var c in this.UsingItems)
                {
                    if (c is not null)
                    { visitor.Visit(c); }
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }

    /// <summary>
    /// Has one member, so every using item reports RollbackSegment as its Type whether or not it
    /// was set.
    /// </summary>
    public enum CreateMVRefreshItemUsingItemType
    {
        RollbackSegment
    }

    /// <summary>
    /// A using item whose Date and RollbackSegment slots are independent; AcceptChildren visits
    /// Date before RollbackSegment, skipping either when absent.
    /// </summary>
    public sealed class CreateMVRefreshItemUsingItem : AstNode
    {
        public CreateMVRefreshItemUsingItem(TextRange textRange)
            : base(textRange)
        {
        }

        [Child]
        public Expression Date { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public Identifier RollbackSegment { get; init { field = value; value?.SetParentNode(this); } }
        public CreateMVRefreshItemUsingItemType Type { get { return field; } init { field = value; } }

        public override string NodeName => $"Create MV Refresh Item Using Item";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (this.Date is not null)
            { visitor.Visit(this.Date); }
            if (this.RollbackSegment is not null)
            { visitor.Visit(this.RollbackSegment); }

            base.AcceptChildren(ref visitor);
        }
    }
}
