/*
 * Represents a three-child node combining a table source, a WithClauseNode stored as Target, and a
 * simple-name condition. Each setter makes its value a child of this node. AcceptChildren visits
 * Source, Target and Condition in that order, skipping unset slots, and then the base children.
 */
using AstNode = Parser.Base.AstNode;
using TextRange = Parser.Base.TextRange;
internal sealed class ThreePartNode2 : AstNode
{
  private TableSourceNode _source;
  
  private WithClauseNode _target;
  
  private SimpleName _condition;
  
  public ThreePartNode2(TextRange a)
      : base(a)
  {
  }
  
  [Parser.Base.Child]
  internal TableSourceNode Source
  {
    get
    {
      return _source;
    }
    set
    {
      _source = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal WithClauseNode Target
  {
    get
    {
      return _target;
    }
    set
    {
      _target = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal SimpleName Condition
  {
    get
    {
      return _condition;
    }
    set
    {
      _condition = value;
      value?.SetParentNode(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322507741);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Source != null)
    {
      visitor.Visit(Source);
    }
    if (Target != null)
    {
      visitor.Visit(Target);
    }
    // Any slot may be null; the node does not require all three parts before traversal.
    if (Condition != null)
    {
      visitor.Visit(Condition);
    }
    base.AcceptChildren(ref visitor);
  }
}
