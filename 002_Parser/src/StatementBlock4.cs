/*
 * The list of values of a column encryption key statement (the parsers add each
 * ColumnEncryptionKeySubItem to Statements).
 */
using System.Runtime.CompilerServices;
using Parser.Base;

/// <summary>
/// Keeps ColumnEncryptionKeySubItem children in a list owned by this node and created on first
/// read. A visitor receives each non-null item in list order, and the base class's children come
/// after them.
/// </summary>
internal sealed class StatementBlock4 : AstNode
{
    private OwnedList<ColumnEncryptionKeySubItem> _statements;

    public StatementBlock4(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal OwnedList<ColumnEncryptionKeySubItem> Statements
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _statements ??= new OwnedList<ColumnEncryptionKeySubItem>(this);
    }

    public override string NodeName => nameof(StatementBlock4);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Tests the field, not Statements, so walking a node that never had items does not create
        // an empty list.
        if (_statements != null)
        {
            foreach (var item in _statements)
            {
                if (item != null)
                    visitor.Visit(item);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
