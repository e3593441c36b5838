/*
 * The column list of one GROUPING SETS entry (the parsers add each expression to Items; AstConverter
 * maps it to and from Omni.Ast.GroupingSetsClauseColumnsItem).
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ExpressionListNode6 : AstNode
{
    private OwnedList<SqlExpression> _items;

    public ExpressionListNode6(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal OwnedList<SqlExpression> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ??= new OwnedList<SqlExpression>(this);
    }

    public override string NodeName => nameof(ExpressionListNode6);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_items != null)
        {
            foreach (var item in _items)
            {
                if (item != null)
                    visitor.Visit(item);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
