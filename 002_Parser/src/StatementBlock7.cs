/*
 * Holds a block of QueryOptionsNode statements followed by SqlExpression trailers, both kept in
 * lists owned by this node, and lets a visitor walk the statements first and then the trailers.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class StatementBlock7 : AstNode
{
  public StatementBlock7(TextRange range) : base(range) { }

  /// <summary>
  /// Each list is created on first read with this node as its owner, so the property never returns
  /// null and callers can add to it without creating it first.
  /// </summary>
  [Child]
  internal OwnedList<QueryOptionsNode> Statements
  {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => field ??= new(this);
  }

  [Child]
  internal OwnedList<SqlExpression> Trailers
  {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => field ??= new(this);
  }

  public override string NodeName => StringResolver.GetString(-322555453);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
      if (Statements is not null)
      {
          foreach (QueryOptionsNode statement in Statements)
          {
              if (statement is not null)
              {
                  visitor.Visit(statement);
              }
          }
      }

      if (Trailers is not null)
      {
          foreach (SqlExpression trailer in Trailers)
          {
              if (trailer is not null)
              {
                  visitor.Visit(trailer);
              }
          }
      }

      base.AcceptChildren(ref visitor);
  }
}
