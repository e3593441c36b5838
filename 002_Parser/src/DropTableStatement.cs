/*
 * Statement node that holds an optional SimpleName and an owned list of ResourcePoolItemNode2
 * items; assigning Name and first reading Items both make this statement the parent.
 * AcceptChildren visits the name, then each non-null item, then the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using System.Runtime.CompilerServices;

#nullable enable
internal sealed class DropTableStatement : Statement
{
    private OwnedList<ResourcePoolItemNode2>? items;
    private SimpleName? name;
    public DropTableStatement(TextRange range) : base(range)
    {
    }

    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal SimpleName? Name
    {
        get => name;
        set { name = value; value?.SetParentNode(this); }
    }

    ///< summary>Stores or accesses the owned child nodes.</summary>
    [Child] internal OwnedList<ResourcePoolItemNode2> Items
    {
        // Created on the first read with this statement as owner; later reads return the same
        // list.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => items ?? (items = new OwnedList<ResourcePoolItemNode2>(this));
    }

    public override string NodeName =>
        StringResolver.GetString(-322553489);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (Items != null)
        {
            foreach (ResourcePoolItemNode2 child in Items)
            {
                if (child != null) { visitor.Visit(child); }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
