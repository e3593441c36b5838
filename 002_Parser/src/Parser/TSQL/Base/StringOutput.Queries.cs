/*
 * Turns query parse-tree nodes back into T-SQL text by writing keywords, identifiers and
 * punctuation into the printer's shared Builder while tracking an indentation level.
 * PrintQuerySpecification is the entry for a query body. PrintTableSource dispatches on the kind
 * of table source, and joins, pivots and unpivots call back into it for their operands, so nested
 * sources come out in source order. Every IncreaseLevel or BeginIndentedBlock is paired with a
 * matching DecreaseLevel or End call in the same method, which keeps the indentation balanced.
 * Lists are written with a separator after every item, and the last separator is then cut back
 * with TrimPosition.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.Base;

public partial class StringOutput : BaseStringOutput
{
	/// <summary>
	/// Writes each optional part only when its node is non-null, and each part starts on a new
	/// line, so a query with only a select list comes out as one SELECT line. Only the select list
	/// is indented one level deeper, and the level is restored before any later part is written.
	/// </summary>
	private void PrintQuerySpecification(QuerySpecification context)
	{
		KeywordSpace("SELECT");
		if (context.IsDistinct())
			KeywordSpace("DISTINCT");
		if (context.FromClause is {})
			PrintOpenXmlWith(context.FromClause);
		IncreaseLevel();
		// A missing select clause, or one with a null Select list, is written as a bare star,
		// giving "SELECT *".
		var columns = context.SelectClause?.Nodes;
		if (columns is not null)
			PrintCommaNewLineSeparatedList(columns, select =>
			{
				PrintColumnExpression(select);
			}, false);
		else
			Keyword("*");
		DecreaseLevel();
		if (context.WhereClause is {} )
		{
			NewLine();
			KeywordSpace(StringResolver.GetString(-322467810));
			WriteMultiPartName(context.WhereClause);
		}

		if (context.GroupByClause is not null)
		{
			NewLine();
			PrintValuesClause(context.GroupByClause);
		}
		if (context.HavingClause is not null)
		{
			NewLine();
			PrintCheckConstraintBody(context.HavingClause);
		}
		if (context.OrderByClause is not null)
			PrintGroupByClause(context.OrderByClause);
		if (context.ComputeClause is not null)
		{
			NewLine();
			KeywordSpace("HAVING");
			PrintNode(context.ComputeClause);
		}
		if (context.ForClause is not null)
		{
			NewLine();
			WriteSortSpecifications(context.ForClause);
		}
	}
	
	
	/// <summary>
	/// The grouping-sets form delegates the whole body and returns without changing the level. The
	/// non-ANSI form indents its items one level on a fresh line. Any other clause type throws.
	/// </summary>
	private void PrintGroupByClause(GroupByClause2 clause)
	{
		NewLine();
		KeywordSpace("GROUP BY");
		switch (clause.GetClauseType())
		{
			case GroupByClauseType.GroupingSets:
				PrintGroupingSets(clause.HavingClause!);
				return;

			case GroupByClauseType.NonAnsi:
				if (clause.GetAll()) KeywordSpace("ALL");
				IncreaseLevel();
				NewLine();
				// Each item is followed by a separator, so with items a and b the text ends "a, b,
				// " until TrimPosition removes the trailing separator. An empty Items list writes
				// no items and needs no trim.
				if (clause.Items.Count > 0)
				{
					foreach (GroupByItem item in clause.Items)
					{
						PrintGroupByElement(item);
						ListCommaSpace();
					}
					TrimPosition();
				}
				// The default enum value means there is no WITH suffix. Cube and Rollup write
				// their keyword, and any other value throws.
				if (clause.GetWithOption() != default)
				{
					Space();
					KeywordSpace("WITH");
					switch (clause.GetWithOption())
					{
						case GroupByWith.Cube:
							KeywordSpace("CUBE");
							break;
						case GroupByWith.Rollup:
							KeywordSpace("ROLLUP");
							break;
						default:
							throw new ArgumentOutOfRangeException();
					}
				}
				DecreaseLevel();
				return;

				default:
					throw new ArgumentOutOfRangeException();
		}
	}

	/// <summary>
	/// The first non-null member wins: Order, then Filter, then Expression. An item with none of
	/// these writes nothing.
	/// </summary>
	private void PrintGroupByElement(GroupByItem context)
	{
		var order = context.Order;
		if (order is not null)
		{
			// A true flag writes ROLLUP(x, y) and a false flag writes CUBE(x, y). The
			// comma-separated list sits between the parentheses opened and closed here.
			Keyword(order.GetFlag() ? "ROLLUP" : "CUBE");
			PrintOpenParen();
			PrintCommaSeparatedList(order.Items, PrintNode, false);
			PrintCloseParen();
			return;
		}
		if (context.Filter is not null)
		{
			KeywordSpace("GROUPING SETS");
			PrintOpenParen();
			// Every column list of every set is one grouping set, written parenthesized.
			PrintCommaSeparatedList(context.Filter.Items.SelectMany(set => set.Items),
				columns => PrintCommaSeparatedList(columns.Items, PrintNode, true), false);
			PrintCloseParen();
			return;
		}
		if (context.Expression is null)
			return;
		PrintNode(context.Expression);
	}

	/// <summary>
	/// Rows are separated by CommaSpace inside an indented block, and the separator after the last
	/// row is trimmed before the block closes and the parenthesis is written.
	/// </summary>
	private void PrintGroupingSets(OptionListNode context)
	{
		KeywordSpace("GROUPING SETS");
		PrintOpenParen();
		BeginIndentedBlock();
		foreach (GroupingSetsList row in context.Items)
		{
			PrintGroupingSetRow(row);
			CommaSpace();
		}
		TrimPosition();
		EndIndentedBlock();
		PrintCloseParen();
	}

	/// <summary>
	/// Each item is followed by PrintStatementBreak, and the break after the last item is removed
	/// by TrimPosition.
	/// </summary>
	private void PrintGroupingSetRow(GroupingSetsList context)
	{
		foreach (GroupingSetItem item in context.Items)
		{
			PrintGroupingSetElement(item);
			PrintStatementBreak();
		}
		TrimPosition();
	}

	private void PrintGroupingSetElement(GroupingSetItem context)
	{
		PrintCommaSeparatedList(context.Members, PrintNode, true);
	}

	/// <summary>
	/// Writes FROM, then the sources one level deeper starting on a new line. Sources are separated
	/// by ListCommaSpace, and the trailing separator is trimmed before the level drops.
	/// </summary>
	private void PrintValuesClause(TableSourceList context)
	{
		KeywordSpace("FROM");
		IncreaseLevel();
		NewLine();
		foreach (TableSourceNode tableSource in context.TableSources)
		{
			PrintTableSource(tableSource);
			ListCommaSpace();
		}
		TrimPosition();
		DecreaseLevel();
	}

	/// <summary>
	/// Each source type reads a different property of the node, so only the property that matches
	/// GetSourceType is expected to be set. An unknown type throws ArgumentOutOfRangeException.
	/// </summary>
	private void PrintTableSource(TableSourceNode from)
	{
		switch (from.GetSourceType())
		{
			case TableSourceType.TableNameAlias:
				PrintTableNameAlias(from.TableReference);
				break;
			case TableSourceType.FullTextSearchFunction:
				PrintFullTextSearchFunction(from.JoinHints);
				break;
			case TableSourceType.UserDefinedFunction:
				PrintUserDefinedFunctionSource(from.PivotClause);
				break;
			case TableSourceType.OpenXml:
				WriteLeadLagFunction(from.UnpivotClause);
				break;
			case TableSourceType.DerivedTable:
				WriteDerivedTable(from.SampleClause);
				break;
			case TableSourceType.JoinedTable:
				PrintJoinedTable(from.JoinedTable);
				break;
			case TableSourceType.Pivot:
				PrintPivotClause(from.HintClause);
				break;
			case TableSourceType.Unpivot:
				PrintUnpivotClause(from.ForClause);
				break;
			case TableSourceType.Variable:
				PrintVariableTableSource(from.WhereClause);
				break;
				
			case TableSourceType.VariableFunctionCall:
				PrintVariableFunctionCall(from.WithClause);
				break;
			case TableSourceType.ParenthesizedJoinedTable:
				PrintOpenParen();
				PrintJoinedTable(from.OperandTable);
				PrintCloseParen();
				break;
			case TableSourceType.StringSplit:
				// Writes two required arguments and an optional third, for example
				// STRING_SPLIT(@s, ',') or, when EnableOrdinal is set, STRING_SPLIT(@s, ',', 1).
				KeywordSpaceBefore("STRING_SPLIT");
				PrintOpenParen();
				PrintNode(from.AnnotationNode.First);
				CommaSpace();
				PrintNode(from.AnnotationNode.Second);
				if (from.AnnotationNode.Third is not null) {
					CommaSpace();
					PrintNode(from.AnnotationNode.Third);
				}
				PrintCloseParen();
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	/// <summary>
	/// The pivoted source is printed first through PrintTableSource, so a pivot over another pivot
	/// or a join recurses before PIVOT is written on its own line. The alias is added only when
	/// Condition is non-null.
	/// </summary>
	private void PrintPivotClause(ThreePartNode2 from)
	{
		PrintTableSource(from.Source);
		NewLine();
		KeywordSpace("PIVOT");
		PrintPivotAggregate(from.Target);
		if (from.Condition is not null)
		{
			Space();
			KeywordSpace("AS");
			PrintIdentifier(from.Condition);
		}
	}

	/// <summary>
	/// Produces "(agg FOR col IN (a, b))". The aggregate, pivot column and value list sit inside an
	/// indented block that is closed before the final parenthesis.
	/// </summary>
	private void PrintPivotAggregate(WithClauseNode context)
	{
		PrintOpenParen();
		BeginIndentedBlock();
		PrintNode(context.Primary);
		KeywordSpaceBoth("FOR");
		WriteMultiPartName(context.Name);
		KeywordSpaceBoth("IN");
		PrintCommaSeparatedList(context.Items, PrintIdentifier, true);
		EndIndentedBlock();
		PrintCloseParen();
	}

	/// <summary>
	/// Mirrors the pivot layout. The source is printed first, UNPIVOT goes on a new line, the spec
	/// is indented, and an AS alias follows only when Third is set.
	/// </summary>
	private void PrintUnpivotClause(UnpivotClause2 from)
	{
		PrintTableSource(from.First);
		NewLine();
		KeywordSpace("UNPIVOT");
		BeginIndentedBlock();
		PrintUnpivotSpec(from.Second);
		EndBlockTrimTab();
		if (from.Third is not null)
		{
			Space();
			KeywordSpace("AS");
			PrintIdentifier(from.Third);
		}
	}

	/// <summary>
	/// Produces "(value FOR col IN (a, b))". The IN list is written with WriteMultiPartName, so
	/// entries may be multi-part names.
	/// </summary>
	private void PrintUnpivotSpec(BlockNode context)
	{
		PrintOpenParen();
		PrintIdentifier(context.Header);
		KeywordSpaceBoth("FOR");
		WriteMultiPartName(context.Footer);
		KeywordSpaceBoth("IN");
		BeginIndentedBlock();
		PrintCommaSeparatedList(context.Entries, WriteMultiPartName, true);
		EndIndentedBlock();
		PrintCloseParen();
	}

	/// <summary>
	/// Each part is optional. A null Name still allows an alias to be written, and the alias always
	/// gets an explicit AS.
	/// </summary>
	private void PrintTableNameAlias(NamedObjectReference from)
	{
		if (from.Name is not null) 
			WriteMultiPartName(from.Name);
		if (from.Alias is not null)
		{
			Space();
			KeywordSpace("AS");
			PrintIdentifier(from.Alias);
		}
		if (from.Database is not null)
		{
			Space();
			PrintOptionClause(from.Database);
		}
	}

	/// <summary>
	/// Only CONTAINSTABLE and FREETEXTTABLE are accepted, and any other function type throws before
	/// any text is written. The LANGUAGE argument and the trailing Options argument are appended
	/// only when present, in that order.
	/// </summary>
	private void PrintFullTextSearchFunction(FullTextSearchNode from)
	{
		string keyword;
		switch (from.GetFunctionType())
		{
			case FullTextSearchFunctionType.ContainsTable:
				keyword = "CONTAINSTABLE";
				break;
			case FullTextSearchFunctionType.FreeTextTable:
				keyword = "FREETEXTTABLE";
				break;
			default:
				throw new SwitchExpressionException(from.GetFunctionType());
		}
		Keyword(keyword);
		PrintOpenParen();
		WriteMultiPartName(from.Language);
		CommaSpace();
		// The last argument is true only for two or more columns. One column is written bare and
		// several are grouped, which matches the T-SQL form where a single column stands alone.
		PrintCommaSeparatedList(from.Columns, WriteMultiPartName, from.Columns.Count > 1);
		CommaSpace();
		PrintNode(from.SearchKey);
		if (from.SearchValue is not null)
		{
			CommaSpace();
			KeywordSpace("LANGUAGE");
			PrintNode(from.SearchValue);
		}
		if (from.Options is not null)
		{
			CommaSpace();
			PrintNode(from.Options);
		}
		PrintCloseParen();
	}
	
	private void PrintVariableTableSource(BinaryOperandNode from)
	{
		PrintIdentifier(from.LeftOperand);
		if (from.RightOperand is null) return;
		Space();
		PrintIdentifier(from.RightOperand);
	}

	/// <summary>
	/// A column alias in parentheses is written only after a table alias, so Second is ignored
	/// whenever First is null.
	/// </summary>
	private void PrintUserDefinedFunctionSource(TripleOperandNode from)
	{
		WriteSelectCore(from.Target);
		if (from.First is null) return;
		Space();
		KeywordSpace("AS");
		PrintIdentifier(from.First);
		if (from.Second is not null)
		{
			PrintOpenParen();
			PrintIdentifier(from.Second);
			PrintCloseParen();
		}
	}

	/// <summary>
	/// The column items are always written. The AS alias, and the constraint list after it, appear
	/// only when Tertiary is set, so ConstraintItems are dropped when there is no alias.
	/// </summary>
	private void PrintVariableFunctionCall(ColumnSetNode from)
	{
		PrintIdentifier(from.Primary);
		PrintLiteralToken();
		PrintIdentifier(from.Secondary);
		PrintCommaSeparatedList(from.ColumnItems, PrintNode, true);
		if (from.Tertiary is null)
			return;
		Space();
		KeywordSpace("AS");
		PrintIdentifier(from.Tertiary);
		if(from.ConstraintItems.Any)
			PrintCommaSeparatedList(from.ConstraintItems, PrintIdentifier, true);
	}

	/// <summary>
	/// The left operand is printed first and may itself be a join, so a left-deep chain such as a
	/// JOIN b JOIN c comes out in reading order. Each join keyword starts a new line. APPLY forms
	/// take no join hint, and the other forms put the hint between the type and JOIN, as in "LEFT
	/// HASH JOIN".
	/// </summary>
	private void PrintJoinedTable(ContextMergeNode context)
	{
		PrintTableSource(context.Left);
		var value = context.Modifier;
		switch (value.GetJoinType())
		{
			case TableJoinType.InnerJoin:
				NewLine();
				KeywordSpace("INNER");
				PrintJoinHint(value.GetJoinHintType());
				KeywordSpace("JOIN");
				break;
			case TableJoinType.LeftOuterJoin:
				NewLine();
				KeywordSpace("LEFT");
				PrintJoinHint(value.GetJoinHintType());
				KeywordSpace("JOIN");
				break;
			case TableJoinType.RightOuterJoin:
				NewLine();
				KeywordSpace("RIGHT");
				PrintJoinHint(value.GetJoinHintType());
				KeywordSpace("JOIN");
				break;
			case TableJoinType.FullOuterJoin:
				NewLine();
				KeywordSpace("FULL");
				PrintJoinHint(value.GetJoinHintType());
				KeywordSpace("JOIN");
				break;
			case TableJoinType.CrossApply:
				NewLine();
				KeywordSpace("CROSS APPLY");
				break;
			case TableJoinType.OuterApply:
				NewLine();
				KeywordSpace("OUTER APPLY");
				break;
			case TableJoinType.CrossJoin:
				NewLine();
				KeywordSpace("CROSS");
				PrintJoinHint(value.GetJoinHintType());
				KeywordSpace("JOIN");
				break;
			default:
				throw new ArgumentOutOfRangeException("TableJoinType");
		}
		PrintTableSource(context.Right);
		// ON is written only when a condition exists, which lets CROSS JOIN and APPLY forms end
		// after the right operand.
		if (context.Target is not null)
		{
			KeywordSpaceBoth("ON");
			PrintNode(context.Target);
		}
	}

	/// <summary>
	/// A null hint writes nothing. A defined hint is followed by a space so that JOIN can come
	/// straight after it.
	/// </summary>
	private void PrintJoinHint(TableJoinHintType? type)
	{
		if(type is null) return;
		switch (type.Value)
		{
			case TableJoinHintType.Loop:
				KeywordSpace("LOOP");
				break;
			case TableJoinHintType.Hash:
				KeywordSpace("HASH");
				break;
			case TableJoinHintType.Merge:
				KeywordSpace("MERGE");
				break;
			case TableJoinHintType.Remote:
				KeywordSpace("REMOTE");
				break;
			case TableJoinHintType.Replicate:
				KeywordSpace("REPLICATE");
				break;
			case TableJoinHintType.Redistribute:
				KeywordSpace("REDISTRIBUTE");
				break;
			default:
				throw new ArgumentOutOfRangeException(nameof(type), type, null);
		}
	}
	
	/// <summary>
	/// INDEX is handled before the switch because the switch has no case for it and would otherwise
	/// throw.
	/// </summary>
	private void PrintTableHint(TableHintClause context)
	{
		if (context.GetTableHintType() == TableHintType.Index)
		{
			Keyword("INDEX");
			PrintCommaSeparatedList(context.FirstItems, PrintNode, true);
		}
		else
		{
			switch (context.GetTableHintType())
			{
				case TableHintType.FastFirstRow:
					Keyword("FASTFIRSTROW");
					break;
				case TableHintType.ForceSeek:
					Keyword("FORCESEEK");
					// The optional part adds an index and its column list, giving "FORCESEEK (ix
					// (a, b))".
					if (context.Source is not null)
					{
						Space();
						PrintOpenParen();
						PrintIdentifier(context.Source);
						Space();
						PrintCommaSeparatedList(context.HintList, PrintIdentifier, true);
						PrintCloseParen();
					}
					break;
				case TableHintType.HoldLock:
					Keyword("HOLDLOCK");
					break;
				case TableHintType.NoLock:
					Keyword("NOLOCK");
					break;
				case TableHintType.NoExpand:
					Keyword("NOEXPAND");
					break;
				case TableHintType.NoWait:
					Keyword("NOWAIT");
					break;
				case TableHintType.PagLock:
					Keyword("PAGLOCK");
					break;
				case TableHintType.ReadCommitted:
					Keyword("READCOMMITTED");
					break;
				case TableHintType.ReadCommittedLock: 
					Keyword("READCOMMITTEDLOCK");
					break;
				case TableHintType.ReadPast:
					Keyword("READPAST");
					break;
				case TableHintType.ReadUncommitted:
					Keyword("READUNCOMMITTED");
					break;
				case TableHintType.RepeatableRead:
					Keyword("REPEATABLEREAD");
					break;
				case TableHintType.RowLock:
					Keyword("ROWLOCK");
					break;
				case TableHintType.Serializable:
					Keyword("SERIALIZABLE");
					break;
				case TableHintType.TabLock:
					Keyword("TABLOCK");
					break;
				case TableHintType.TabLockX:
					Keyword("TABLOCKX");
					break;
				case TableHintType.UpdLock:
					Keyword("UPDLOCK");
					break;
				case TableHintType.XLock:
					Keyword("XLOCK");
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}
	}
	
	/// <summary>
	/// Maps the hint set allowed in this position. It adds KEEPIDENTITY, KEEPDEFAULTS,
	/// IGNORECONSTRAINTS and IGNORETRIGGERS and has no INDEX, NOLOCK or READUNCOMMITTED, so those
	/// values throw here.
	/// </summary>
	private void PrintTableHintLimited(TableHintNode context)
	{
		switch (context.GetHintType())
		{
			case TableHintLimitedType.KeepIdentity:
				Keyword("KEEPIDENTITY");
				break;
			case TableHintLimitedType.KeepDefaults:
				Keyword("KEEPDEFAULTS");
				break;
				
			case TableHintLimitedType.FastFirstRow:
				Keyword("FASTFIRSTROW");
				break;
			case TableHintLimitedType.HoldLock:
				Keyword("HOLDLOCK");
				break;
			case TableHintLimitedType.IgnoreConstraints:
				Keyword("IGNORECONSTRAINTS");
				break;
			case TableHintLimitedType.IgnoreTriggers:
				Keyword("IGNORETRIGGERS");
				break;
			case TableHintLimitedType.NoExpand:
				Keyword("NOEXPAND");
				break;
			case TableHintLimitedType.NoWait:
				Keyword("NOWAIT");
				break;
			case TableHintLimitedType.PagLock:
				Keyword("PAGLOCK");
				break;
			case TableHintLimitedType.ReadCommitted:
				Keyword("READCOMMITTED");
				break;
			case TableHintLimitedType.ReadCommittedLock: 
				Keyword("READCOMMITTEDLOCK");
				break;
			case TableHintLimitedType.ReadPast:
				Keyword("READPAST");
				break;
			case TableHintLimitedType.RepeatableRead:
				Keyword("REPEATABLEREAD");
				break;
			case TableHintLimitedType.RowLock:
				Keyword("ROWLOCK");
				break;
			case TableHintLimitedType.Serializable:
				Keyword("SERIALIZABLE");
				break;
			case TableHintLimitedType.TabLock:
				Keyword("TABLOCK");
				break;
			case TableHintLimitedType.TabLockX:
				Keyword("TABLOCKX");
				break;
			case TableHintLimitedType.UpdLock:
				Keyword("UPDLOCK");
				break;
			case TableHintLimitedType.XLock:
				Keyword("XLOCK");
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	/// <summary>
	/// These formatters reuse this printer's Builder and empty it first. The returned string holds
	/// only the one node, and any text built earlier on the same instance is discarded.
	/// </summary>
	internal string FormatNode(DataTypeReference context)
	{
		Builder.Length = 0;
		PrintDataType(context);
		return Builder.ToString();
	}

	internal string FormatOptionClause(OptionClause context)
	{
		Builder.Clear();
		WriteOptionClause(context);
		return Builder.ToString();
	}

	internal string FormatFragment(ExpressionList context)
	{
		Builder.Clear();
		PrintWithClause(context);
		return Builder.ToString();
	}

	/// <summary>
	/// Uses a fresh printer, so the result is independent of any other printer's buffer or
	/// indentation state.
	/// </summary>
	internal static string FormatStatement(Statement context)
	{
		var printer = new StringOutput();
		printer.PrintStatement(context);
		return printer.Builder.ToString();
	}

	/// <summary>
	/// Cast throws InvalidCastException during scripting if any statement is not an AstNode.
	/// </summary>
	public static string ScriptStatements(IEnumerable<IStatement> targetStatements)
	{
		var exhaustive = new StringOutput();
		exhaustive.Script(targetStatements.Cast<AstNode>());
		return exhaustive.ToString();
	}

	/// <summary>
	/// Writes " MEMORY_OPTIMIZED = " and the on/off value only when FlagB is set. Otherwise it
	/// writes nothing.
	/// </summary>
	private void PrintAssignment(ref AssignmentState context)
	{
		if (context.Assignment2.FlagB is not null)
		{
			KeywordSpaceBoth("MEMORY_OPTIMIZED");
			Eq();
			PrintOnOffOption(context.Assignment2.FlagB);
		}
	}
		
	/// <summary>
	/// With LayoutKind.Auto the runtime may reorder the fields. The struct is passed by ref, so the
	/// callee works on the caller's copy.
	/// </summary>
	[StructLayout(LayoutKind.Auto)]
	private struct AssignmentState
	{
		public StatisticsNode Assignment2;
		public StringOutput Output2;
	}
}
