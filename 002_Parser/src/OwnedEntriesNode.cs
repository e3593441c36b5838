/*
 * One parenthesized row of a T-SQL VALUES list: Entries holds its value expressions in order
 * (DEFAULT included). The parsers fill it, the printer writes the entries comma-separated and the
 * Omni converter maps the row both ways.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class OwnedEntriesNode : AstNode
{
    private OwnedList<SqlExpression> _entries;

    public OwnedEntriesNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal OwnedList<SqlExpression> Entries
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _entries ??= new OwnedList<SqlExpression>(this);
    }

    public override string NodeName => nameof(OwnedEntriesNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_entries != null)
        {
            foreach (var entry in _entries)
            {
                if (entry != null)
                    visitor.Visit(entry);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
