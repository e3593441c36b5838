/*
 * Models one SELECT query block and converts it to an Omni.Ast.QueryBlock. The block covers the
 * quantifier, TOP, select items, FROM items, WHERE, GROUP BY, HAVING and QUALIFY, plus ordering,
 * limit and window parts. ToQueryBlock builds each Omni clause from the matching child, hands FROM
 * and GROUP BY to private helpers, and leaves a clause null when its child is absent or its list
 * is empty. Scalar flags live in private fields the parser sets through setter methods, while
 * children link back to this node through their setters or through lists the node owns.
 */
using System;
using System.Linq;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;
using Omni = Parser.Omni;
using System.Runtime.CompilerServices;
using Parser.Base.Interfaces;

internal sealed class QuerySpecification2 : AstNode
{
  private SelectQuantifierType _quantifier;
  private bool _hasWithTies;
  private bool _optional;

  public QuerySpecification2(TextRange range) : base(range) { }

  /// <summary>
  /// Only the quantifier, TOP, select list, FROM, WHERE, GROUP BY, HAVING and QUALIFY parts are
  /// read. IntoClause, OrderBy, Limit, the Optional flag and the extra, order, partition and window
  /// lists do not reach the result.
  /// </summary>
  internal Omni.Ast.QueryBlock ToQueryBlock()
  {
      // Distinct is true only for the Distinct quantifier; any other quantifier value leaves it
      // false.
      Omni.Ast.QueryBlock queryBlock = new(TextRange)
      {
          Distinct = GetQuantifier() is SelectQuantifierType.Distinct
      };

      // WithTies comes from the flag only when a TOP expression exists; with no TOP the flag has
      // no effect on the result.
      queryBlock.Top = TopExpression is null ? null : new Omni.Ast.Top(TopExpression.TextRange)
      {
          Expression = TopExpression.AsOmniExpression(),
          WithTies = GetWithTies(),
      };

      // The select list is always built, so a block with no select items gets an empty Items array
      // rather than a null list.
      queryBlock.SelectList = new Omni.Ast.SelectList(TextRange)
      {
          Items = SelectItems.Select(a => a.ToSelectListItem()).ToArray()
      };

      // An empty FromItems list produces no FROM clause at all, not an empty one.
      queryBlock.From = FromItems.Count > 0 ? CreateFromClauseForImplicit() : null;
      // The Omni WHERE clause takes its range from the Where wrapper but takes its expression from
      // the Expression inside that wrapper.
      queryBlock.Where = Where is null ? null : new Omni.Ast.WhereClause(Where.TextRange)
      {
          Type = Omni.WhereType.Expression,
          Expression = Where.Expression.AsOmniExpression()
      };

      queryBlock.GroupBy = GroupBy is not null ? CreateGroupByClause() : null;
      queryBlock.Having = HavingExpression is null ? null : new Omni.Ast.HavingClause(HavingExpression.TextRange)
      {
          Expression = HavingExpression.AsOmniExpression()
      };

      // Qualify is converted as a bare expression with no clause wrapper and stays null when
      // absent.
      queryBlock.Qualify = Qualify?.AsOmniExpression();
      return queryBlock;
  }

  /// <summary>
  /// Each FROM item becomes one FromClauseItem of type TableReference through BuildTableReference,
  /// keeping source order, so two items give a two-element array. The clause itself takes the whole
  /// block's range.
  /// </summary>
  private Omni.Ast.FromClause CreateFromClauseForImplicit()
  {
      return new Omni.Ast.FromClause(TextRange)
      {
          Items = FromItems.Select(item => new Omni.Ast.FromClauseItem(item.TextRange)
          {
              Type = Omni.FromClauseItemType.TableReference,
              TableReference = item.BuildTableReference(),
          }).ToArray()
      };
  }

  /// <summary>
  /// Callers reach this only when GroupBy is set; each column entry is mapped through
  /// CreateGroupByClauseItem in order.
  /// </summary>
  private Omni.Ast.GroupByClause CreateGroupByClause()
  {
      return new Omni.Ast.GroupByClause(GroupBy!.TextRange)
      {
          Items = GroupBy.Columns.Select(CreateGroupByClauseItem).ToArray()
      };
  }

  /// <summary>
  /// Only plain expression items are supported; any other grouping kind throws
  /// NotImplementedException. A missing PrimaryExpression gives an item with a null Expression
  /// rather than an error.
  /// </summary>
  private static Omni.Ast.GroupByClauseItem CreateGroupByClauseItem(GroupByClauseNode item)
  {
      switch (item.GetGroupByKind())
      {
          case GroupByClauseItemKind.Expression:
              return new Omni.Ast.GroupByClauseItem(item.TextRange)
              {
                  Type = Omni.GroupByClauseItemType.SingleExpression,
                  Expression = item.PrimaryExpression?.AsOmniExpression(),
              };

          default:
              throw new NotImplementedException($"GroupByClauseItemKind: {item.GetGroupByKind()}");
      }
  }

  internal SelectQuantifierType GetQuantifier()
  {
      return _quantifier;
  }

  internal void SetQuantifier(SelectQuantifierType value)
  {
      _quantifier = value;
  }

  internal bool GetWithTies()
  {
      return _hasWithTies;
  }

  internal void SetWithTies(bool value)
  {
      _hasWithTies = value;
  }

  internal bool GetOptional()
  {
      return _optional;
  }

  internal void SetOptional(bool value)
  {
      _optional = value;
  }

  [Child]
  internal Expression? TopExpression
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal SubqueryExpression? IntoClause
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal WrappedExpression2? Where
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal ColumnList2? GroupBy
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal Expression? HavingExpression
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal Expression? Qualify
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal CaseExpression3? OrderBy
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal SelectQueryNode? Limit
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  /// <summary>
  /// Each list is created on first read with this node as its owner, so the property never returns
  /// null.
  /// </summary>
  [Child]
  internal OwnedList<SelectItemNode> SelectItems
  {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => field ??= new(this);
  }

  [Child]
  internal OwnedList<Expression> ExtraExpressions
  {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => field ??= new(this);
  }

  [Child]
  internal OwnedList<FromItem> FromItems
  {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => field ??= new(this);
  }

  [Child]
  internal OwnedList<Expression> OrderExpressions
  {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => field ??= new(this);
  }

  [Child]
  internal OwnedList<Expression> PartitionExpressions
  {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => field ??= new(this);
  }

  [Child]
  internal OwnedList<ExpressionListPairNode> Windows
  {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => field ??= new(this);
  }

  public override string NodeName => StringResolver.GetString(-322542371);

  /// <summary>
  /// Single children are visited before the lists, each group in declaration order. Reading each
  /// list property here creates that list if it was never touched before.
  /// </summary>
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
      if (TopExpression is not null)
      {
          visitor.Visit(TopExpression);
      }

      if (IntoClause is not null)
      {
          visitor.Visit(IntoClause);
      }

      if (Where is not null)
      {
          visitor.Visit(Where);
      }

      if (GroupBy is not null)
      {
          visitor.Visit(GroupBy);
      }

      if (HavingExpression is not null)
      {
          visitor.Visit(HavingExpression);
      }

      if (Qualify is not null)
      {
          visitor.Visit(Qualify);
      }

      if (OrderBy is not null)
      {
          visitor.Visit(OrderBy);
      }

      if (Limit is not null)
      {
          visitor.Visit(Limit);
      }

      if (SelectItems is not null)
      {
          foreach (SelectItemNode item in SelectItems)
          {
              if (item is not null)
              {
                  visitor.Visit(item);
              }
          }
      }

      if (ExtraExpressions is not null)
      {
          foreach (Expression expression in ExtraExpressions)
          {
              if (expression is not null)
              {
                  visitor.Visit(expression);
              }
          }
      }

      if (FromItems is not null)
      {
          foreach (FromItem item in FromItems)
          {
              if (item is not null)
              {
                  visitor.Visit(item);
              }
          }
      }

      if (OrderExpressions is not null)
      {
          foreach (Expression expression in OrderExpressions)
          {
              if (expression is not null)
              {
                  visitor.Visit(expression);
              }
          }
      }

      if (PartitionExpressions is not null)
      {
          foreach (Expression expression in PartitionExpressions)
          {
              if (expression is not null)
              {
                  visitor.Visit(expression);
              }
          }
      }

      if (Windows is not null)
      {
          foreach (ExpressionListPairNode window in Windows)
          {
              if (window is not null)
              {
                  visitor.Visit(window);
              }
          }
      }

      base.AcceptChildren(ref visitor);
  }
}
