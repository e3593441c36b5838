/*
 * Holds one free-text function call as a kind flag plus two optional expressions and a list of
 * qualified names. A visitor sees Primary, then Secondary, then each non-null entry of Items, and
 * finally whatever the TypedNodeBase base visits.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class FreeTextFunctionNode(TextRange range) : TypedNodeBase(range)
{
  /// <summary>
  /// This is a plain kind flag, not a child, so tree walks never see it. Only GetFreeTextType and
  /// SetFreeTextType reach it, and it holds the enum's zero value until set.
  /// </summary>
  private FreeTextFunctionParameterType freeTextType;

  private OwnedList<FullyQualifiedNameNode> items;

  private SqlExpression primary;

  private SqlExpression secondary;

  internal FreeTextFunctionParameterType GetFreeTextType() => freeTextType;

  internal void SetFreeTextType(FreeTextFunctionParameterType value) => freeTextType = value;

  [Child]
  internal SqlExpression Primary
  {
    get => primary;
    set
    {
      primary = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SqlExpression Secondary
  {
    get => secondary;
    set
    {
      secondary = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal OwnedList<FullyQualifiedNameNode> Items
  {
    // The list is created on first read and owned by this node, so the getter never returns null.
    // Even a visit allocates an empty list here.
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    get => items ?? (items = new OwnedList<FullyQualifiedNameNode>(this));
  }

  public override string NodeName => StringResolver.GetString(-322536244);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Primary != null)
      visitor.Visit(Primary);
    if (Secondary != null)
      visitor.Visit(Secondary);
    if (Items != null)
      foreach (FullyQualifiedNameNode node in Items)
      {
        if (node != null)
          visitor.Visit(node);
      }
    base.AcceptChildren(ref visitor);
  }
}
