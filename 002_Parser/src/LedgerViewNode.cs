/*
 * Pairs a ledger view kind with one qualified name child. The kind is read through GetViewType,
 * set through SetViewType and never visited. Only LedgerNode reaches the visitor, ahead of the
 * base type's children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class LedgerViewNode(TextRange range) : AstNode(range)
{
  private LedgerViewType viewType;

  private FullyQualifiedNameNode ledgerNode;

  internal LedgerViewType GetViewType() => viewType;

  internal void SetViewType(LedgerViewType value) => viewType = value;

  [Child]
  internal FullyQualifiedNameNode LedgerNode
  {
    get => ledgerNode;
    set
    {
      ledgerNode = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => StringResolver.GetString(-322563642);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (LedgerNode != null)
      visitor.Visit(LedgerNode);
    base.AcceptChildren(ref visitor);
  }
}
