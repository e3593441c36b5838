/*
 * Represents a node whose only content is an owned list of ColumnDefinitionNode entries. The list
 * is built lazily with this node as owner. AcceptChildren visits the non-null entries in order, so
 * an empty list contributes no children, and then calls the base.
 */
using AstNode = Parser.Base.AstNode;
using OwnedList = Parser.Base.OwnedList<ColumnDefinitionNode>;
using TextRange = Parser.Base.TextRange;
internal sealed class EntryListNode2 : AstNode
{
  private OwnedList _entries;
  
  public EntryListNode2(TextRange a)
      : base(a)
  {
  }
  
  [Parser.Base.Child]
  internal OwnedList Entries
  {
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    get
    {
      return _entries ??= new OwnedList(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322546815);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Entries != null)
    {
      foreach (ColumnDefinitionNode item in Entries)
      {
        if (item != null)
        {
          visitor.Visit(item);
        }
      }
    }
    base.AcceptChildren(ref visitor);
  }
}
