/*
 * Statement node that holds an optional SimpleName and an owned list of ServerAuditSpecNode items;
 * assigning Name and first reading Items both make this statement the parent. AcceptChildren
 * visits the name, then each non-null item, then the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using System.Runtime.CompilerServices;

#nullable enable
internal sealed class NameAndListStatement : Statement
{
    private OwnedList<ServerAuditSpecNode>? items;
    private SimpleName? name;
    public NameAndListStatement(TextRange range) : base(range)
    {
    }

    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal SimpleName? Name
    {
        get => name;
        set { name = value; value?.SetParentNode(this); }
    }

    ///< summary>Stores or accesses the owned child nodes.</summary>
    [Child] internal OwnedList<ServerAuditSpecNode> Items
    {
        // Created on the first read with this statement as owner; later reads return the same
        // list.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => items ?? (items = new OwnedList<ServerAuditSpecNode>(this));
    }

    public override string NodeName =>
        StringResolver.GetString(-322553107);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (Items != null)
        {
            foreach (ServerAuditSpecNode child in Items)
            {
                if (child != null) { visitor.Visit(child); }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
