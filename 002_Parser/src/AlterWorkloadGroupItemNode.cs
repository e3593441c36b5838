/*
 * Describes one item of a workload-group alteration as a kind flag plus up to five expression
 * slots. Each setter stores its value and, when it is non-null, makes this node its parent. The
 * visitor then sees First through Fifth in that order, skipping empty slots, and ends with the
 * base type's children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class AlterWorkloadGroupItemNode(TextRange range) : AstNode(range)
{
  /// <summary>
  /// This flag is kept outside the child set, so tree walks never see it. It is read back only
  /// through GetItemType.
  /// </summary>
  private AlterWorkloadGroupItemType itemType;

  private SqlExpression first;

  private SqlExpression second;

  private SqlExpression third;

  private SqlExpression fourth;

  private SqlExpression fifth;

  internal AlterWorkloadGroupItemType GetItemType() => itemType;

  internal void SetItemType(AlterWorkloadGroupItemType value) => itemType = value;

  [Child]
  internal SqlExpression First
  {
    get => first;
    set
    {
      // Assigning null only clears the slot; the same rule holds for all five setters.
      first = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SqlExpression Second
  {
    get => second;
    set
    {
      second = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SqlExpression Third
  {
    get => third;
    set
    {
      third = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SqlExpression Fourth
  {
    get => fourth;
    set
    {
      fourth = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SqlExpression Fifth
  {
    get => fifth;
    set
    {
      fifth = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => StringResolver.GetString(-322552825);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (First != null)
      visitor.Visit(First);
    if (Second != null)
      visitor.Visit(Second);
    if (Third != null)
      visitor.Visit(Third);
    if (Fourth != null)
      visitor.Visit(Fourth);
    if (Fifth != null)
      visitor.Visit(Fifth);
    base.AcceptChildren(ref visitor);
  }
}
