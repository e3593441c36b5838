/*
 * Represents a band clause node holding five independent flags and a band kind, set through paired
 * accessors, plus an optional string-literal name and an owned list of qualified names. Setting
 * Name, or reading Items, ties the child or list to this node. AcceptChildren visits the name
 * first, then each non-null item in list order, then the base children.
 */
using AstNode = Parser.Base.AstNode;
using BandKind = Parser.Teradata.BandKind;
using OwnedList = Parser.Base.OwnedList<QualifiedNameExpression>;
using TextRange = Parser.Base.TextRange;
internal sealed class BandClause : AstNode
{
  private bool _isBandOpen;
  
  private bool _isBandClosed;
  
  private BandKind _bandKind;
  
  private bool _isBandStrict;
  
  private bool _isBandLocked;
  
  private OwnedList _items;
  
  private StringLiteral2 _name;
  
  public BandClause(TextRange a)
      : base(a)
  {
  }
  
  internal bool IsBandOpen()
  {
    return _isBandOpen;
  }
  
  internal void SetBandOpen(bool a)
  {
    _isBandOpen = a;
  }
  
  internal bool IsBandClosed()
  {
    return _isBandClosed;
  }
  
  internal void SetBandClosed(bool a)
  {
    _isBandClosed = a;
  }
  
  internal BandKind GetBandKind()
  {
    return _bandKind;
  }
  
  internal void SetBandKind(BandKind a)
  {
    _bandKind = a;
  }
  
  internal bool IsBandStrict()
  {
    return _isBandStrict;
  }
  
  internal void SetBandStrict(bool a)
  {
    _isBandStrict = a;
  }
  
  internal bool IsBandLocked()
  {
    return _isBandLocked;
  }
  
  internal void SetBandLocked(bool a)
  {
    _isBandLocked = a;
  }
  
  [Parser.Base.Child]
  internal StringLiteral2 Name
  {
    get
    {
      return _name;
    }
    set
    {
      _name = value;
      // A null assignment just clears the slot; a non-null value is reparented to this node.
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal OwnedList Items
  {
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    get
    {
      // Created on first read with this node passed as owner, so the getter never returns null and
      // callers can add items without checking first.
      return _items ??= new OwnedList(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322620380);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Name != null)
    {
      visitor.Visit(Name);
    }
    // Reading Items here runs the lazy getter, so a traversal leaves an empty list on a node that
    // had none.
    if (Items != null)
    {
      foreach (QualifiedNameExpression item in Items)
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
