/*
 * Combines a period unit flag with a name-typed start node and a numeric literal end node. The
 * unit is a plain field outside the child set. The visitor sees StartNode, then EndNode, then the
 * base type's children, skipping either node when unset.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class TemporalPeriodNode(TextRange range) : AstNode(range)
{
  private PeriodUnit periodUnit;

  private SimpleName startNode;

  private NumericLiteral endNode;

  internal PeriodUnit GetPeriodUnit() => periodUnit;

  internal void SetPeriodUnit(PeriodUnit value) => periodUnit = value;

  [Child]
  internal SimpleName StartNode
  {
    get => startNode;
    set
    {
      startNode = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal NumericLiteral EndNode
  {
    get => endNode;
    set
    {
      endNode = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => StringResolver.GetString(-322554347);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (StartNode != null)
      visitor.Visit(StartNode);
    if (EndNode != null)
      visitor.Visit(EndNode);
    base.AcceptChildren(ref visitor);
  }
}
