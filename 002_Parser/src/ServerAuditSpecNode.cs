/*
 * Describes an item that alters a server audit: an item kind, an optional principal name, an
 * optional target expression, and two lists of audit option clauses and file options. Single
 * children become this node's children when assigned, and the lists are created on demand, already
 * owned by this node. AcceptChildren visits the principal, then the target, then each non-null
 * element of both lists in order, and finally the base class's children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class ServerAuditSpecNode : AstNode
{
    public ServerAuditSpecNode(TextRange sourceRange) : base(sourceRange)
    {
    }

    /// <summary>
    /// Stored and returned as is by SetItemType and GetItemType; nothing else in this class reads
    /// it.
    /// </summary>
    private AlterServerAuditItemType itemType;

    internal AlterServerAuditItemType GetItemType()
    {
        return itemType;
    }

    internal void SetItemType(AlterServerAuditItemType value)
    {
        itemType = value;
    }

    #region Properties

    private SimpleName principal;

    [Child]
    internal SimpleName Principal
    {
        get => principal;
        set
        {
            principal = value;
            value?.SetParentNode(this);
        }
    }

    private SqlExpression target;

    [Child]
    internal SqlExpression Target
    {
        get => target;
        set
        {
            target = value;
            value?.SetParentNode(this);
        }
    }

    private OwnedList<AuditOptionClause> items;

    [Child]
    internal OwnedList<AuditOptionClause> Items
    {
        // The first read creates an empty list owned by this node, so Items never returns null and
        // even AcceptChildren allocates it.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => items ??= new OwnedList<AuditOptionClause>(this);
    }

    private OwnedList<AlterServerAuditFileOption> details;

    [Child]
    internal OwnedList<AlterServerAuditFileOption> Details
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => details ??= new OwnedList<AlterServerAuditFileOption>(this);
    }

    #endregion

    public override string NodeName => StringResolver.GetString(-322553291);

    #region Accept methods

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Principal != null)
            visitor.Visit(Principal);
        if (Target != null)
            visitor.Visit(Target);
        if (Items != null)
            foreach (var item in Items)
                if (item != null)
                    visitor.Visit(item);
        if (Details != null)
            foreach (var item in Details)
                if (item != null)
                    visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }

    #endregion
}
