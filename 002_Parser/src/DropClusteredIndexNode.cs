/*
 * Node for the options of a clustered-index drop, holding a numeric limit, an on/off filter, two
 * names and a list of target names. The option kind is a plain enum value kept through
 * GetOptionType and SetOptionType. It is not a child, so visitors never see it. Child setters
 * attach non-null values to this node as parent.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class DropClusteredIndexNode : AstNode
{
  /// <summary>
  /// Holds default(DropClusteredIndexOptionType) until SetOptionType runs.
  /// </summary>
  private DropClusteredIndexOptionType _optionType;
  private OwnedList<SimpleName> _targets;
  private NumericLiteral _limit;
  private OnOffOptionNode _filter;
  private SimpleName _alias;
  private SimpleName _remainder;

  public DropClusteredIndexNode(TextRange range) : base(range)
  {
  }

  internal DropClusteredIndexOptionType GetOptionType()
    => _optionType;

  internal void SetOptionType(DropClusteredIndexOptionType value)
    => _optionType = value;

  [Child]
  internal NumericLiteral Limit
  {
    get => _limit;
    set
    {
      _limit = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal OnOffOptionNode Filter
  {
    get => _filter;
    set
    {
      _filter = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SimpleName Alias
  {
    get => _alias;
    set
    {
      _alias = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SimpleName Remainder
  {
    get => _remainder;
    set
    {
      _remainder = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal OwnedList<SimpleName> Targets
  {
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    get => _targets ??= new OwnedList<SimpleName>(this);
  }

  public override string NodeName => nameof(DropClusteredIndexNode);

  /// <summary>
  /// Targets is declared among the fields but visited last, after Limit, Filter, Alias and
  /// Remainder and before the base children.
  /// </summary>
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Limit != null)
    {
      visitor.Visit(Limit);
    }

    if (Filter != null)
    {
      visitor.Visit(Filter);
    }

    if (Alias != null)
    {
      visitor.Visit(Alias);
    }

    if (Remainder != null)
    {
      visitor.Visit(Remainder);
    }

    if (Targets != null)
    {
      foreach (SimpleName child in Targets)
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
