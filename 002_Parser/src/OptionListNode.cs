/*
 * This node holds only an owned list of grouping-set lists, created on first read. Visiting walks
 * the list in insertion order, skips null entries, then calls the base type.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class OptionListNode(TextRange range) : AstNode(range)
{
  private OwnedList<GroupingSetsList> items;

  [Child]
  internal OwnedList<GroupingSetsList> Items
  {
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    get => items ?? (items = new OwnedList<GroupingSetsList>(this));
  }

  public override string NodeName => StringResolver.GetString(-322560450);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Items != null)
      foreach (GroupingSetsList node in Items)
      {
        if (node != null)
          visitor.Visit(node);
      }
    base.AcceptChildren(ref visitor);
  }
}
