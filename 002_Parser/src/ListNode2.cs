/*
 * Holds a list of TableOptionsNode2 items owned by this node. Each non-null item is visited in
 * list order, before the base node's children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ListNode2 : AstNode
{
   private OwnedList<TableOptionsNode2> _items;

   public ListNode2(TextRange range) : base(range)
   {
   }

   [Child]
   internal OwnedList<TableOptionsNode2> Items
   {
      // The list is created on first read, so Items is never null, and the read inside
      // AcceptChildren allocates an empty list.
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _items ??= new OwnedList<TableOptionsNode2>(this);
   }

   public override string NodeName => StringResolver.GetString(-322518786);

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if (Items != null)
      {
         foreach (TableOptionsNode2 item in Items)
         {
            if (item != null)
               visitor.Visit(item);
         }
      }
      base.AcceptChildren(ref visitor);
   }
}
