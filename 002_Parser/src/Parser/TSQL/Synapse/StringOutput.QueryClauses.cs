/*
 * Writes query hints, SELECT bodies, grouping clauses, pivot and unpivot, table sources, joins and
 * table hints as script text into the shared Builder, as part of the StringOutput class. Each
 * Print method reads one node, picks a branch from an enum getter on that node, and emits
 * keywords, punctuation and nested fragments in script order. PrintTableSource is the hub that the
 * join, pivot, unpivot and FROM-list writers call back into, so table sources nest to any depth.
 * Indentation and trimming state live in the base class, so each IncreaseIndent or
 * WriteIndentStart is paired with a matching end call. The static helpers make a fresh instance,
 * while the instance Format methods clear and reuse this one's Builder.
 */
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.Base.Interfaces.Ast;
using System.Linq;

namespace Parser.TSQL.Synapse
{
  public partial class StringOutput : BaseStringOutput
  {
    /// <summary>
    /// Emits one query option by switching on its hint type. Hints that take a value read it from
    /// different properties: Top (set from Omni) or else the parsed Budget, Rows and Cost for the
    /// first three value hints, Offset and Limit for the two grant-percent hints (written with an equals sign), Fetch for the trace hint, Target for the plan hint.
    /// Flag hints write a single keyword. Any hint type without a case here throws
    /// ArgumentOutOfRangeException, so a new enum member needs a case.
    /// </summary>
    void PrintQueryHint(QueryOptionsNode2 a)
    {
      var b = a.GetHintType();
      switch (b)
      {
        case QueryHintType.MaxRecursion:
          KeywordSpace(StringResolver.GetString(-322480718));
          WriteExpression(a.Top ?? a.Budget);
          break;
        case QueryHintType.Recompile:
          Keyword(StringResolver.GetString(-322479725));
          break;
        case QueryHintType.MaxDop:
          KeywordSpace(StringResolver.GetString(-322467577));
          WriteExpression(a.Top ?? a.Rows);
          break;
        case QueryHintType.HashGroup:
          Keyword(StringResolver.GetString(-322480735));
          break;
        case QueryHintType.HashJoin:
          Keyword(StringResolver.GetString(-322480690));
          break;
        case QueryHintType.HashUnion:
          Keyword(StringResolver.GetString(-322480642));
          break;
        case QueryHintType.Fast:
          KeywordSpace(StringResolver.GetString(-322480657));
          WriteExpression(a.Top ?? a.Cost);
          break;
        case QueryHintType.MergeJoin:
          Keyword(StringResolver.GetString(-322480670));
          break;
        case QueryHintType.MergeUnion:
          Keyword(StringResolver.GetString(-322480877));
          break;
        case QueryHintType.OrderGroup:
          Keyword(StringResolver.GetString(-322480895));
          break;
        case QueryHintType.LoopJoin:
          Keyword(StringResolver.GetString(-322480849));
          break;
        case QueryHintType.ForceOrder:
          Keyword(StringResolver.GetString(-322480801));
          break;
        case QueryHintType.KeepPlan:
          Keyword(StringResolver.GetString(-322480819));
          break;
        // Writes the keyword and a space, then a nested switch chooses between the resolved
        // keyword alone and a list of per-variable assignments. Any other OptimizeForType throws.
        case QueryHintType.Optimize:
          KeywordSpace(StringResolver.GetString(-322480771));
          var OptimizeForType = a.GetOptimizeType();
          switch (OptimizeForType)
          {
            case Base.OptimizeForType.Unknown:
              Keyword(StringResolver.GetString(-322480792));
              break;
            case Base.OptimizeForType.Variables:
              // The same resolved string used for the Unknown case is also what
              // PrintOptimizeForVariable writes for a variable with no value.
              PrintCommaSeparatedList(a.Hints, PrintOptimizeForVariable, true);
              break;
            default:
              throw new ArgumentOutOfRangeException();
          }

          break;
        case QueryHintType.ConcatUnion:
          Keyword(StringResolver.GetString(-322480998));
          break;
        case QueryHintType.DisableExternalPushdown:
          Keyword(StringResolver.GetString(-322481015));
          break;
        case QueryHintType.DisableOptimizedPlanForcing:
          Keyword(StringResolver.GetString(-322480984));
          break;
        case QueryHintType.DisableScaleoutExecution:
          Keyword(StringResolver.GetString(-322480955));
          break;
        case QueryHintType.ExpandViews:
          Keyword(StringResolver.GetString(-322480923));
          break;
        case QueryHintType.ForceExternalPushdown:
          Keyword(StringResolver.GetString(-322481136));
          break;
        case QueryHintType.ForceScaleoutExecution:
          Keyword(StringResolver.GetString(-322481099));
          break;
        case QueryHintType.IgnoreNonclusteredColumnStoreIndex:
          Keyword(StringResolver.GetString(-322481065));
          break;
        case QueryHintType.KeepFixedPlan:
          Keyword(StringResolver.GetString(-322481045));
          break;
        case QueryHintType.MaxGrantPercent:
          Keyword(StringResolver.GetString(-322480236));
          Eq();
          WriteExpression(a.Offset);
          break;
        case QueryHintType.MinGrantPercent:
          Keyword(StringResolver.GetString(-322480195));
          Eq();
          WriteExpression(a.Limit);
          break;
        case QueryHintType.NoPerformanceSpool:
          Keyword(StringResolver.GetString(-322480222));
          break;
        case QueryHintType.ParameterizationForced:
          Keyword(StringResolver.GetString(-322480183));
          break;
        case QueryHintType.ParameterizationSimple:
          Keyword(StringResolver.GetString(-322480149));
          break;
        case QueryHintType.QueryTraceOn:
          KeywordSpace(StringResolver.GetString(-322480371));
          WriteExpression(a.Fetch);
          break;
        case QueryHintType.RobustPlan:
          Keyword(StringResolver.GetString(-322480327));
          break;
        // Writes its own parentheses around the qualifier and the hint list. It passes false as
        // the list flag, while most other lists in this file pass true.
        case QueryHintType.TableHint:
          Keyword(StringResolver.GetString(-322480345));
          PrintOpenParenthesis();
          WriteColumnReference(a.Qualifier);
          CommaSpace();
          PrintCommaSeparatedList(a.Arguments, PrintTableHint, false);
          PrintCloseParenthesis();
          break;
        case QueryHintType.UseHint:
          Keyword(StringResolver.GetString(-322480300));
          // The items are written through WriteDateLiteral, the same writer used for the single
          // Target of the next case.
          PrintCommaSeparatedList(a.SelectItems, WriteDateLiteral, true);
          break;
        case QueryHintType.UsePlan:
          KeywordSpace(StringResolver.GetString(-322480313));
          WriteDateLiteral(a.Target);
          break;
        default:
          throw new ArgumentOutOfRangeException();
      }
    }

    /// <summary>
    /// Writes one variable of the optimize list. With a Right value it writes the name, an equals
    /// sign and the expression. With a null Right it writes the name followed by the same resolved
    /// keyword as the Unknown branch of PrintQueryHint, with the spacing placed before it.
    /// </summary>
    void PrintOptimizeForVariable(AssignmentNode6 optimizeForVariable)
    {
      WriteIdentifier(optimizeForVariable.Left);
      if (optimizeForVariable.Right != null)
      {
        Eq();
        WriteExpression(optimizeForVariable.Right);
      }
      else
        KeywordSpaceBefore(StringResolver.GetString(-322480792));
    }

    /// <summary>
    /// Writes the keyword for one of four set operators between query expressions, always followed
    /// by a space. Any other QueryJoinType throws with a resolved message string.
    /// </summary>
    void PrintQueryJoinType(QueryJoinType queryJoinType)
    {
      switch (queryJoinType)
      {
        case QueryJoinType.Union:
          KeywordSpace(StringResolver.GetString(-322480266));
          break;
        case QueryJoinType.UnionAll:
          KeywordSpace(StringResolver.GetString(-322480278));
          break;
        case QueryJoinType.Except:
          KeywordSpace(StringResolver.GetString(-322480486));
          break;
        case QueryJoinType.Intersect:
          KeywordSpace(StringResolver.GetString(-322480497));
          break;
        default:
          throw new ArgumentOutOfRangeException(StringResolver.GetString(-322621172));
      }
    }

    /// <summary>
    /// Builds one SELECT body in a fixed order. The opening keyword comes first, then an optional
    /// distinct keyword, then FromClause through PrintTopClause, then the select list indented with
    /// one element per line, then the optional parts. Each optional part is skipped when its
    /// property is null.
    /// </summary>
    void PrintQuerySpecification(QuerySpecification a)
    {
      KeywordSpace(StringResolver.GetString(-322471510));
      if (a.IsDistinct())
      {
        KeywordSpace(StringResolver.GetString(-322481191));
      }

      if (a.FromClause != null)
      {
        PrintTopClause(a.FromClause);
      }

      IncreaseIndent();
      // Select elements are separated by a comma and a new line at the raised indent level. The
      // indent is lowered straight after, so the clauses below start at the outer level.
      PrintCommaNewLineSeparatedList(a.SelectClause.Nodes, WriteColumnDefinition, false);
      DecreaseIndent();
      if (a.WhereClause != null)
      {
        NewLine();
        KeywordSpace(StringResolver.GetString(-322467810));
        WriteColumnReference(a.WhereClause);
      }

      if (a.GroupByClause != null)
      {
        NewLine();
        // GroupByClause is written by PrintOrderByClause, which emits a keyword followed by an
        // indented comma list of table sources.
        PrintOrderByClause(a.GroupByClause);
      }

      if (a.HavingClause != null)
      {
        NewLine();
        PrintOutputClause(a.HavingClause);
      }

      // No NewLine here, unlike the other optional parts, because PrintGroupByClause starts with
      // its own NewLine.
      if (a.OrderByClause != null)
      {
        PrintGroupByClause(a.OrderByClause);
      }

      if (a.ComputeClause != null)
      {
        NewLine();
        KeywordSpace(StringResolver.GetString(-322480462));
        WriteExpression(a.ComputeClause);
      }
    }

    /// <summary>
    /// Starts on a new line with a keyword, then branches on the clause type. For grouping sets it
    /// hands the node's HavingClause to PrintGroupingSetsClause. For the non-ANSI form it writes an
    /// optional all-keyword, the items on an indented new line, and an optional trailing WITH-style
    /// option. Any other clause type throws.
    /// </summary>
    void PrintGroupByClause(GroupByClause2 a)
    {
      NewLine();
      KeywordSpace(StringResolver.GetString(-322480473));
      switch (a.GetClauseType())
      {
        case Base.GroupByClauseType.GroupingSets:
          PrintGroupingSetsClause(a.HavingClause);
          break;
        case Base.GroupByClauseType.NonAnsi:
          if (a.GetAll())
          {
            KeywordSpace(StringResolver.GetString(-322510090));
          }

          IncreaseIndent();
          NewLine();
          // The trim runs only after at least one item. With zero items nothing is written and the
          // trim is skipped, so no earlier output is touched.
          if (a.Items.Count > 0)
          {
            // Each item is followed by a list separator, including the last. The trim call after
            // the loop runs once to deal with that last separator.
            foreach (var item in a.Items)
            {
              PrintGroupingItem(item);
              ListCommaSpace();
            }

            PrintTrimToRememberedPosition();
          }

          // GroupByWith.Invalid (no WITH option) writes nothing. Cube and Rollup write the same resolved keyword that
          // PrintTableNameAlias uses before its hint list, followed by their own keyword. Any
          // other value throws.
          if (a.GetWithOption() != GroupByWith.Invalid)
          {
            Space();
            KeywordSpace(StringResolver.GetString(-322467341));
            switch (a.GetWithOption())
            {
              case GroupByWith.Cube:
                KeywordSpace(StringResolver.GetString(-322480426));
                break;
              case GroupByWith.Rollup:
                KeywordSpace(StringResolver.GetString(-322480435));
                break;
              default:
                throw new ArgumentOutOfRangeException();
            }
          }

          // Balances the IncreaseIndent above on every path that doesn't throw.
          DecreaseIndent();
          break;
        default:
          throw new ArgumentOutOfRangeException();
      }
    }

    void PrintGroupingItem(GroupByItem a)
    {
      WriteExpression(a.Expression);
    }

    /// <summary>
    /// Writes the grouping-sets keyword, then the sets inside parentheses with an indented block.
    /// Each set is followed by a comma and space. Unlike the non-ANSI branch, the trim always runs,
    /// even when the list is empty.
    /// </summary>
    void PrintGroupingSetsClause(OptionListNode a)
    {
      KeywordSpace(StringResolver.GetString(-322480386));
      PrintOpenParenthesis();
      WriteIndentStart();
      foreach (var item in a.Items)
      {
        PrintGroupingSet(item);
        CommaSpace();
      }

      PrintTrimToRememberedPosition();
      WriteIndentEnd();
      PrintCloseParenthesis();
    }

    /// <summary>
    /// Writes the members of one grouping set, each followed by an indented line break. The
    /// trailing break is handed to the trim call after the loop.
    /// </summary>
    void PrintGroupingSet(GroupingSetsList a)
    {
      foreach (var element in a.Items)
      {
        PrintGroupingSetItem(element);
        PrintIndentedLine();
      }

      PrintTrimToRememberedPosition();
    }

    /// <summary>
    /// Each grouping set item is a comma list of expressions, written with the list flag set to
    /// true.
    /// </summary>
    void PrintGroupingSetItem(GroupingSetItem a)
    {
      PrintCommaSeparatedList(a.Members, WriteExpression, true);
    }

    /// <summary>
    /// Writes a keyword, then the table sources comma-separated on an indented new line. The trim
    /// follows the loop, and the indent is lowered only after the trim, so the two stay at the same
    /// level.
    /// </summary>
    void PrintOrderByClause(TableSourceList a)
    {
      KeywordSpace(StringResolver.GetString(-322466470));
      IncreaseIndent();
      NewLine();
      foreach (var item in a.TableSources)
      {
        PrintTableSource(item);
        ListCommaSpace();
      }

      PrintTrimToRememberedPosition();
      DecreaseIndent();
    }

    /// <summary>
    /// Writes the source table, then on a new line the pivot keyword and the parenthesized spec.
    /// The alias is added only when Condition is non-null, using the same resolved keyword that
    /// every alias in this file uses.
    /// </summary>
    void PrintPivotClause(ThreePartNode2 a)
    {
      PrintTableSource(a.Source);
      NewLine();
      KeywordSpace(StringResolver.GetString(-322480406));
      PrintPivotSpec(a.Target);
      if (a.Condition == null)
        return;
      Space();
      KeywordSpace(StringResolver.GetString(-322467819));
      WriteIdentifier(a.Condition);
    }

    /// <summary>
    /// Lays out the spec in order: the Primary expression, a spaced keyword, the Name column,
    /// another spaced keyword, then the Items list. All of it sits inside parentheses with an
    /// indented block.
    /// </summary>
    void PrintPivotSpec(WithClauseNode pivot)
    {
      PrintOpenParenthesis();
      WriteIndentStart();
      WriteExpression(pivot.Primary);
      KeywordSpaceBoth(StringResolver.GetString(-322467031));
      WriteColumnReference(pivot.Name);
      KeywordSpaceBoth(StringResolver.GetString(-322481657));
      PrintCommaSeparatedList(pivot.Items, WriteIdentifier, true);
      WriteIndentEnd();
      PrintCloseParenthesis();
    }

    /// <summary>
    /// Mirrors PrintPivotClause, but it opens the indented block before the spec and closes it with
    /// WriteTrimmedIndentEnd. Third is the optional alias.
    /// </summary>
    void PrintUnpivotClause(UnpivotClause2 a)
    {
      PrintTableSource(a.First);
      NewLine();
      KeywordSpace(StringResolver.GetString(-322480610));
      WriteIndentStart();
      PrintUnpivotSpec(a.Second);
      WriteTrimmedIndentEnd();
      if (a.Third == null)
        return;
      Space();
      KeywordSpace(StringResolver.GetString(-322467819));
      WriteIdentifier(a.Third);
    }

    /// <summary>
    /// Writes the Header identifier, the Footer column and then the Entries column list. The spaced
    /// keywords between them are the same two resolved strings as in PrintPivotSpec. Only the
    /// Entries list is inside the inner indent block.
    /// </summary>
    void PrintUnpivotSpec(BlockNode unpivot)
    {
      PrintOpenParenthesis();
      WriteIdentifier(unpivot.Header);
      KeywordSpaceBoth(StringResolver.GetString(-322467031));
      WriteColumnReference(unpivot.Footer);
      KeywordSpaceBoth(StringResolver.GetString(-322481657));
      WriteIndentStart();
      PrintCommaSeparatedList(unpivot.Entries, WriteColumnReference, true);
      WriteIndentEnd();
      PrintCloseParenthesis();
    }

    /// <summary>
    /// Dispatches on GetSourceType, and each source type reads a different property of the node,
    /// named as the node declares them. Only the property that matches the reported type is read,
    /// so the others may be null. Joined, pivot and unpivot sources call back into this method for
    /// their inner tables. Unknown types throw.
    /// </summary>
    void PrintTableSource(TableSourceNode tableReference)
    {
      switch (tableReference.GetSourceType())
      {
        case TableSourceType.TableNameAlias:
          PrintTableNameAlias(tableReference.TableReference);
          break;
        case TableSourceType.FullTextSearchFunction:
          PrintFullTextSearch(tableReference.JoinHints);
          break;
        case TableSourceType.UserDefinedFunction:
          PrintUserDefinedTableFunction(tableReference.PivotClause);
          break;
        case TableSourceType.OpenXml:
          WriteMergeStatement(tableReference.UnpivotClause);
          break;
        case TableSourceType.DerivedTable:
          WriteDerivedTable(tableReference.SampleClause);
          break;
        case TableSourceType.JoinedTable:
          PrintJoinedTable(tableReference.JoinedTable);
          break;
        case TableSourceType.Pivot:
          PrintPivotClause(tableReference.HintClause);
          break;
        case TableSourceType.Unpivot:
          PrintUnpivotClause(tableReference.ForClause);
          break;
        case TableSourceType.Variable:
          PrintVariableTableSource(tableReference.WhereClause);
          break;
        case TableSourceType.VariableFunctionCall:
          PrintVariableFunctionCall(tableReference.WithClause);
          break;
        default:
          throw new ArgumentOutOfRangeException();
      }
    }

    /// <summary>
    /// The function type chooses one of two resolved names. Any other value makes the switch
    /// expression throw SwitchExpressionException before anything is written.
    /// </summary>
    void PrintFullTextSearch(FullTextSearchNode fullTextSearchFunctionType)
    {
      string functionName = fullTextSearchFunctionType.GetFunctionType() switch
      {
        FullTextSearchFunctionType.ContainsTable => StringResolver.GetString(-322467677),
        FullTextSearchFunctionType.FreeTextTable => StringResolver.GetString(-322467586)
      };

      Keyword(functionName);
      PrintOpenParenthesis();
      WriteColumnReference(fullTextSearchFunctionType.Language);
      CommaSpace();
      // The list flag is true only when there are two or more columns. For example, with one
      // column it is 1 > 1, which is false, and with three columns it is true.
      PrintCommaSeparatedList(fullTextSearchFunctionType.Columns, WriteColumnReference, fullTextSearchFunctionType.Columns.Count > 1);
      CommaSpace();
      WriteExpression(fullTextSearchFunctionType.SearchKey);
      // SearchValue is preceded by a comma and its own keyword. Options is written after it as a
      // plain expression. Either one can appear without the other.
      if (fullTextSearchFunctionType.SearchValue != null)
      {
        CommaSpace();
        KeywordSpace(StringResolver.GetString(-322467633));
        WriteExpression(fullTextSearchFunctionType.SearchValue);
      }

      if (fullTextSearchFunctionType.Options != null)
      {
        CommaSpace();
        WriteExpression(fullTextSearchFunctionType.Options);
      }

      PrintCloseParenthesis();
    }

    /// <summary>
    /// Writes the left identifier, and the right identifier after a space only when RightOperand is
    /// non-null.
    /// </summary>
    void PrintVariableTableSource(BinaryOperandNode variableMethodCall)
    {
      WriteIdentifier(variableMethodCall.LeftOperand);
      if (variableMethodCall.RightOperand == null)
        return;
      Space();
      WriteIdentifier(variableMethodCall.RightOperand);
    }

    /// <summary>
    /// Writes the function call through WriteSelectClause, then an optional alias. Second is
    /// checked only after First, so a Second without a First is never written. When present, Second
    /// is wrapped in parentheses.
    /// </summary>
    void PrintUserDefinedTableFunction(TripleOperandNode a)
    {
      WriteSelectClause(a.Target);
      if (a.First == null)
        return;
      Space();
      KeywordSpace(StringResolver.GetString(-322467819));
      WriteIdentifier(a.First);
      if (a.Second == null)
        return;
      PrintOpenParenthesis();
      WriteIdentifier(a.Second);
      PrintCloseParenthesis();
    }

    /// <summary>
    /// Writes Primary, a separator, Secondary and the argument list. The alias keyword and Tertiary
    /// follow only when Tertiary is non-null. ConstraintItems are written only after an alias and
    /// only when the collection reports Any.
    /// </summary>
    void PrintVariableFunctionCall(ColumnSetNode variableFunctionCall)
    {
      WriteIdentifier(variableFunctionCall.Primary);
      WriteSeparator();
      WriteIdentifier(variableFunctionCall.Secondary);
      PrintCommaSeparatedList(variableFunctionCall.ColumnItems, WriteExpression, true);
      if (variableFunctionCall.Tertiary == null)
        return;
      Space();
      KeywordSpace(StringResolver.GetString(-322467819));
      WriteIdentifier(variableFunctionCall.Tertiary);
      if (variableFunctionCall.ConstraintItems.Any)
        PrintCommaSeparatedList(variableFunctionCall.ConstraintItems, WriteIdentifier, true);
    }

    /// <summary>
    /// Writes the left source, then on a new line the join keyword, and then the right source. The
    /// four outer and inner joins and the cross join place an optional join hint between their
    /// keyword and a shared second keyword. Cross apply and outer apply write a single keyword with
    /// no hint. The condition in Target is written only when it is non-null.
    /// </summary>
    void PrintJoinedTable(ContextMergeNode a)
    {
      PrintTableSource(a.Left);
      var JoinType = a.Modifier;
      switch (JoinType.GetJoinType())
      {
        case TableJoinType.InnerJoin:
          NewLine();
          KeywordSpace(StringResolver.GetString(-322480577));
          PrintTableJoinHint(JoinType.GetJoinHintType());
          KeywordSpace(StringResolver.GetString(-322480589));
          break;
        case TableJoinType.LeftOuterJoin:
          NewLine();
          KeywordSpace(StringResolver.GetString(-322439062));
          PrintTableJoinHint(JoinType.GetJoinHintType());
          KeywordSpace(StringResolver.GetString(-322480589));
          break;
        case TableJoinType.RightOuterJoin:
          NewLine();
          KeywordSpace(StringResolver.GetString(-322439126));
          PrintTableJoinHint(JoinType.GetJoinHintType());
          KeywordSpace(StringResolver.GetString(-322480589));
          break;
        case TableJoinType.FullOuterJoin:
          NewLine();
          KeywordSpace(StringResolver.GetString(-322480602));
          PrintTableJoinHint(JoinType.GetJoinHintType());
          KeywordSpace(StringResolver.GetString(-322480589));
          break;
        case TableJoinType.CrossApply:
          NewLine();
          KeywordSpace(StringResolver.GetString(-322480547));
          break;
        case TableJoinType.OuterApply:
          NewLine();
          KeywordSpace(StringResolver.GetString(-322480565));
          break;
        case TableJoinType.CrossJoin:
          NewLine();
          KeywordSpace(StringResolver.GetString(-322480519));
          PrintTableJoinHint(JoinType.GetJoinHintType());
          KeywordSpace(StringResolver.GetString(-322480589));
          break;
        default:
          throw new ArgumentOutOfRangeException(StringResolver.GetString(-322621181));
      }

      // The right source goes back through PrintTableSource, so a right side that is itself a join
      // is written recursively.
      PrintTableSource(a.Right);
      if (a.Target != null)
      {
        KeywordSpaceBoth(StringResolver.GetString(-322467334));
        WriteExpression(a.Target);
      }
    }

    /// <summary>
    /// A null hint writes nothing, so the join keyword is followed straight by the shared second
    /// keyword. Every known hint writes a keyword and a space. An unknown value throws with the
    /// value attached.
    /// </summary>
    void PrintTableJoinHint(TableJoinHintType? queryJoinType)
    {
      if (queryJoinType == null) return;
      switch (queryJoinType.Value)
      {
        case TableJoinHintType.Loop:
          KeywordSpace(StringResolver.GetString(-322480544));
          break;
        case TableJoinHintType.Hash:
          KeywordSpace(StringResolver.GetString(-322483817));
          break;
        case TableJoinHintType.Merge:
          KeywordSpace(StringResolver.GetString(-322467606));
          break;
        case TableJoinHintType.Remote:
          KeywordSpace(StringResolver.GetString(-322483830));
          break;
        case TableJoinHintType.Replicate:
          KeywordSpace(StringResolver.GetString(-322438356));
          break;
        case TableJoinHintType.Redistribute:
          KeywordSpace(StringResolver.GetString(-322483777));
          break;
        default:
          throw new ArgumentOutOfRangeException(StringResolver.GetString(-322621130),
            queryJoinType, null);
      }
    }

    /// <summary>
    /// Name and Alias are each optional and written independently. The hint list follows only when
    /// Database is non-null and has at least one hint, so empty parentheses are never written.
    /// </summary>
    void PrintTableNameAlias(NamedObjectReference a)
    {
      if (a.Name != null)
      {
        WriteColumnReference(a.Name);
      }

      if (a.Alias != null)
      {
        Space();
        KeywordSpace(StringResolver.GetString(-322467819));
        WriteIdentifier(a.Alias);
      }

      if (a.Database == null || a.Database.Elements.Count <= 0)
        return;
      Space();
      KeywordSpace(StringResolver.GetString(-322467341));
      PrintOpenParenthesis();
      // Every hint gets a list separator after it, and the single trim call before the closing
      // parenthesis handles the last one.
      foreach (var item in a.Database.Elements)
      {
        PrintTableHint(item);
        ListCommaSpace();
      }

      PrintTrimToRememberedPosition();
      PrintCloseParenthesis();
    }

    /// <summary>
    /// Index is handled before the switch and returns early, because the switch has no Index case
    /// and would otherwise throw. Its FirstItems are written as a comma list of expressions.
    /// </summary>
    void PrintTableHint(TableHintClause a)
    {
      if (a.GetTableHintType() == TableHintType.Index)
      {
        Keyword(StringResolver.GetString(-322480042));
        PrintCommaSeparatedList(a.FirstItems, WriteExpression, true);
        return;
      }

      switch (a.GetTableHintType())
      {
        case TableHintType.FastFirstRow:
          Keyword(StringResolver.GetString(-322483807));
          break;
        case TableHintType.ForceSeek:
          Keyword(StringResolver.GetString(-322483764));
          // The parenthesized part is written only when Source is non-null. It holds the Source
          // identifier, a space and the HintList identifiers.
          if (a.Source != null)
          {
            Space();
            PrintOpenParenthesis();
            WriteIdentifier(a.Source);
            Space();
            PrintCommaSeparatedList(a.HintList, WriteIdentifier, true);
            PrintCloseParenthesis();
          }

          break;
        case TableHintType.HoldLock:
          Keyword(StringResolver.GetString(-322483716));
          break;
        case TableHintType.NoLock:
          Keyword(StringResolver.GetString(-322483729));
          break;
        case TableHintType.NoExpand:
          Keyword(StringResolver.GetString(-322483744));
          break;
        case TableHintType.NoWait:
          Keyword(StringResolver.GetString(-322470971));
          break;
        case TableHintType.PagLock:
          Keyword(StringResolver.GetString(-322483949));
          break;
        case TableHintType.ReadCommitted:
          Keyword(StringResolver.GetString(-322483963));
          break;
        case TableHintType.ReadCommittedLock:
          Keyword(StringResolver.GetString(-322483919));
          break;
        case TableHintType.ReadPast:
          Keyword(StringResolver.GetString(-322483879));
          break;
        case TableHintType.ReadUncommitted:
          Keyword(StringResolver.GetString(-322483896));
          break;
        case TableHintType.RepeatableRead:
          Keyword(StringResolver.GetString(-322483854));
          break;
        case TableHintType.RowLock:
          Keyword(StringResolver.GetString(-322484065));
          break;
        case TableHintType.Serializable:
          Keyword(StringResolver.GetString(-322478842));
          break;
        case TableHintType.TabLock:
          Keyword(StringResolver.GetString(-322484079));
          break;
        case TableHintType.TabLockX:
          Keyword(StringResolver.GetString(-322484093));
          break;
        case TableHintType.UpdLock:
          Keyword(StringResolver.GetString(-322484046));
          break;
        case TableHintType.XLock:
          Keyword(StringResolver.GetString(-322484060));
          break;
        default:
          throw new ArgumentOutOfRangeException();
      }
    }

    /// <summary>
    /// A separate hint set with its own enum. Every member maps to one keyword. Only NoExpand
    /// shares its resolved string with PrintTableHint; the rest use their own strings. Unknown
    /// values throw.
    /// </summary>
    void PrintTableHintLimited(TableHintNode tableHintLimited)
    {
      switch (tableHintLimited.GetHintType())
      {
        case TableHintLimitedType.KeepIdentity:
          Keyword(StringResolver.GetString(-322484008));
          break;
        case TableHintLimitedType.KeepDefaults:
          Keyword(StringResolver.GetString(-322484025));
          break;
        case TableHintLimitedType.FastFirstRow:
          Keyword(StringResolver.GetString(-322483982));
          break;
        case TableHintLimitedType.HoldLock:
          Keyword(StringResolver.GetString(-322483999));
          break;
        case TableHintLimitedType.IgnoreConstraints:
          Keyword(StringResolver.GetString(-322484208));
          break;
        case TableHintLimitedType.IgnoreTriggers:
          Keyword(StringResolver.GetString(-322484168));
          break;
        case TableHintLimitedType.NoExpand:
          Keyword(StringResolver.GetString(-322483744));
          break;
        case TableHintLimitedType.NoWait:
          Keyword(StringResolver.GetString(-322484187));
          break;
        case TableHintLimitedType.PagLock:
          Keyword(StringResolver.GetString(-322484138));
          break;
        case TableHintLimitedType.ReadCommitted:
          Keyword(StringResolver.GetString(-322484152));
          break;
        case TableHintLimitedType.ReadCommittedLock:
          Keyword(StringResolver.GetString(-322484108));
          break;
        case TableHintLimitedType.ReadPast:
          Keyword(StringResolver.GetString(-322483300));
          break;
        case TableHintLimitedType.RepeatableRead:
          Keyword(StringResolver.GetString(-322483313));
          break;
        case TableHintLimitedType.RowLock:
          Keyword(StringResolver.GetString(-322483272));
          break;
        case TableHintLimitedType.Serializable:
          Keyword(StringResolver.GetString(-322483286));
          break;
        case TableHintLimitedType.TabLock:
          Keyword(StringResolver.GetString(-322483239));
          break;
        case TableHintLimitedType.TabLockX:
          Keyword(StringResolver.GetString(-322483253));
          break;
        case TableHintLimitedType.UpdLock:
          Keyword(StringResolver.GetString(-322483206));
          break;
        case TableHintLimitedType.XLock:
          Keyword(StringResolver.GetString(-322483220));
          break;
        default:
          throw new ArgumentOutOfRangeException();
      }
    }

    /// <summary>
    /// Clears the shared Builder first, so anything written earlier by this instance is lost. The
    /// returned string holds only this option clause.
    /// </summary>
    internal string FormatOptionClause(OptionClause a)
    {
      Builder.Clear();
      WriteOptionClause(a);
      return Builder.ToString();
    }

    /// <summary>
    /// Setting Length to 0 resets the Builder the same way Clear does in FormatOptionClause. The
    /// node is written through WriteConstraintClause.
    /// </summary>
    internal string FormatFragment(DataTypeReference a)
    {
      Builder.Length = 0;
      WriteConstraintClause(a);
      return Builder.ToString();
    }

    /// <summary>
    /// Uses a fresh instance, so the result never contains output from other calls and any indent
    /// state starts at its defaults.
    /// </summary>
    internal static string FormatStatement(Statement a)
    {
      var propertyVisitor = new StringOutput();
      propertyVisitor.PrintStatement(a);
      return propertyVisitor.Builder.ToString();
    }

    public static string ScriptStatements(IEnumerable<IStatement> targetStatements)
    {
      var stringOutput = new StringOutput();
      // Cast is lazy and throws InvalidCastException when enumeration reaches an element that
      // isn't an AstNode. The result comes from the instance's ToString, not straight from
      // Builder.
      stringOutput.Script(targetStatements.Cast<Parser.Base.AstNode>());
      return stringOutput.ToString();
    }

    /// <summary>
    /// Groups a statistics clause with an output instance so both can be passed by reference to
    /// PrintHintValue.
    /// </summary>
    struct PrintContext
    {
      public StatisticsNode Clause;
      public StringOutput Output;
    }

    /// <summary>
    /// Writes nothing when FlagB is null. Otherwise it writes a spaced keyword, an equals sign and
    /// the on/off value of FlagB.
    /// </summary>
    void PrintHintValue(ref PrintContext a)
    {
      if (a.Clause.FlagB == null) return;
      KeywordSpaceBoth(StringResolver.GetString(-322483232));
      Eq();
      PrintOnOffOption(a.Clause.FlagB);
    }
  }
}
