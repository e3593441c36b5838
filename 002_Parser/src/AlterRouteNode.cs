/*
 * Represents a route item node. It holds an item type, a route name expression, and four
 * quoted-string slots for address, port, priority and status. Each setter reparents its value to
 * this node. AcceptChildren visits RouteName, Address, Port, Priority and Status in that order,
 * skipping null slots, and then the base children.
 */
using AlterRouteItemType = Parser.TSQL.Base.AlterRouteItemType;
using AstNode = Parser.Base.AstNode;
using TextRange = Parser.Base.TextRange;
internal sealed class AlterRouteNode : AstNode
{
  /// <summary>
  /// The item type is a plain enum, not a child node, so it never appears in traversal.
  /// </summary>
  private AlterRouteItemType _itemType;
  
  private SqlExpression _routeName;
  
  private QuotedStringLiteral _address;
  
  /// <summary>
  /// The four value slots share the QuotedStringLiteral type, so only the property used tells them
  /// apart.
  /// </summary>
  private QuotedStringLiteral _port;
  
  private QuotedStringLiteral _priority;
  
  private QuotedStringLiteral _status;
  
  public AlterRouteNode(TextRange a)
      : base(a)
  {
  }
  
  internal AlterRouteItemType GetItemType()
  {
    return _itemType;
  }
  
  internal void SetItemType(AlterRouteItemType a)
  {
    _itemType = a;
  }
  
  [Parser.Base.Child]
  internal SqlExpression RouteName
  {
    get
    {
      return _routeName;
    }
    set
    {
      _routeName = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal QuotedStringLiteral Address
  {
    get
    {
      return _address;
    }
    set
    {
      _address = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal QuotedStringLiteral Port
  {
    get
    {
      return _port;
    }
    set
    {
      _port = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal QuotedStringLiteral Priority
  {
    get
    {
      return _priority;
    }
    set
    {
      _priority = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal QuotedStringLiteral Status
  {
    get
    {
      return _status;
    }
    set
    {
      _status = value;
      value?.SetParentNode(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322553009);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (RouteName != null)
    {
      visitor.Visit(RouteName);
    }
    if (Address != null)
    {
      visitor.Visit(Address);
    }
    if (Port != null)
    {
      visitor.Visit(Port);
    }
    if (Priority != null)
    {
      visitor.Visit(Priority);
    }
    if (Status != null)
    {
      visitor.Visit(Status);
    }
    base.AcceptChildren(ref visitor);
  }
}
