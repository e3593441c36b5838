/*
 * Holds an ordered list of BlockNode2 children and passes each non-null one to a visitor, then
 * lets the base class visit its own children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ItemListNode13 : AstNode
{
   private OwnedList<BlockNode2> _items;

   public ItemListNode13(
      TextRange textRange) : base(textRange)
   {
   }

   /// <summary>
   /// Created on first read with this node as owner, so callers add to the returned list rather
   /// than assigning one.
   /// </summary>
   [Child] internal OwnedList<BlockNode2> Items
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => _items ??= new OwnedList<BlockNode2>(this);
   }

   public override string NodeName => StringResolver.GetString(-322563618);

   public override void AcceptChildren<TVisitor>(
      ref TVisitor visitor)
   {
      if (Items is not null)
      {
         foreach (BlockNode2 item in Items)
         {
            if (item is not null)
            {
               visitor.Visit(item);
            }
         }
      }

      base.AcceptChildren<TVisitor>(ref visitor);
   }
}
