/*
 * Tree node that pairs one boolean flag with an ordered, lazily created list of expression
 * children, which the visitor walks in list order.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class FlaggedChildListNode : AstNode
{
    private bool _flag;

    private OwnedList<SqlExpression>? _items;

    public FlaggedChildListNode(TextRange range) : base(range)
    {
    }

    internal bool GetFlag()
    {
        return _flag;
    }

    internal void SetFlag(bool value)
    {
        _flag = value;
    }

    [Child]
    internal OwnedList<SqlExpression> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)] get => _items ??= new OwnedList<SqlExpression>(this);
    }


    public override string NodeName => "Semantic Column Collection Node";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Reading Items creates the empty list if none exists yet, so a walk never sees null here;
        // null entries inside the list are skipped rather than visited.
        if (Items != null)
        {
            foreach (SqlExpression child in Items)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
