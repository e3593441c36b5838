/*
 * Holds an ordered list of FlaggedPairNode3 entries as its only child collection. The list is
 * created on the first read of Columns, with this node as owner. AcceptChildren skips both a list
 * that was never created and null entries.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ColumnListNode3 : AstNode
{
    private OwnedList<FlaggedPairNode3> columns;

    [Child]
    internal OwnedList<FlaggedPairNode3> Columns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => columns ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322547086);

    public ColumnListNode3(TextRange range) : base(range)
    {
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (columns != null)
            foreach (var child in columns)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
