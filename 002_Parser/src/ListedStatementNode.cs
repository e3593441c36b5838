/*
 * Represents a T-SQL statement with two optional simple names, an on/off option block and a list
 * of audit-specification items. Children are visited in this order: subject, value, body, each
 * non-null item, and finally the base class's children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class ListedStatementNode : Statement
{
    public ListedStatementNode(TextRange location) : base(location) {}

    [Child]
    internal SimpleName? Subject { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName? ValueExpr { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal OnOffOptionNode? Body { get; set { field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// Allocated on first access with this statement as owner, so the null check in AcceptChildren
    /// never skips it.
    /// </summary>
    [Child]
    internal OwnedList<AlterServerAuditSpecificationItem> Statements => field ?? (field = new(this));

    public override string NodeName => StringResolver.GetString(-322553256);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Subject != null) visitor.Visit(Subject);
        if(ValueExpr != null) visitor.Visit(ValueExpr);
        if(Body != null) visitor.Visit(Body);
        if(Statements != null) foreach(var child in Statements)
        {
            if(child != null) visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
}
