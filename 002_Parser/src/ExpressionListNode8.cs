/*
 * Node holding an owned list of expressions, created on first read of Items and bound to this
 * node.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ExpressionListNode8 : AstNode
{
  private OwnedList<SqlExpression> _items;

  public ExpressionListNode8(TextRange range) : base(range)
  {
  }

  [Child]
  internal OwnedList<SqlExpression> Items
  {
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    get => _items ??= new OwnedList<SqlExpression>(this);
  }

  public override string NodeName => nameof(ExpressionListNode8);

  /// <summary>
  /// Walks the list in insertion order, skipping null entries, then the base children. An empty
  /// list visits nothing of its own.
  /// </summary>
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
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
