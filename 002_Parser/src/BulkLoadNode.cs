/*
 * A bulk load statement made of five optional children: source and target names, an options node,
 * a credential list and an errors list. Each setter stores its value and makes this statement the
 * parent of a non-null one. AcceptChildren visits them in that order, skipping unset ones.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class BulkLoadNode(TextRange range) : Statement(range)
{
  private SimpleName sourceNode;

  private SimpleName targetNode;

  private QueryExpression3 options;

  private ListNode3 credential;

  private ItemListNode14 errors;

  [Child]
  internal SimpleName SourceNode
  {
    get => sourceNode;
    set
    {
      sourceNode = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SimpleName TargetNode
  {
    get => targetNode;
    set
    {
      targetNode = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal QueryExpression3 Options
  {
    get => options;
    set
    {
      options = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal ListNode3 Credential
  {
    get => credential;
    set
    {
      credential = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal ItemListNode14 Errors
  {
    get => errors;
    set
    {
      errors = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => StringResolver.GetString(-322553458);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (SourceNode != null)
      visitor.Visit(SourceNode);
    if (TargetNode != null)
      visitor.Visit(TargetNode);
    if (Options != null)
      visitor.Visit(Options);
    if (Credential != null)
      visitor.Visit(Credential);
    if (Errors != null)
      visitor.Visit(Errors);
    // Base children come after the five own children, so a visitor sees this statement's parts
    // before anything inherited from Statement.
    base.AcceptChildren(ref visitor);
  }
}
