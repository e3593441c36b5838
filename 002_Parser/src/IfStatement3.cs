/*
 * Represents a T-SQL conditional statement whose condition is a simple name and whose two branches
 * are quoted string literals. Each setter reparents the assigned node to this statement. Visitors
 * see Condition, ThenBranch and then ElseBranch, each only when it is set, followed by the base
 * statement's children.
 */
using Statement = Parser.TSQL.Base.Ast.Statement;
using TextRange = Parser.Base.TextRange;
internal sealed class IfStatement3 : Statement
{
  private SimpleName _condition;
  
  private QuotedStringLiteral _thenBranch;
  
  private QuotedStringLiteral _elseBranch;
  
  public IfStatement3(TextRange a)
      : base(a)
  {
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
  
  [Parser.Base.Child]
  internal QuotedStringLiteral ThenBranch
  {
    get
    {
      return _thenBranch;
    }
    set
    {
      _thenBranch = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal QuotedStringLiteral ElseBranch
  {
    get
    {
      return _elseBranch;
    }
    set
    {
      _elseBranch = value;
      value?.SetParentNode(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322549989);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Condition != null)
    {
      visitor.Visit(Condition);
    }
    // A missing branch is skipped, so a statement with only a then branch visits two children.
    if (ThenBranch != null)
    {
      visitor.Visit(ThenBranch);
    }
    if (ElseBranch != null)
    {
      visitor.Visit(ElseBranch);
    }
    base.AcceptChildren(ref visitor);
  }
}
