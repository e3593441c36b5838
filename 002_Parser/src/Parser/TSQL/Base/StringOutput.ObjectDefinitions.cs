/*
 * Writes SQL Server statement trees back out as text, with one private printer per node kind, all
 * appending to the shared output of the partial StringOutput class through helpers such as
 * Keyword, Out, Space and NewLine. Larger printers call smaller ones in a fixed order, so the
 * order of calls inside each method is the order of the clauses in the output. Indentation is a
 * shared level: nested text is bracketed by a raise and a lowering of that level, through
 * BeginIndentedBlock, EndIndentedBlock, EndBlockTrimTab or a bare DecreaseLevel. Enumeration
 * values without a printable case throw ArgumentOutOfRangeException instead of quietly writing
 * nothing.
 */
using System;
using System.Linq;
using System.Text;
using Parser.Base;
using Parser.TSQL.Base.Ast;
namespace Parser.TSQL.Base
{
	public partial class StringOutput : BaseStringOutput
	{
		/// <summary>
		/// Writes a leading keyword, an extra keyword only when IsEnabled is true, then Body.
		/// PrintIdentifier writes nothing for a null Body, so no null check is needed here.
		/// </summary>
		private void PrintOffset(FlaggedStatement2 statement)
		{
			this.KeywordSpace(StringResolver.GetString(-322476414));
			if (statement.IsEnabled())
			{
				this.KeywordSpace(StringResolver.GetString(-322476362));
			}
			this.PrintIdentifier(statement.Body);
		}

		/// <summary>
		/// Has the same shape as PrintOffset, but with two optional parts, Left then Right, each
		/// skipped when null. GetNegated controls the same extra keyword that PrintOffset writes
		/// for IsEnabled.
		/// </summary>
		private void PrintOffsetFetch(ComparisonStatement statement)
		{
			this.KeywordSpace(StringResolver.GetString(-322476373));
			if (statement.GetNegated())
			{
				this.KeywordSpace(StringResolver.GetString(-322476362));
			}
			if (statement.Left != null)
			{
				this.PrintIdentifier(statement.Left);
			}
			if (statement.Right != null)
			{
				this.PrintIdentifier(statement.Right);
			}
		}

		/// <summary>
		/// Builds the fetch text in a fixed order: optional direction, optional flagged keyword,
		/// cursor, offset, then an indented list of target variables.
		/// </summary>
		private void PrintFetch(FetchStatement fetch)
		{
			this.KeywordSpace(StringResolver.GetString(-322476328));
			// An Unspecified mode writes no direction and also skips the keyword that follows the
			// switch, so a plain fetch has neither.
			if (fetch.GetFetchMode() != FetchMode.Unspecified)
			{
				switch (fetch.GetFetchMode())
				{
					case FetchMode.Next:
						this.Keyword(StringResolver.GetString(-322476340));
						break;
					case FetchMode.Prior:
						this.Keyword(StringResolver.GetString(-322476349));
						break;
					case FetchMode.First:
						this.Keyword(StringResolver.GetString(-322476297));
						break;
					case FetchMode.Last:
						this.Keyword(StringResolver.GetString(-322476309));
						break;
					// Absolute and Relative are the only modes that carry a position, and
					// VariableNode is printed right after their keyword. For example, Relative
					// with a node holding -2 writes the keyword and then -2.
					case FetchMode.Absolute:
						this.KeywordSpace(StringResolver.GetString(-322476514));
						this.PrintNode(fetch.VariableNode);
						break;
					case FetchMode.Relative:
						this.KeywordSpace(StringResolver.GetString(-322476527));
						this.PrintNode(fetch.VariableNode);
						break;
					// Any FetchMode value without a case here throws instead of producing an
					// incomplete statement.
					default:
						throw new ArgumentOutOfRangeException();
				}
				// This keyword is written for every specified mode, after the direction and its
				// optional position.
				this.KeywordSpaceBoth(StringResolver.GetString(-322466470));
			}
			if (fetch.GetIsAbsolute())
			{
				this.KeywordSpace(StringResolver.GetString(-322476362));
			}
			if (fetch.CursorExpression != null)
			{
				this.PrintIdentifier(fetch.CursorExpression);
			}
			if (fetch.OffsetExpression != null)
			{
				this.PrintIdentifier(fetch.OffsetExpression);
			}
			// Each variable goes on its own indented line, ended by EndStatementLine and a new
			// line. TrimPosition runs once after the last one, and DecreaseLevel undoes the raise
			// from BeginIndentedBlock without starting another line.
			if (fetch.Variables.Any)
			{
				this.NewLine();
				this.Keyword(StringResolver.GetString(-322467810));
				this.BeginIndentedBlock();
				foreach (SimpleName variable in fetch.Variables)
				{
					this.PrintIdentifier(variable);
					this.EndStatementLine();
					this.NewLine();
				}
				this.TrimPosition();
				this.DecreaseLevel();
			}
		}

		/// <summary>
		/// Writes the leading keyword, the same extra keyword as PrintOffset when GetNegated is
		/// true, then Body if present.
		/// </summary>
		private void PrintTop(NegatableStatement statement)
		{
			this.KeywordSpace(StringResolver.GetString(-322476544));
			if (statement.GetNegated())
			{
				this.KeywordSpace(StringResolver.GetString(-322476362));
			}
			if (statement.Body != null)
			{
				this.PrintIdentifier(statement.Body);
			}
		}

		/// <summary>
		/// Writes two keywords and then Body unconditionally; a null Body leaves just the keywords
		/// because PrintIdentifier ignores null.
		/// </summary>
		private void PrintCollation(FlaggedStatement3 statement)
		{
			this.KeywordSpace(StringResolver.GetString(-322476489));
			this.KeywordSpace(StringResolver.GetString(-322464871));
			this.PrintIdentifier(statement.Body);
		}

		/// <summary>
		/// Writes one keyword, then the statements as a comma-separated list through PrintNode.
		/// </summary>
		private void PrintOutputColumns(StatementList list)
		{
			this.KeywordSpace(StringResolver.GetString(-322476502));
			this.PrintCommaSeparatedList<SqlExpression>(list.Statements, this.PrintNode, false);
		}

		/// <summary>
		/// Prints a conditional: keyword, Condition, the then-branch, and the else keyword plus its
		/// branch only when ElseStatement exists. Both branches go through PrintBodyStatement, so
		/// block and single-statement branches follow the same layout rules.
		/// </summary>
		private void PrintAliasedExpression(IfElseStatement statement)
		{
			this.KeywordSpace(StringResolver.GetString(-322476450));
			this.PrintNode(statement.Condition);
			this.Space();
			this.PrintBodyStatement(statement.ThenStatement);
			if (statement.ElseStatement == null)
			{
				return;
			}
			this.Keyword(StringResolver.GetString(-322476457));
			this.PrintBodyStatement(statement.ElseStatement);
		}

		/// <summary>
		/// A StatementBlock3 branch goes on its own line as a begin/end block at the current level;
		/// any other statement is indented one level under the condition. In both paths trailing
		/// whitespace and semicolons are trimmed, so the branch ends without a terminator before
		/// whatever follows, such as the else keyword.
		/// </summary>
		private void PrintBodyStatement(Statement statement)
		{
			StatementBlock3 block = statement as StatementBlock3;
			if (block != null)
			{
				this.NewLine();
				this.PrintBeginEndBlock(block);
				this.TrimWhiteSpace();
				this.TrimTrailingSemicolons();
				this.NewLine();
				return;
			}
			this.BeginIndentedBlock();
			this.PrintStatement(statement);
			this.TrimWhiteSpace();
			this.TrimTrailingSemicolons();
			this.EndIndentedBlock();
		}

		/// <summary>
		/// Writes the opening keyword, each child indented one level, then the closing keyword back
		/// at the outer level. TrimWhiteSpace before EndIndentedBlock removes whatever the last
		/// child left after itself, so the closing keyword follows the last child's text rather
		/// than trailing blank space.
		/// </summary>
		private void PrintBeginEndBlock(StatementBlock3 block)
		{
			this.Keyword(StringResolver.GetString(-322466479));
			this.BeginIndentedBlock();
			foreach (Statement child in block.Statements)
			{
				this.PrintStatement(child);
			}
			this.TrimWhiteSpace();
			this.EndIndentedBlock();
			this.Keyword(StringResolver.GetString(-322466437));
		}

		/// <summary>
		/// Writes the header, then exactly one body form, checked in priority order. The first
		/// choice is the three-part name in SetOptions, WithOptions and AsClause, then a begin/end
		/// block from FunctionOptions, then Declaration printed indented through PrintMergeOutput.
		/// If all three are null, nothing follows the keyword line.
		/// </summary>
		private void PrintCreateProcedure(CreateFunctionStatement statement)
		{
			this.KeywordSpace(StringResolver.GetString(-322468794));
			this.WriteMultiPartName(statement.FunctionName);
			// The parentheses are written even when Parameters is empty, unlike
			// PrintCreateFunction, which omits them for an empty list.
			this.PrintOpenParen();
			this.BeginIndentedBlock();
			this.PrintCommaNewLineSeparatedList<OptionFlagsNode>(statement.Parameters, this.PrintCursorOption, false);
			this.EndIndentedBlock();
			this.PrintCloseParen();
			this.NewLine();
			this.KeywordSpace(StringResolver.GetString(-322476470));
			// ExecuteAs, when set, goes between the keyword and the return type, separated by a
			// space.
			if (statement.ExecuteAs != null)
			{
				this.PrintIdentifier(statement.ExecuteAs);
				this.Space();
			}
			this.PrintDataType(statement.ReturnType);
			// Options go on their own line after the return type, comma-separated through
			// PrintFunctionOption.
			if (statement.ReturnColumns.Any)
			{
				this.NewLine();
				this.KeywordSpace(StringResolver.GetString(-322467341));
				this.PrintCommaSeparatedList<FunctionOptionsNode>(statement.ReturnColumns, this.PrintFunctionOption, false);
			}
			this.NewLine();
			this.Keyword(StringResolver.GetString(-322467819));
			this.NewLine();
			// The three identifiers are written in order with PrintLiteralToken between them, and
			// the return skips the other body forms.
			if (statement.SetOptions != null)
			{
				this.KeywordSpace(StringResolver.GetString(-322471075));
				this.KeywordSpace(StringResolver.GetString(-322471092));
				this.PrintIdentifier(statement.SetOptions);
				this.PrintLiteralToken();
				this.PrintIdentifier(statement.WithOptions);
				this.PrintLiteralToken();
				this.PrintIdentifier(statement.AsClause);
				return;
			}
			if (statement.FunctionOptions != null)
			{
				this.PrintBeginEndBlock(statement.FunctionOptions);
				return;
			}
			if (statement.Declaration != null)
			{
				this.Keyword(StringResolver.GetString(-322476170));
				this.BeginIndentedBlock();
				this.PrintMergeOutput(statement.Declaration);
				this.EndIndentedBlock();
			}
		}

		/// <summary>
		/// Follows the same steps as PrintCreateProcedure for CreateFunctionStatement2, reading the
		/// layout from differently named members. ReturnType supplies the name and Owner the
		/// optional part before ReturnDataType. Name, Schema and Options form the three-part body,
		/// which wins over BodyOptions, which in turn wins over Scope2.
		/// </summary>
		private void PrintAlterProcedure(CreateFunctionStatement2 statement)
		{
			this.KeywordSpace(StringResolver.GetString(-322476420));
			this.WriteMultiPartName(statement.ReturnType);
			this.PrintOpenParen();
			this.BeginIndentedBlock();
			this.PrintCommaNewLineSeparatedList<OptionFlagsNode>(statement.Parameters, this.PrintCursorOption, false);
			this.EndIndentedBlock();
			this.PrintCloseParen();
			this.NewLine();
			this.KeywordSpace(StringResolver.GetString(-322476470));
			if (statement.Owner != null)
			{
				this.PrintIdentifier(statement.Owner);
				this.Space();
			}
			this.PrintDataType(statement.ReturnDataType);
			if (statement.ReturnColumns.Any)
			{
				this.NewLine();
				this.KeywordSpace(StringResolver.GetString(-322467341));
				this.PrintCommaSeparatedList<FunctionOptionsNode>(statement.ReturnColumns, this.PrintFunctionOption, false);
			}
			this.NewLine();
			this.Keyword(StringResolver.GetString(-322467819));
			this.NewLine();
			if (statement.Name != null)
			{
				this.KeywordSpace(StringResolver.GetString(-322471075));
				this.KeywordSpace(StringResolver.GetString(-322471092));
				this.PrintIdentifier(statement.Name);
				this.PrintLiteralToken();
				this.PrintIdentifier(statement.Schema);
				this.PrintLiteralToken();
				this.PrintIdentifier(statement.Options);
				return;
			}
			if (statement.BodyOptions != null)
			{
				this.PrintBeginEndBlock(statement.BodyOptions);
				return;
			}
			if (statement.Scope2 != null)
			{
				this.Keyword(StringResolver.GetString(-322476170));
				this.BeginIndentedBlock();
				this.PrintMergeOutput(statement.Scope2);
				this.EndIndentedBlock();
			}
		}

		/// <summary>
		/// The number after the name, the parenthesized parameter list and the option line each
		/// appear only when present. Without WithClause, every statement in Statements is printed
		/// in order after the keyword line.
		/// </summary>
		private void PrintCreateFunction(CreateProcedureStatement statement)
		{
			this.KeywordSpace(StringResolver.GetString(-322467946));
			this.WriteMultiPartName(statement.ProcedureName);
			if (statement.Parameters != null)
			{
				// Out writes the separator string as-is, followed by the numeric value; a
				// Parameters value of 2 gives the name, the separator and 2.
				this.Out(StringResolver.GetString(-322463873));
				this.WriteNumericValue(statement.Parameters);
			}
			if (statement.ProcedureParameters.Any)
			{
				this.PrintOpenParen();
				this.BeginIndentedBlock();
				this.PrintCommaNewLineSeparatedList<OptionFlagsNode>(statement.ProcedureParameters, this.PrintCursorOption, false);
				this.EndIndentedBlock();
				this.PrintCloseParen();
			}
			if (statement.Options != null)
			{
				this.NewLine();
				this.PrintProcedureOptions(statement.Options);
			}
			this.NewLine();
			this.Keyword(StringResolver.GetString(-322467819));
			this.NewLine();
			// When WithClause is set, the three identifiers form the entire body and Statements is
			// ignored.
			if (statement.WithClause != null)
			{
				this.KeywordSpace(StringResolver.GetString(-322471075));
				this.KeywordSpace(StringResolver.GetString(-322471092));
				this.PrintIdentifier(statement.WithClause);
				this.PrintLiteralToken();
				this.PrintIdentifier(statement.ReplicationClause);
				this.PrintLiteralToken();
				this.PrintIdentifier(statement.ExecuteClause);
				return;
			}
			foreach (Statement child in statement.Statements)
			{
				this.PrintStatement(child);
			}
		}

		/// <summary>
		/// Shared by PrintCreateFunction and PrintAlterFunction: writes one keyword, then Items
		/// comma-separated through PrintProcedureOption.
		/// </summary>
		private void PrintProcedureOptions(OptionListNode2 options)
		{
			this.KeywordSpace(StringResolver.GetString(-322467341));
			this.PrintCommaSeparatedList<ProcedureOptionNode>(options.Items, this.PrintProcedureOption, false);
		}

		/// <summary>
		/// Follows the same steps as PrintCreateFunction with different member names. Condition is
		/// the number after the name, Clauses the parameters and Body the options. First, Second
		/// and Third form the three-part body, which replaces Statements.
		/// </summary>
		private void PrintAlterFunction(CompoundStatement8 statement)
		{
			this.KeywordSpace(StringResolver.GetString(-322476439));
			this.WriteMultiPartName(statement.Header);
			if (statement.Condition != null)
			{
				this.Out(StringResolver.GetString(-322463873));
				this.WriteNumericValue(statement.Condition);
			}
			if (statement.Clauses.Any)
			{
				this.PrintOpenParen();
				this.BeginIndentedBlock();
				this.PrintCommaNewLineSeparatedList<OptionFlagsNode>(statement.Clauses, this.PrintCursorOption, false);
				this.EndIndentedBlock();
				this.PrintCloseParen();
			}
			if (statement.Body != null)
			{
				this.NewLine();
				this.PrintProcedureOptions(statement.Body);
			}
			this.NewLine();
			this.Keyword(StringResolver.GetString(-322467819));
			this.NewLine();
			if (statement.First != null)
			{
				this.KeywordSpace(StringResolver.GetString(-322471075));
				this.KeywordSpace(StringResolver.GetString(-322471092));
				this.PrintIdentifier(statement.First);
				this.PrintLiteralToken();
				this.PrintIdentifier(statement.Second);
				this.PrintLiteralToken();
				this.PrintIdentifier(statement.Third);
				return;
			}
			foreach (Statement child in statement.Statements)
			{
				this.PrintStatement(child);
			}
		}

		/// <summary>
		/// Maps each option to one keyword, except ExecuteAs, which delegates to
		/// PrintExecuteAsClause with the option's clause; an unmapped value throws.
		/// </summary>
		private void PrintProcedureOption(ProcedureOptionNode option)
		{
			switch (option.GetProcedureOption())
			{
				case ProcedureOptionType.ExecuteAs:
					this.PrintExecuteAsClause(option.Options);
					return;
				case ProcedureOptionType.Encryption:
					this.Keyword(StringResolver.GetString(-322466588));
					return;
				case ProcedureOptionType.Recompile:
					this.Keyword(StringResolver.GetString(-322479725));
					return;
				case ProcedureOptionType.SchemaBinding:
					this.Keyword(StringResolver.GetString(-322466568));
					return;
				case ProcedureOptionType.NativeCompilation:
					this.Keyword(StringResolver.GetString(-322479741));
					return;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// Uses the same mapping style for function options. Encryption and SchemaBinding resolve
		/// the same strings as in PrintProcedureOption and PrintTriggerOption.
		/// </summary>
		private void PrintFunctionOption(FunctionOptionsNode option)
		{
			switch (option.GetOption())
			{
				case FunctionOptionType.Encryption:
					this.Keyword(StringResolver.GetString(-322466588));
					return;
				case FunctionOptionType.SchemaBinding:
					this.Keyword(StringResolver.GetString(-322466568));
					return;
				case FunctionOptionType.ReturnsNullOnNullInput:
					this.Keyword(StringResolver.GetString(-322479704));
					return;
				case FunctionOptionType.CalledOnNullInput:
					this.Keyword(StringResolver.GetString(-322479671));
					return;
				case FunctionOptionType.ExecuteAs:
					this.PrintExecuteAsClause(option.Options);
					return;
				case FunctionOptionType.InlineOn:
					this.Keyword(StringResolver.GetString(-322479636));
					return;
				case FunctionOptionType.InlineOff:
					this.Keyword(StringResolver.GetString(-322479844));
					return;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// Trigger options follow the same pattern, but ExecuteAs takes its clause from Body rather
		/// than Options.
		/// </summary>
		private void PrintTriggerOption(TriggerOptions option)
		{
			switch (option.GetTriggerOptionType())
			{
				case TriggerOptionType.Encryption:
					this.Keyword(StringResolver.GetString(-322466588));
					return;
				case TriggerOptionType.SchemaBinding:
					this.Keyword(StringResolver.GetString(-322466568));
					return;
				case TriggerOptionType.NativeCompilation:
					this.Keyword(StringResolver.GetString(-322479859));
					return;
				case TriggerOptionType.ExecuteAs:
					this.PrintExecuteAsClause(option.Body);
					return;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// Writes the leading keyword, then one principal form: a fixed keyword for Caller, Self or
		/// Owner, or the Principal value through WriteIdentifierValue for a literal name. Any other
		/// type throws with a message from StringResolver, after the leading keyword has already
		/// been written.
		/// </summary>
		private void PrintExecuteAsClause(ExecuteAsClause clause)
		{
			this.KeywordSpace(StringResolver.GetString(-322479822));
			switch (clause.GetExecuteAsType())
			{
				case ExecuteAsType.Caller:
					this.Keyword(StringResolver.GetString(-322479837));
					return;
				case ExecuteAsType.Self:
					this.Keyword(StringResolver.GetString(-322479788));
					return;
				case ExecuteAsType.Owner:
					this.Keyword(StringResolver.GetString(-322479797));
					return;
				case ExecuteAsType.LiteralName:
					this.WriteIdentifierValue(clause.Principal);
					return;
				default:
					throw new ArgumentOutOfRangeException(StringResolver.GetString(-322479745));
			}
		}

		/// <summary>
		/// Raises the level and then breaks the line. Callers pair this with EndIndentedBlock,
		/// EndBlockTrimTab or a bare DecreaseLevel, each of which lowers the level once.
		/// </summary>
		internal void BeginIndentedBlock()
		{
			this.IncreaseLevel();
			this.NewLine();
		}

		/// <summary>
		/// Lowers the level before the line break, the reverse order of BeginIndentedBlock.
		/// </summary>
		internal void EndIndentedBlock()
		{
			this.DecreaseLevel();
			this.NewLine();
		}

		/// <summary>
		/// Lowers the level without starting a new line and removes at most one tab from the end of
		/// Builder, so text already written at the deeper level stays. It reads the last character
		/// directly, and its callers have always written a keyword and a new line before reaching
		/// it.
		/// </summary>
		private void EndBlockTrimTab()
		{
			this.DecreaseLevel();
			StringBuilder builder = this.Builder;
			if (builder[builder.Length - 1] == '\t')
			{
				this.Builder.Length = this.Builder.Length - 1;
			}
		}

		/// <summary>
		/// Prints the statement clause by clause in a fixed order. The middle clauses sit one level
		/// deeper, raised by a bare IncreaseLevel with a new line and lowered by DecreaseLevel
		/// before Output and OptionClause, so those two start at the outer level.
		/// </summary>
		private void PrintCreateIndex(InsertStatement statement)
		{
			if (statement.Target != null)
			{
				this.PrintWithCommonTables(statement.Target);
			}
			this.KeywordSpace(StringResolver.GetString(-322466924));
			if (statement.Source != null)
			{
				this.PrintOpenXmlWith(statement.Source);
			}
			this.IncreaseLevel();
			this.NewLine();
			this.KeywordSpace(StringResolver.GetString(-322467810));
			this.WriteMultiPartNameWithSpace(statement.TableName);
			// Return holds the hint list, printed right after the table name through
			// PrintWithOptions.
			if (statement.Return != null)
			{
				this.PrintWithOptions(statement.Return);
			}
			if (statement.Columns.Any)
			{
				this.PrintCommaSeparatedList<FullyQualifiedNameNode>(statement.Columns, this.WriteMultiPartName, true);
			}
			if (statement.Select != null)
			{
				this.NewLine();
				this.PrintColumnCollection(statement.Select);
			}
			// This line break is written whether or not Select was printed.
			this.NewLine();
			if (statement.Values.Any)
			{
				this.KeywordSpace(StringResolver.GetString(-322466935));
				this.PrintCommaSeparatedList<OwnedEntriesNode>(statement.Values, this.WriteValuesRow, false);
			}
			if (statement.Top != null)
			{
				this.PrintMergeOutput(statement.Top);
			}
			if (statement.Where != null)
			{
				// Where is printed through PrintExecuteAsClause, so an execute-as type that method
				// does not know throws here as well.
				this.PrintExecuteAsClause(statement.Where);
			}
			// GetHasOutput adds a fixed pair of keywords; the second is the same string that opens
			// the Values list above.
			if (statement.GetHasOutput())
			{
				this.KeywordSpace(StringResolver.GetString(-322476199));
				this.Keyword(StringResolver.GetString(-322466935));
			}
			this.DecreaseLevel();
			if (statement.Output != null)
			{
				this.NewLine();
				this.PrintForClause(statement.Output);
			}
			if (statement.OptionClause != null)
			{
				this.NewLine();
				this.WriteOptionClause(statement.OptionClause);
			}
		}

		/// <summary>
		/// Writes one keyword, then the table hints through PrintTableHintLimited as a list with
		/// the flag set.
		/// </summary>
		private void PrintWithOptions(ElementListNode list)
		{
			this.KeywordSpace(StringResolver.GetString(-322467341));
			this.PrintCommaSeparatedList<TableHintNode>(list.Items, this.PrintTableHintLimited, true);
		}

		/// <summary>
		/// A null name writes nothing, which lets callers pass optional names without checking. A
		/// BracketedIdentifier2 is wrapped between two resolved strings; any other name is written
		/// as stored, so a plain name x becomes x.
		/// </summary>
		internal void PrintIdentifier(SimpleName name)
		{
			if (name == null)
			{
				return;
			}
			this.Out(name is BracketedIdentifier2 ? StringResolver.GetString(-322562363) + name.Name + StringResolver.GetString(-322562307) : name.Name);
		}

		/// <summary>
		/// The space is always added, even when name is null and nothing else was written.
		/// </summary>
		internal void PrintIdentifierSpace(SimpleName name)
		{
			this.PrintIdentifier(name);
			this.Space();
		}

		/// <summary>
		/// Writes the statement in a fixed clause order. OutputClause, when set, replaces
		/// FromClause entirely, and each later clause that is present starts on a new line.
		/// </summary>
		private void PrintCreateView(DeleteStatement statement)
		{
			if (statement.Target != null)
			{
				this.PrintWithCommonTables(statement.Target);
			}
			this.KeywordSpace(StringResolver.GetString(-322466860));
			if (statement.WithClause != null)
			{
				this.PrintOpenXmlWith(statement.WithClause);
				this.Space();
			}
			this.KeywordSpace(StringResolver.GetString(-322466470));
			if (statement.OutputClause != null)
			{
				this.PrintRowsetFunction(statement.OutputClause);
			}
			else
			{
				this.WriteMultiPartNameWithSpace(statement.FromClause);
			}
			if (statement.WhereClause != null)
			{
				this.NewLine();
				this.PrintWithOptions(statement.WhereClause);
			}
			if (statement.WhereCurrentOf != null)
			{
				this.NewLine();
				this.PrintColumnCollection(statement.WhereCurrentOf);
			}
			if (statement.OutputIntoClause != null)
			{
				this.NewLine();
				this.PrintValuesClause(statement.OutputIntoClause);
			}
			if (statement.ReturningClause != null)
			{
				this.NewLine();
				this.PrintCheckConstraintBody(statement.ReturningClause);
			}
			if (statement.TableHints != null)
			{
				this.NewLine();
				this.PrintForClause(statement.TableHints);
			}
			if (statement.QueryOptions != null)
			{
				this.NewLine();
				this.WriteOptionClause(statement.QueryOptions);
			}
		}

		/// <summary>
		/// Has two layouts. When Lead, Tail or SecondItems is present, FirstItems go indented under
		/// one keyword and the source goes under a second keyword, with Lead preferred over Tail
		/// and SecondItems appended after a space. Otherwise only FirstItems are printed under the
		/// first keyword, and nothing at all is written when FirstItems is also empty.
		/// </summary>
		private void PrintColumnCollection(MultiListNode node)
		{
			if (node.Lead != null || node.Tail != null || node.SecondItems.Any)
			{
				this.Keyword(StringResolver.GetString(-322479758));
				this.BeginIndentedBlock();
				this.PrintCommaSeparatedList<AssignmentNode2>(node.FirstItems, this.PrintColumnExpression, false);
				this.EndIndentedBlock();
				this.Keyword(StringResolver.GetString(-322467810));
				this.BeginIndentedBlock();
				if (node.Lead != null)
				{
					this.PrintIdentifier(node.Lead);
				}
				else if (node.Tail != null)
				{
					this.WriteMultiPartName(node.Tail);
				}
				if (node.SecondItems.Any)
				{
					this.Space();
					this.PrintCommaSeparatedList<SimpleName>(node.SecondItems, this.PrintIdentifier, true);
				}
				// EndBlockTrimTab closes the block without a line break, leaving the caller to
				// decide what follows.
				this.EndBlockTrimTab();
				return;
			}
			if (node.FirstItems.Any)
			{
				this.Keyword(StringResolver.GetString(-322479758));
				this.BeginIndentedBlock();
				this.PrintCommaSeparatedList<AssignmentNode2>(node.FirstItems, this.PrintColumnExpression, false);
				this.EndBlockTrimTab();
			}
		}

		/// <summary>
		/// With a Target, the statement is a single name followed by Value's cursor options.
		/// Otherwise it is the list of Declarations, and an empty list leaves just the leading
		/// keyword.
		/// </summary>
		private void PrintDeclareCursor(DeclareVariableStatement statement)
		{
			this.KeywordSpace(StringResolver.GetString(-322479769));
			if (statement.Target != null)
			{
				this.PrintIdentifierSpace(statement.Target);
				this.PrintCursorOptions(statement.Value);
				return;
			}
			if (statement.Declarations.Count <= 0)
			{
				return;
			}
			// Every declaration, including the last, is followed by ListCommaSpace; TrimPosition
			// runs once after the loop.
			foreach (DeclaredTypeNode declaration in statement.Declarations)
			{
				this.PrintVariableDeclaration(declaration);
				this.ListCommaSpace();
			}
			this.TrimPosition();
		}

		/// <summary>
		/// Writes cursor options in a fixed order, each only when its flag or enum value calls for
		/// it, then the query under a keyword. The keyword after the Insensitive check is written
		/// when GetGlobal returns false.
		/// </summary>
		private void PrintCursorOptions(StatementBlock6 cursor)
		{
			if (cursor.GetLocal())
			{
				this.KeywordSpace(StringResolver.GetString(-322479975));
			}
			// This keyword is always written, between the optional Local keyword and the remaining
			// options.
			this.KeywordSpace(StringResolver.GetString(-322554283));
			if (cursor.GetInsensitive())
			{
				this.KeywordSpace(StringResolver.GetString(-322479993));
			}
			if (!cursor.GetGlobal())
			{
				this.KeywordSpace(StringResolver.GetString(-322479941));
			}
			// Default writes no type keyword, and Unknown below writes no update mode; values
			// outside these enums throw.
			switch (cursor.GetCursorType())
			{
				case CursorType.Static:
					this.KeywordSpace(StringResolver.GetString(-322479956));
					break;
				case CursorType.Keyset:
					this.KeywordSpace(StringResolver.GetString(-322479967));
					break;
				case CursorType.Dynamic:
					this.KeywordSpace(StringResolver.GetString(-322479918));
					break;
				case CursorType.FastForward:
					this.KeywordSpace(StringResolver.GetString(-322479932));
					break;
				case CursorType.Default:
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
			switch (cursor.GetUpdateMode())
			{
				case CursorUpdateMode.ReadOnly:
					this.KeywordSpace(StringResolver.GetString(-322479885));
					break;
				case CursorUpdateMode.ScrollLocks:
					this.KeywordSpace(StringResolver.GetString(-322479901));
					break;
				case CursorUpdateMode.Optimistic:
					this.KeywordSpace(StringResolver.GetString(-322480114));
					break;
				case CursorUpdateMode.Unknown:
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
			if (cursor.GetForwardOnly())
			{
				this.KeywordSpace(StringResolver.GetString(-322480065));
			}
			this.Keyword(StringResolver.GetString(-322467031));
			// BeginIndentedBlock indents the query from Name one level, and DecreaseLevel restores
			// the level without a new line, so the scrollable column list below starts back at the
			// outer level.
			this.BeginIndentedBlock();
			this.PrintMergeOutput(cursor.Name);
			this.DecreaseLevel();
			if (cursor.GetScrollable())
			{
				this.NewLine();
				this.KeywordSpace(StringResolver.GetString(-322480086));
				this.PrintCommaSeparatedList<SimpleName>(cursor.Items, this.PrintIdentifier, false);
			}
		}

		/// <summary>
		/// Writes the name, a space and the data type, then, when Value is set, a space, a keyword
		/// and the initial value expression.
		/// </summary>
		private void PrintVariableDeclaration(DeclaredTypeNode declaration)
		{
			this.PrintIdentifierSpace(declaration.Identifier);
			this.PrintDataType(declaration.DataType);
			if (declaration.Value != null)
			{
				this.Space();
				this.KeywordSpace(StringResolver.GetString(-322463881));
				this.PrintNode(declaration.Value);
			}
		}

		/// <summary>
		/// Writes the type name as a keyword, then up to two numeric arguments between the
		/// parenthesis calls; FirstChild 10 and SecondChild 2 give the name, 10, Comma and 2.
		/// SecondChild is ignored when FirstChild is null, and nothing follows the name when both
		/// are null.
		/// </summary>
		internal virtual void PrintDataType(DataTypeReference dataType)
		{
			this.Keyword(dataType.GetTypeName());
			if (dataType.FirstChild != null)
			{
				this.PrintOpenParen();
				this.WriteNumericValue(dataType.FirstChild);
				if (dataType.SecondChild != null)
				{
					this.Comma();
					this.WriteNumericValue(dataType.SecondChild);
				}
				this.PrintCloseParen();
			}
		}

		/// <summary>
		/// Every part is optional: Name with its keyword, the flag keyword, then Options as a
		/// flagged comma-separated list through WriteAliasedExpression.
		/// </summary>
		private void PrintRelationOptions(FlaggedNode node)
		{
			if (node.Name != null)
			{
				this.KeywordSpace(StringResolver.GetString(-322480042));
				this.WriteMultiPartName(node.Name);
			}
			if (node.IsFlagged())
			{
				this.KeywordSpaceBoth(StringResolver.GetString(-322480054));
			}
			if (node.Options.Count > 0)
			{
				this.PrintCommaSeparatedList<ConstraintEntry>(node.Options, this.WriteAliasedExpression, true);
			}
		}

		/// <summary>
		/// Each option type writes its own keyword and Eq, then a value read from a member fixed
		/// per case; for example, PadIndex reads Compression and SortInTempDB reads Sort. Most
		/// values go through PrintOnOffOption, but CompressionDelay prints the Table node instead.
		/// </summary>
		internal void PrintIndexOption(IndexDefinition index)
		{
			switch (index.GetOptionType())
			{
				case IndexOptionType.PadIndex:
					this.Keyword(StringResolver.GetString(-322480006));
					this.Eq();
					this.PrintOnOffOption(index.Compression);
					return;
				case IndexOptionType.IgnoreDupKey:
					this.Keyword(StringResolver.GetString(-322480022));
					this.Eq();
					this.PrintOnOffOption(index.Filegroup);
					return;
				case IndexOptionType.AllowRowLocks:
					this.Keyword(StringResolver.GetString(-322479209));
					this.Eq();
					this.PrintOnOffOption(index.Partition);
					return;
				case IndexOptionType.AllowPageLocks:
					this.Keyword(StringResolver.GetString(-322479231));
					this.Eq();
					this.PrintOnOffOption(index.PrimaryKey);
					return;
				case IndexOptionType.SortInTempDB:
					this.Keyword(StringResolver.GetString(-322479192));
					this.Eq();
					this.PrintOnOffOption(index.Sort);
					return;
				case IndexOptionType.StatisticsNoRecompute:
					this.Keyword(StringResolver.GetString(-322479147));
					this.Eq();
					this.PrintOnOffOption(index.Padding);
					return;
				case IndexOptionType.StatisticsIncremental:
					this.Keyword(StringResolver.GetString(-322479114));
					this.Eq();
					this.PrintOnOffOption(index.Fillfactor);
					return;
				case IndexOptionType.CompressionDelay:
					this.Keyword(StringResolver.GetString(-322479333));
					this.Eq();
					this.PrintNode(index.Table);
					return;
				// DataCompression writes the compression kind and, when Columns has entries, a
				// keyword and the partition pairs. It ends with break, which still leaves the
				// method.
				case IndexOptionType.DataCompression:
					this.Keyword(StringResolver.GetString(-322479357));
					this.Eq();
					this.PrintDataCompressionType(index.GetCompressionType());
					if (index.Columns.Any)
					{
						this.KeywordSpace(StringResolver.GetString(-322479318));
						this.PrintCommaSeparatedList<PairNode11>(index.Columns, this.PrintCompressionPartition, true);
					}
					break;
				case IndexOptionType.OptimizeForSequentialKey:
					this.Keyword(StringResolver.GetString(-322479274));
					this.Eq();
					this.PrintOnOffOption(index.Filestream);
					return;
				// XmlCompression combines an on/off value from IgnoreDup with an optional
				// partition list from IncludeColumns.
				case IndexOptionType.XmlCompression:
					this.Keyword(StringResolver.GetString(-322479243));
					this.Eq();
					this.PrintOnOffOption(index.IgnoreDup);
					if (index.IncludeColumns.Any)
					{
						this.KeywordSpace(StringResolver.GetString(-322479318));
						this.PrintCommaSeparatedList<PairNode11>(index.IncludeColumns, this.PrintCompressionPartition, true);
					}
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// A pair with only First prints one node; with Second it prints First, CommaSpace and
		/// Second.
		/// </summary>
		private void PrintCompressionPartition(PairNode11 pair)
		{
			this.PrintNode(pair.First);
			if (pair.Second == null)
			{
				return;
			}
			this.CommaSpace();
			this.PrintNode(pair.Second);
		}

		/// <summary>
		/// Picks a string per compression kind and writes it with Out. An undefined value throws,
		/// carrying the value and a parameter name from StringResolver.
		/// </summary>
		private void PrintDataCompressionType(DataCompressionType type)
		{
			string keyword;
			switch (type)
			{
				case DataCompressionType.None:
					keyword = StringResolver.GetString(-322479457);
					break;
				case DataCompressionType.Row:
					keyword = StringResolver.GetString(-322479470);
					break;
				case DataCompressionType.Page:
					keyword = StringResolver.GetString(-322479480);
					break;
				case DataCompressionType.Columnstore:
					keyword = StringResolver.GetString(-322479425);
					break;
				case DataCompressionType.ColumnstoreArchive:
					keyword = StringResolver.GetString(-322479443);
					break;
				default:
					throw new ArgumentOutOfRangeException(StringResolver.GetString(-322479405), type, null);
			}
			this.Out(keyword);
		}

		/// <summary>
		/// Writes a column in this order: name, type, computed expression, seed and increment,
		/// row-end keyword, relation options, the column's own constraints indented on the next
		/// line, and finally the not-null keyword. When DataType is null, a keyword and the
		/// Collation node take its place.
		/// </summary>
		internal void PrintColumnDefinition(ColumnDefinitionNode2 column, bool includeTableConstraints)
		{
			this.PrintIdentifierSpace(column.Name);
			if (column.DataType != null)
			{
				this.PrintDataType(column.DataType);
			}
			else
			{
				this.KeywordSpace(StringResolver.GetString(-322467819));
				this.PrintNode(column.Collation);
			}
			if (column.ComputedExpression != null)
			{
				this.Space();
				this.KeywordSpace(StringResolver.GetString(-322479418));
				this.PrintIdentifier(column.ComputedExpression);
			}
			// Extra writes its keyword even without Seed. The parenthesized values appear only
			// with Seed, and Increment only after Seed, so Seed 1 and Increment 5 give 1,
			// CommaSpace and 5 inside the parentheses.
			if (column.Extra != null)
			{
				this.Space();
				this.KeywordSpace(StringResolver.GetString(-322443997));
				if (column.Extra.LowerBound != null)
				{
					this.PrintOpenParen();
					this.PrintNode(column.Extra.LowerBound);
					if (column.Extra.UpperBound != null)
					{
						this.CommaSpace();
						this.PrintNode(column.Extra.UpperBound);
					}
					this.PrintCloseParen();
				}
			}
			if (column.GetIsRowEnd())
			{
				this.Space();
				this.Keyword(StringResolver.GetString(-322479368));
			}
			if (column.Constraints != null)
			{
				this.Space();
				this.PrintRelationOptions(column.Constraints);
			}
			OwnedList<ColumnConstraintNode> options = column.Options;
			if (options != null && options.Count > 0)
			{
				this.BeginIndentedBlock();
				bool printed = false;
				foreach (ColumnConstraintNode constraint in column.Options)
				{
					// When includeTableConstraints is false, check, foreign key, primary key and
					// unique constraints are skipped and only the other kinds are printed;
					// TrimAndSpace follows each printed one.
					bool skip = false;
					if (!includeTableConstraints)
					{
						switch (constraint.GetConstraintType())
						{
							case ColumnConstraintType.Check:
							case ColumnConstraintType.ForeignKey:
							case ColumnConstraintType.PrimaryKey:
							case ColumnConstraintType.UniqueKey:
								skip = true;
								break;
						}
					}
					if (!skip)
					{
						this.PrintColumnConstraint(constraint);
						this.TrimAndSpace();
						printed = true;
					}
				}
				// TrimPosition runs only when at least one constraint was printed.
				if (printed)
				{
					this.TrimPosition();
				}
				this.DecreaseLevel();
			}
			// The not-null keyword requires both NotNull and a null Collation.
			if (column.GetNullability() == NullabilityType.NotNull && column.Collation == null)
			{
				this.KeywordSpaceBoth(StringResolver.GetString(-322479383));
			}
		}

		/// <summary>
		/// Writes an optional constraint name first, trimming trailing whitespace down to a single
		/// space. Only Default constraints are printed here; any other type reaches the throw,
		/// including the kinds PrintColumnDefinition passes on when includeTableConstraints is
		/// true.
		/// </summary>
		internal virtual void PrintColumnConstraint(ColumnConstraintNode constraint)
		{
			if (constraint.Expression != null)
			{
				this.TrimWhiteSpace();
				this.Space();
				this.KeywordSpace(StringResolver.GetString(-322476261));
				this.WriteMultiPartName(constraint.Expression);
			}
			this.TrimWhiteSpace();
			this.Space();
			if (constraint.GetConstraintType() == ColumnConstraintType.Default)
			{
				this.PrintDefaultConstraint(constraint.Reference);
				return;
			}
			throw new ArgumentOutOfRangeException();
		}

		/// <summary>
		/// Writes a keyword, then the default value from Option; GetIsNotForReplication appends a
		/// space and two more keywords.
		/// </summary>
		internal void PrintDefaultConstraint(NotForReplicationClause clause)
		{
			this.KeywordSpace(StringResolver.GetString(-322476199));
			this.PrintNode(clause.Option);
			if (clause.GetIsNotForReplication())
			{
				this.Space();
				this.KeywordSpace(StringResolver.GetString(-322467341));
				this.KeywordSpace(StringResolver.GetString(-322466935));
			}
		}

		/// <summary>
		/// Writes the referencing column list with its two keywords only when Columns has entries,
		/// then the referenced table and its optional columns. The update action comes before the
		/// delete action, and each is skipped when Undefined.
		/// </summary>
		internal void PrintForeignKeyConstraint(ForeignKeyConstraint constraint)
		{
			if (constraint.Columns.Any)
			{
				this.KeywordSpace(StringResolver.GetString(-322479592));
				this.KeywordSpace(StringResolver.GetString(-322479606));
				this.PrintCommaSeparatedList<SimpleName>(constraint.Columns, this.PrintIdentifier, true);
				this.Space();
			}
			this.KeywordSpace(StringResolver.GetString(-322471491));
			this.WriteMultiPartNameWithSpace(constraint.ReferencedTable);
			if (constraint.ReferencedColumns.Any)
			{
				this.PrintCommaSeparatedList<SimpleName>(constraint.ReferencedColumns, this.PrintIdentifier, true);
			}
			if (constraint.GetUpdateAction() is not (ForeignKeyAction.Undefined or ForeignKeyAction.Invalid))
			{
				this.Space();
				this.KeywordSpace(StringResolver.GetString(-322479616));
				this.PrintForeignKeyAction(constraint.GetUpdateAction());
			}
			if (constraint.GetDeleteAction() is not (ForeignKeyAction.Undefined or ForeignKeyAction.Invalid))
			{
				this.Space();
				this.KeywordSpace(StringResolver.GetString(-322479568));
				this.PrintForeignKeyAction(constraint.GetDeleteAction());
			}
		}

		/// <summary>
		/// Undefined and Invalid (no action given) have no case here and would throw, which is why
		/// PrintForeignKeyConstraint checks for them before calling.
		/// </summary>
		private void PrintForeignKeyAction(ForeignKeyAction action)
		{
			switch (action)
			{
				case ForeignKeyAction.NoAction:
					this.Keyword(StringResolver.GetString(-322479584));
					return;
				case ForeignKeyAction.Cascade:
					this.Keyword(StringResolver.GetString(-322466708));
					return;
				case ForeignKeyAction.SetNull:
					this.Keyword(StringResolver.GetString(-322479536));
					return;
				case ForeignKeyAction.SetDefault:
					this.Keyword(StringResolver.GetString(-322479549));
					return;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// Writes a keyword, the flag keyword when IsFlagged, then Operand, which is always inside
		/// parentheses.
		/// </summary>
		internal void PrintFilegroupOption(FlaggedChildNode node)
		{
			this.KeywordSpace(StringResolver.GetString(-322466654));
			if (node.IsFlagged())
			{
				this.KeywordSpace(StringResolver.GetString(-322479503));
			}
			this.PrintOpenParen();
			this.PrintNode(node.Operand);
			this.PrintCloseParen();
		}

		/// <summary>
		/// Writes the leading keyword, then one layout per SetKind. Every case returns, so exactly
		/// one layout is written, and an unknown kind throws after the leading keyword.
		/// </summary>
		private void PrintSetOption(SetStatement statement)
		{
			this.KeywordSpace(StringResolver.GetString(-322478693));
			SetType setType = statement.GetSetKind();
			switch (setType)
			{
				// All listed options share the single on/off value in VariableDesignator, which is
				// written once after the whole list.
				case SetType.OnOffItems:
					this.PrintCommaSeparatedList<SetOnOffOption>(statement.Items, this.PrintSetOnOffStatement, false);
					this.Space();
					this.PrintOnOffOption(statement.VariableDesignator);
					return;
				// The table comes from Body and the on/off value from Target; here the space comes
				// after the value rather than before it.
				case SetType.IdentityInsert:
					this.KeywordSpace(StringResolver.GetString(-322478703));
					this.PrintNode(statement.Body);
					this.PrintOnOffOption(statement.Target);
					this.Space();
					return;
				// Writes the variable and the assignment operator, then either cursor options from
				// SecondOperand, which take precedence, or the expression in AnsiNullsOption.
				case SetType.LocalVarOperation:
					this.PrintIdentifier(statement.LanguageLiteral);
					this.PrintAssignmentOperator(statement.GetAssignmentKind());
					if (statement.SecondOperand != null)
					{
						this.PrintCursorOptions(statement.SecondOperand);
						return;
					}
					this.PrintNode(statement.AnsiNullsOption);
					return;
				// Writes the variable, PrintLiteralToken, the property name from Literal, Eq and
				// the value.
				case SetType.LocalVarPropertyAssignment:
					this.PrintIdentifier(statement.LanguageLiteral);
					this.PrintLiteralToken();
					this.PrintIdentifier(statement.Literal);
					this.Eq();
					this.PrintNode(statement.AnsiNullsOption);
					return;
				// Uses the same prefix as the property case, but writes Options as a flagged
				// argument list instead of an assigned value.
				case SetType.LocalVarMutatorMethod:
					this.PrintIdentifier(statement.LanguageLiteral);
					this.PrintLiteralToken();
					this.PrintIdentifier(statement.Literal);
					this.PrintCommaSeparatedList<SqlExpression>(statement.Options, this.PrintNode, true);
					return;
				// The isolation level must be one of five values; anything else throws after both
				// keywords have been written.
				case SetType.TransactionIsolationLevel:
					this.KeywordSpace(StringResolver.GetString(-322478661));
					switch (statement.GetIsolationLevel())
					{
						case TransactionIsolation.ReadUncommitted:
							this.Keyword(StringResolver.GetString(-322478631));
							return;
						case TransactionIsolation.ReadCommitted:
							this.Keyword(StringResolver.GetString(-322478656));
							return;
						case TransactionIsolation.RepeatableRead:
							this.Keyword(StringResolver.GetString(-322478611));
							return;
						case TransactionIsolation.Snapshot:
							this.Keyword(StringResolver.GetString(-322478825));
							return;
						case TransactionIsolation.Serializable:
							this.Keyword(StringResolver.GetString(-322478842));
							return;
						default:
							throw new ArgumentOutOfRangeException();
					}
				// Several kinds from here on each write one keyword and one node, each read from
				// its own member of the statement; for example, RowCount reads FormatOnlyOption
				// and LockTimeout reads NoCountOption.
				case SetType.RowCount:
					this.KeywordSpace(StringResolver.GetString(-322467498));
					this.PrintNode(statement.FormatOnlyOption);
					return;
				// The format is written with Out from a string chosen per DateFormatType; an
				// undefined value throws with the value and a resolved parameter name.
				case SetType.DateFormat:
					this.KeywordSpace(StringResolver.GetString(-322478795));
					string format;
					switch (statement.GetDateFormat())
					{
						case DateFormatType.Dmy:
							format = StringResolver.GetString(-322478814);
							break;
						case DateFormatType.Dym:
							format = StringResolver.GetString(-322478760);
							break;
						case DateFormatType.Mdy:
							format = StringResolver.GetString(-322478770);
							break;
						case DateFormatType.Myd:
							format = StringResolver.GetString(-322478780);
							break;
						case DateFormatType.Ydm:
							format = StringResolver.GetString(-322478726);
							break;
						case DateFormatType.Ymd:
							format = StringResolver.GetString(-322478736);
							break;
						default:
							throw new ArgumentOutOfRangeException(StringResolver.GetString(-322440471), statement.GetDateFormat(), null);
					}
					this.Out(format);
					return;
				case SetType.DateFirst:
					this.KeywordSpace(StringResolver.GetString(-322478746));
					this.PrintNode(statement.QuotedIdentifierOption);
					return;
				case SetType.ContextInfo:
					this.KeywordSpace(StringResolver.GetString(-322444405));
					this.PrintNode(statement.ArithAbortOption);
					return;
				case SetType.Language:
					this.KeywordSpace(StringResolver.GetString(-322467633));
					this.PrintNode(statement.RowcountOption);
					return;
				case SetType.LockTimeout:
					this.KeywordSpace(StringResolver.GetString(-322478954));
					this.PrintNode(statement.NoCountOption);
					return;
				// The statistics kinds write only their keyword and no value.
				case SetType.StatisticsIo:
					this.KeywordSpace(StringResolver.GetString(-322478971));
					return;
				case SetType.StatisticsTime:
					this.KeywordSpace(StringResolver.GetString(-322478927));
					return;
				case SetType.StatisticsProfile:
					this.KeywordSpace(StringResolver.GetString(-322478885));
					return;
				case SetType.StatisticsXml:
					this.KeywordSpace(StringResolver.GetString(-322478912));
					return;
				// Unlike the other enums, an unrecognized priority writes nothing after the
				// keyword instead of throwing.
				case SetType.DeadlockPriority:
					this.KeywordSpace(StringResolver.GetString(-322478867));
					switch (statement.GetDeadlockPriority())
					{
						case DeadlockPriorityType.Low:
							this.Keyword(StringResolver.GetString(-322479083));
							return;
						case DeadlockPriorityType.Normal:
							this.Keyword(StringResolver.GetString(-322479093));
							return;
						case DeadlockPriorityType.High:
							this.Keyword(StringResolver.GetString(-322479044));
							return;
						default:
							return;
					}
				// An unrecognized SetType throws.
				default:
					throw new ArgumentOutOfRangeException();
			}
		}
	}
}
