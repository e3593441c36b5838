/*
 * Holds only an owned list of ColumnReference entries, created empty on first read. Visitors see
 * each non-null entry in list order, then the base class.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ColumnList3 : AstNode
{
    private OwnedList<ColumnReference> _names;

    public ColumnList3(TextRange range)
        : base(range)
    {
    }

    [Child]
    internal OwnedList<ColumnReference> Names
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _names ?? (_names = new OwnedList<ColumnReference>(this));
    }

    public override string NodeName => StringResolver.GetString(-322554155);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Names != null)
        {
            foreach (var n in Names)
            {
                // Null entries are skipped rather than passed to the visitor.
                if (n != null)
                    visitor.Visit(n);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
