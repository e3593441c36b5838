/*
 * Represents a predicate clause node holding three flags, an identifier subject, a fallback
 * expression and an owned list of PartitionSpec branches. Child setters reparent the assigned node
 * to this clause. AcceptChildren visits Subject, then Fallback, then every non-null branch in
 * order, and finally the base children.
 */
using AstNode = Parser.Base.AstNode;
using Expression = Parser.Teradata.Ast.Expression;
using OwnedList = Parser.Base.OwnedList<PartitionSpec>;
using TextRange = Parser.Base.TextRange;
internal sealed class PredicateClause : AstNode
{
  /// <summary>
  /// The three flags are independent booleans that start false; setting one never clears another.
  /// </summary>
  private bool _isNegated;
  
  private bool _isDistinct;
  
  private bool _isEscaped;
  
  private OwnedList _branches;
  
  private IdentifierNode _subject;
  
  private Expression _fallback;
  
  public PredicateClause(TextRange a)
      : base(a)
  {
  }
  
  internal bool IsNegated()
  {
    return _isNegated;
  }
  
  internal void SetNegated(bool a)
  {
    _isNegated = a;
  }
  
  internal bool IsDistinct()
  {
    return _isDistinct;
  }
  
  internal void SetDistinct(bool a)
  {
    _isDistinct = a;
  }
  
  internal bool IsEscaped()
  {
    return _isEscaped;
  }
  
  internal void SetEscaped(bool a)
  {
    _isEscaped = a;
  }
  
  [Parser.Base.Child]
  internal IdentifierNode Subject
  {
    get
    {
      return _subject;
    }
    set
    {
      _subject = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal Expression Fallback
  {
    get
    {
      return _fallback;
    }
    set
    {
      _fallback = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal OwnedList Branches
  {
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    get
    {
      // Never null, because the first read creates an empty list owned by this clause.
      return _branches ??= new OwnedList(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322619459);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Subject != null)
    {
      visitor.Visit(Subject);
    }
    if (Fallback != null)
    {
      visitor.Visit(Fallback);
    }
    // This check is also reached when no branch exists, and it creates the empty list as a side
    // effect of traversal.
    if (Branches != null)
    {
      foreach (PartitionSpec item in Branches)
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
