/*
 * Wraps an owned list of TableHintClause entries, created empty on first read with this node as
 * owner. AcceptChildren passes each non-null entry to the visitor in list order.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class WithOptions : AstNode
{
    private OwnedList<TableHintClause> _elements;

    public WithOptions(TextRange textRange) : base(textRange) { }

    [Child]
    internal OwnedList<TableHintClause> Elements
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _elements ?? (_elements = new OwnedList<TableHintClause>(this));
    }

    public override string NodeName => StringResolver.GetString(-322441324);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Reading Elements here builds the list if it is missing.
        if (Elements != null)
        {
            foreach (var n in Elements)
            {
                if (n != null)
                    visitor.Visit(n);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
