/*
 * Represents a select list as an owned list of column expressions and converts it in both
 * directions with the shared SelectList form, item by item and in order.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class SelectListNode : AstNode
{
    private OwnedList<SelectColumnExpression> items;

    /// <summary>
    /// Chains to the range constructor so the node reuses the shared list's text range, then wraps
    /// each shared item in a new column expression.
    /// </summary>
    internal SelectListNode(Parser.Omni.Ast.SelectList selectList) : this(selectList.TextRange)
    {
        Items.AddRange(selectList.Items.Select(item => new SelectColumnExpression(item)));
    }

    public SelectListNode(TextRange textRange) : base(textRange)
    {
    }

    internal Parser.Omni.Ast.SelectList ToOmniSelectList()
    {
        // Each item converts itself, and ToArray runs the deferred Select once, so an empty list
        // gives an empty Items array.
        var items = Items.Select(item => item.ToOmniSelectListItem());
        return new Parser.Omni.Ast.SelectList(TextRange) { Items = items.ToArray() };
    }

    [Child] internal OwnedList<SelectColumnExpression> Items 
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this.items ?? (this.items = new OwnedList<SelectColumnExpression>(this));
    }

    public override string NodeName => StringResolver.GetString(-322515188);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items != null)
            foreach (var item in Items)
            {
                if (item != null)
                    visitor.Visit(item);
            }

        base.AcceptChildren(ref visitor);
    }
}
