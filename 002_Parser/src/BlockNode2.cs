/*
 * Groups one qualified name with a list of ledger-view nodes. The head is visited first, then each
 * non-null list entry in insertion order, then the base type's children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class BlockNode2(TextRange range) : AstNode(range)
{
  private OwnedList<LedgerViewNode> items;

  private FullyQualifiedNameNode head;

  [Child]
  internal FullyQualifiedNameNode Head
  {
    get => head;
    set
    {
      head = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal OwnedList<LedgerViewNode> Items
  {
    // The list is created lazily and owned by this node, so the getter never returns null. The
    // visit loop therefore runs over an empty list when nothing was added.
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    get => items ?? (items = new OwnedList<LedgerViewNode>(this));
  }

  public override string NodeName => StringResolver.GetString(-322563661);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Head != null)
      visitor.Visit(Head);
    if (Items != null)
      foreach (LedgerViewNode node in Items)
      {
        if (node != null)
          visitor.Visit(node);
      }
    base.AcceptChildren(ref visitor);
  }
}
