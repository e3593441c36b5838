/*
 * Holds a qualified name on the left and an argument list on the right, each re-parented to this
 * node when set. TableReferenceNode3 keeps one of these as its Partitions child, and visitors see
 * Left before Right.
 */
using Parser.Base;

internal sealed class ClausePair : AstNode
{
  public ClausePair(TextRange range) : base(range) { }

  [Child]
  internal QualifiedName2? Left
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal ArgumentListNode2? Right
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  public override string NodeName => StringResolver.GetString(-322516286);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
      if (Left is not null)
      {
          visitor.Visit(Left);
      }

      if (Right is not null)
      {
          visitor.Visit(Right);
      }

      base.AcceptChildren(ref visitor);
  }
}
