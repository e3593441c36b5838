/*
 * Represents a grant node with an item type and two owned lists of identifier expressions,
 * grantees and objects. Both lists are created lazily with this node as owner. AcceptChildren
 * visits every non-null grantee before any object, then the base children.
 */
using AstNode = Parser.Base.AstNode;
using GrantItemType = Parser.Db2.GrantItemType;
using OwnedList = Parser.Base.OwnedList<IdentifierExpression>;
using TextRange = Parser.Base.TextRange;
internal sealed class GrantStatement2 : AstNode
{
  private GrantItemType _itemType;
  
  /// <summary>
  /// Grantees and Objects share one element type, so the type system cannot tell them apart; only
  /// the property an identifier was added through decides its role.
  /// </summary>
  private OwnedList _grantees;
  
  private OwnedList _objects;
  
  public GrantStatement2(TextRange a)
      : base(a)
  {
  }
  
  internal GrantItemType GetItemType()
  {
    return _itemType;
  }
  
  internal void SetItemType(GrantItemType a)
  {
    _itemType = a;
  }
  
  [Parser.Base.Child]
  internal OwnedList Grantees
  {
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    get
    {
      return _grantees ??= new OwnedList(this);
    }
  }
  
  [Parser.Base.Child]
  internal OwnedList Objects
  {
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    get
    {
      return _objects ??= new OwnedList(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322513065);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Grantees != null)
    {
      foreach (IdentifierExpression item in Grantees)
      {
        if (item != null)
        {
          visitor.Visit(item);
        }
      }
    }
    if (Objects != null)
    {
      foreach (IdentifierExpression item2 in Objects)
      {
        if (item2 != null)
        {
          visitor.Visit(item2);
        }
      }
    }
    base.AcceptChildren(ref visitor);
  }
}
