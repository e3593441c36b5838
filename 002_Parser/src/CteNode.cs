/*
 * Represents one common table expression as a name, an optional column list, a query and a link to
 * the next expression in a chain. BuildCte turns this single node into the shared Cte form.
 * AcceptChildren walks Name, the Next chain, Query and then the columns.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Omni.Ast;

internal sealed class CteNode(TextRange range) : AstNode(range)
{
  private OwnedList<IdentifierExpression> columns;

  private IdentifierExpression name;

  private CteNode next;

  private FullSelectNode query;

  /// <summary>
  /// Query must be set, because its TextRange is read directly to build the Select. Next is not
  /// read, so only this node is converted. Columns never yields null, so a missing column list
  /// becomes an empty array; a list (a, b) gives two identifiers in that order.
  /// </summary>
  internal Cte BuildCte() => new Cte(TextRange)
  {
    Name = Name.ToOmniIdentifier(),
    Columns = Columns.Select<IdentifierExpression, Identifier>((IdentifierExpression a) => a.ToOmniIdentifier()).ToArray(),
    Statement = new Select(Query.TextRange){ Subquery = Query.BuildSubquery() }
  };

  [Child]
  internal IdentifierExpression Name
  {
    get => name;
    set
    {
      name = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal CteNode Next
  {
    get => next;
    set
    {
      next = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal FullSelectNode Query
  {
    get => query;
    set
    {
      query = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal OwnedList<IdentifierExpression> Columns
  {
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    get => columns ?? (columns = new OwnedList<IdentifierExpression>(this));
  }

  public override string NodeName => StringResolver.GetString(-322514833);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Name != null)
      visitor.Visit(Name);
    // Next is visited before this node's Query, so the whole rest of the chain is walked first.
    if (Next != null)
      visitor.Visit(Next);
    if (Query != null)
      visitor.Visit(Query);
    if (Columns != null)
      foreach (IdentifierExpression node in Columns)
      {
        if (node != null)
          visitor.Visit(node);
      }
    base.AcceptChildren(ref visitor);
  }
}
