/*
 * Statement node that holds an optional SimpleName and an owned list of ColumnMasterKeyDefinition
 * items. Setting Name or first reading Items links the child or list to this node as parent.
 * AcceptChildren visits the name, then each non-null item, then the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using System.Runtime.CompilerServices;

#nullable enable
internal sealed class NameListStatement : Statement
{
    private OwnedList<ColumnMasterKeyDefinition>? items;
    private SimpleName? name;
    public NameListStatement(TextRange range) : base(range)
    {
    }

    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal SimpleName? Name
    {
        get => name;
        set { name = value; value?.SetParentNode(this); }
    }
    ///< summary>Stores or accesses the owned child nodes.</summary>
    [Child] internal OwnedList<ColumnMasterKeyDefinition> Items
    {
        // The list exists from the first read onward, and every later read returns that same
        // instance.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => items ?? (items = new OwnedList<ColumnMasterKeyDefinition>(this));
    }

    public override string NodeName =>
        StringResolver.GetString(-322555854);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (Items != null)
        {
            foreach (ColumnMasterKeyDefinition child in Items)
            {
                if (child != null) { visitor.Visit(child); }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
