/*
 * Pairs a cardinality kind with one optional expression. The kind is a plain field outside the
 * child set, so only Expression reaches the visitor, ahead of the base type's children.
 */
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

internal sealed class UdfCardinalityNode(TextRange range) : AstNode(range)
{
  /// <summary>
  /// Holds the enum's zero value until SetCardinality runs.
  /// </summary>
  private UdfCardinalityType cardinality;

  private Expression expression;

  internal UdfCardinalityType GetCardinality() => cardinality;

  internal void SetCardinality(UdfCardinalityType value) => cardinality = value;

  [Child]
  internal Expression Expression
  {
    get => expression;
    set
    {
      expression = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => StringResolver.GetString(-322518919);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Expression != null)
      visitor.Visit(Expression);
    base.AcceptChildren(ref visitor);
  }
}
