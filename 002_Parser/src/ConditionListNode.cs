/*
 * Node holding a leading quoted string, a target name, an on/off option, a trailing name and a
 * list of quoted-string conditions. Setters attach non-null values as children of this node. The
 * Conditions list is created on first read and owned by this node.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ConditionListNode : AstNode
{
  private OwnedList<QuotedStringLiteral> _conditions;
  private QuotedStringLiteral _leadingItem;
  private SimpleName _target;
  private OnOffOptionNode _body;
  private SimpleName _tail;

  public ConditionListNode(TextRange range) : base(range)
  {
  }

  [Child]
  internal QuotedStringLiteral LeadingItem
  {
    get => _leadingItem;
    set
    {
      _leadingItem = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SimpleName Target
  {
    get => _target;
    set
    {
      _target = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal OnOffOptionNode Body
  {
    get => _body;
    set
    {
      _body = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SimpleName Tail
  {
    get => _tail;
    set
    {
      _tail = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal OwnedList<QuotedStringLiteral> Conditions
  {
    // Created on first access, so reading it, even during a traversal, leaves an empty list in
    // place rather than null.
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    get => _conditions ??= new OwnedList<QuotedStringLiteral>(this);
  }

  public override string NodeName => nameof(ConditionListNode);

  /// <summary>
  /// The four single children are visited before the list. Null list entries are skipped rather
  /// than passed to the visitor.
  /// </summary>
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (LeadingItem != null)
    {
      visitor.Visit(LeadingItem);
    }

    if (Target != null)
    {
      visitor.Visit(Target);
    }

    if (Body != null)
    {
      visitor.Visit(Body);
    }

    if (Tail != null)
    {
      visitor.Visit(Tail);
    }

    if (Conditions != null)
    {
      foreach (QuotedStringLiteral child in Conditions)
      {
        if (child != null)
        {
          visitor.Visit(child);
        }
      }
    }

    base.AcceptChildren(ref visitor);
  }
}
