/*
 * Represents a T-SQL statement that pairs a simple name (Left) with a quoted string literal
 * (Right). Each setter makes the assigned node a child of this statement, and visitors see Left
 * before Right, then the base statement's children.
 */
using Statement = Parser.TSQL.Base.Ast.Statement;
using TextRange = Parser.Base.TextRange;
internal sealed class AssignmentStatement3 : Statement
{
  private SimpleName _left;
  
  private QuotedStringLiteral _right;
  
  public AssignmentStatement3(TextRange a)
      : base(a)
  {
  }
  
  [Parser.Base.Child]
  internal SimpleName Left
  {
    get
    {
      return _left;
    }
    set
    {
      _left = value;
      // Null is accepted and simply empties the slot.
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal QuotedStringLiteral Right
  {
    get
    {
      return _right;
    }
    set
    {
      _right = value;
      value?.SetParentNode(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322552792);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Left != null)
    {
      visitor.Visit(Left);
    }
    if (Right != null)
    {
      visitor.Visit(Right);
    }
    base.AcceptChildren(ref visitor);
  }
}
