/*
 * Pairs a SimpleName key with a QueryExpressionNode value, keeps further SimpleName entries in an
 * owned list, and visits key, value and extras in that order.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class KeyValueNode : AstNode
{
  public KeyValueNode(TextRange range) : base(range) { }

  [Child]
  internal SimpleName? Key
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal QueryExpressionNode? Value
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal OwnedList<SimpleName> Extras
  {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => field ??= new(this);
  }

  /// <summary>
  /// Builds a node with TextRange.Empty, so it carries no source position. The object initializer
  /// runs both setters, so key and value are linked to the new node as their parent.
  /// </summary>
  internal static KeyValueNode Create(SimpleName key, QueryExpressionNode value)
  {
      return new KeyValueNode(TextRange.Empty)
      {
          Key = key,
          Value = value
      };
  }

  public override string NodeName => StringResolver.GetString(-322514833);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
      if (Key is not null)
      {
          visitor.Visit(Key);
      }

      if (Value is not null)
      {
          visitor.Visit(Value);
      }

      if (Extras is not null)
      {
          foreach (SimpleName extra in Extras)
          {
              if (extra is not null)
              {
                  visitor.Visit(extra);
              }
          }
      }

      base.AcceptChildren(ref visitor);
  }
}
