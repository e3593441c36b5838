/*
 * Represents a T-SQL statement holding a single simple-name child. Assigning Inner makes it a
 * child of this statement, and visitors see it, when present, before the base statement's
 * children.
 */
using Statement = Parser.TSQL.Base.Ast.Statement;
using TextRange = Parser.Base.TextRange;
internal sealed class SingleChildStatement2 : Statement
{
  private SimpleName _inner;
  
  public SingleChildStatement2(TextRange a)
      : base(a)
  {
  }
  
  [Parser.Base.Child]
  internal SimpleName Inner
  {
    get
    {
      return _inner;
    }
    set
    {
      _inner = value;
      value?.SetParentNode(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322559579);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Inner != null)
    {
      visitor.Visit(Inner);
    }
    base.AcceptChildren(ref visitor);
  }
}
