/*
 * Turns statement and option nodes into SQL text by appending keywords, identifiers and
 * expressions to one shared output builder. Large statement writers such as the function,
 * procedure, table, index and statistics ones call small helpers for options, data types, column
 * definitions and constraints. Those helpers choose output by switching on enum values read from
 * the nodes, and throw ArgumentOutOfRangeException for values they do not list. Every method
 * shares the builder and the current indent level, so each WriteIndentStart must be matched by a
 * later indent decrease. Keyword text is never written literally here; each keyword comes from
 * StringResolver by an integer key.
 */
using System;
using System.Text;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.Synapse
{
	public partial class StringOutput : BaseStringOutput
	{
	#region Methods

		#region Assembly Methods
		/// <summary>
		/// Chooses the trigger target. The object kind writes the given name. The other two kinds
		/// write a fixed keyword and never read name, so name may be null for them. Any other enum
		/// value throws, passing the resolved argument name and the rejected value.
		/// </summary>
		private void WriteTriggerOn(TriggerOnType triggerOnType, FullyQualifiedNameNode name)
		{
			switch (triggerOnType)
			{
				case TriggerOnType.Object:

					WriteColumnReference(name);
					break;
				case TriggerOnType.Database:
					Keyword(StringResolver.GetString(-322466830));
					break;
				case TriggerOnType.AllServer:
					Keyword(StringResolver.GetString(-322466843));
					break;
				default:
					throw new ArgumentOutOfRangeException(StringResolver.GetString(-322620945), triggerOnType, null);
			}
		}

		/// <summary>
		/// Writes one resolved string with Out instead of a keyword helper. The function and
		/// procedure writers put it between the three identifiers of their first body form.
		/// </summary>
		private void WriteSeparator()
		{
			Out(StringResolver.GetString(-322504098));

		}

		/// <summary>
		/// Writes two keywords and the target name on one line. The alias is optional: when present
		/// it goes on a new line after its own keyword, and without it the output ends at the name.
		/// </summary>
		private void WriteCreateDatabase(StatementBlockNode statement)
		{
			KeywordSpace(StringResolver.GetString(-322467290));
			KeywordSpace(StringResolver.GetString(-322466830));

			WriteColumnReference(statement.Target);

			if (statement.Alias != null)
			{
				NewLine();
				KeywordSpace(StringResolver.GetString(-322479418));
				WriteIdentifier(statement.Alias);
			}
		}

		/// <summary>
		/// The expression is optional. Without one only the keyword is written, with no trailing
		/// space, so the bare statement ends cleanly.
		/// </summary>
		private void WriteReturn(SingleExpressionStatement statement)
		{
			Keyword(StringResolver.GetString(-322476170));

			if (statement.Expression != null)
			{
				Space();
				WriteExpression(statement.Expression);
			}
		}

		/// <summary>
		/// Writes a single keyword; nothing else on the node is read.
		/// </summary>
		private void WriteContinue(PlainStatement statement)
		{
			Keyword(StringResolver.GetString(-322476181));
		}

		/// <summary>
		/// Like WriteContinue, this writes one keyword and ignores the rest of the node.
		/// </summary>
		private void WriteBreak(PlainStatement2 statement)
		{
			Keyword(StringResolver.GetString(-322476390));
		}

		/// <summary>
		/// The condition follows the keyword. WriteStatementBody then lays out the body either as a
		/// block or as an indented single statement.
		/// </summary>
		private void WriteWhile(ConditionalStatement7 statement)
		{
			KeywordSpace(StringResolver.GetString(-322476402));
			WriteExpression(statement.Condition);

			WriteStatementBody(statement.ThenStatement);
		}

		/// <summary>
		/// When the flag is set, a second keyword goes between the leading keyword and the name.
		/// The declare, fetch and close writers use the same key for their flags. With a null body
		/// only the keyword or keywords are written, each followed by a space.
		/// </summary>
		private void WriteDeclareVariable(FlaggedStatement2 statement)
		{
			KeywordSpace(StringResolver.GetString(-322476414));

			if (statement.IsEnabled())
			{
				KeywordSpace(StringResolver.GetString(-322476362));
			}

			if (statement.Body != null)
			{
				WriteIdentifier(statement.Body);
			}
		}

		/// <summary>
		/// When present, Left and Right are both written as identifiers, one right after the other.
		/// This method adds no separator between them.
		/// </summary>
		private void WriteDeclareCursor(ComparisonStatement statement)
		{
			KeywordSpace(StringResolver.GetString(-322476373));

			if (statement.GetNegated())
			{
				KeywordSpace(StringResolver.GetString(-322476362));
			}

			if (statement.Left != null)
			{
				WriteIdentifier(statement.Left);
			}

			if (statement.Right != null)
			{
				WriteIdentifier(statement.Right);
			}
		}

		/// <summary>
		/// Writes an optional direction, an optional flag keyword, the cursor and offset
		/// identifiers, and an optional variable section. Only the absolute and relative directions
		/// read VariableNode, writing it as an expression after their keyword; the other directions
		/// write a keyword only.
		/// </summary>
		private void WriteFetch(FetchStatement statement)
		{
			KeywordSpace(StringResolver.GetString(-322476328));

			// Unspecified skips both the direction and the keyword written after it with spaces on
			// both sides. Any value not listed in the switch throws.
			if (statement.GetFetchMode() != FetchMode.Unspecified)
			{
				switch (statement.GetFetchMode())
				{
					case FetchMode.Next:
						Keyword(StringResolver.GetString(-322476340));
						break;
					case FetchMode.Prior:
						Keyword(StringResolver.GetString(-322476349));
						break;
					case FetchMode.First:
						Keyword(StringResolver.GetString(-322476297));
						break;
					case FetchMode.Last:
						Keyword(StringResolver.GetString(-322476309));
						break;
					case FetchMode.Absolute:
						KeywordSpace(StringResolver.GetString(-322476514));
						WriteExpression(statement.VariableNode);
						break;
					case FetchMode.Relative:
						KeywordSpace(StringResolver.GetString(-322476527));
						WriteExpression(statement.VariableNode);
						break;
					default:
						throw new ArgumentOutOfRangeException();
				}
				KeywordSpaceBoth(StringResolver.GetString(-322466470));

			}

			if (statement.GetIsAbsolute())
			{
				KeywordSpace(StringResolver.GetString(-322476362));
			}

			if (statement.CursorExpression != null)
			{
				WriteIdentifier(statement.CursorExpression);
			}

			if (statement.OffsetExpression != null)
			{
				WriteIdentifier(statement.OffsetExpression);
			}

			// The variable section starts on a new line, with each variable on its own indented
			// line. After the loop, PrintTrimToRememberedPosition cuts back the output that
			// follows the last item, and only then is the indent decreased.
			if (statement.Variables.Any)
			{
				NewLine();

				Keyword(StringResolver.GetString(-322467810));
				WriteIndentStart();
				foreach (var variable in statement.Variables)
				{
					WriteIdentifier(variable);
					PrintOpeningParenthesis();
					NewLine();
				}

				PrintTrimToRememberedPosition();
				DecreaseIndent();
			}
		}

		/// <summary>
		/// Follows the same pattern as the cursor declaration: a keyword, an optional flag keyword,
		/// and then the name when it is set.
		/// </summary>
		private void WriteCloseCursor(NegatableStatement statement)
		{
			KeywordSpace(StringResolver.GetString(-322476544));

			if (statement.GetNegated())
			{
				KeywordSpace(StringResolver.GetString(-322476362));
			}
			if (statement.Body != null)
			{
				WriteIdentifier(statement.Body);
			}
		}

		/// <summary>
		/// Always writes two keywords and then the body. Unlike the declare and close writers, Body
		/// is not checked, so it must be non-null: WriteIdentifier reads Name, and a null name
		/// throws.
		/// </summary>
		private void WriteSet(FlaggedStatement3 statement)
		{
			KeywordSpace(StringResolver.GetString(-322476489));
			KeywordSpace(StringResolver.GetString(-322464871));

			WriteIdentifier(statement.Body);
		}

		/// <summary>
		/// Writes the keyword and then every entry of Statements as a comma-separated expression.
		/// </summary>
		private void WriteDeallocate(StatementList statement)
		{
			KeywordSpace(StringResolver.GetString(-322476502));

			PrintCommaSeparatedList(statement.Statements, WriteExpression);
		}

		/// <summary>
		/// Writes the condition, a space, and the then-branch. With no else branch the method stops
		/// there. Otherwise the else keyword is written right after the trimmed then-branch, and
		/// the else body uses the same layout helper.
		/// </summary>
		private void WriteConditional(IfElseStatement statement)
		{
			KeywordSpace(StringResolver.GetString(-322476450));
			WriteExpression(statement.Condition);
			Space();
			WriteStatementBody(statement.ThenStatement);
			if (statement.ElseStatement == null)
			{
				return;
			}

			Keyword(StringResolver.GetString(-322476457));
			WriteStatementBody(statement.ElseStatement);
		}

		/// <summary>
		/// A block body starts on a new line and is followed by one. Any other statement is wrapped
		/// in one indent level. In both cases trailing whitespace and semicolons are trimmed after
		/// printing, so the branch text ends at the statement itself before the caller writes what
		/// follows, such as an else keyword.
		/// </summary>
		private void WriteStatementBody(Statement statement)
		{
			if (statement is StatementBlock3 block)
			{
				NewLine();
				WriteBlock(block);
				TrimWhiteSpace();
				PrintTrimTrailingSemicolons();
				NewLine();
			}
			else
			{
				WriteIndentStart();
				PrintStatement(statement);
				TrimWhiteSpace();
				PrintTrimTrailingSemicolons();
				WriteIndentEnd();
			}

		}

		/// <summary>
		/// Writes an opening keyword and then each statement inside an indent. Trailing whitespace
		/// is trimmed before WriteIndentEnd, so its newline puts the closing keyword on a fresh
		/// line at the outer level.
		/// </summary>
		private void WriteBlock(StatementBlock3 block)
		{
			Keyword(StringResolver.GetString(-322466479));
			WriteIndentStart();
			foreach (var statement in block.Statements)
			{
				PrintStatement(statement);
			}
			TrimWhiteSpace();
			WriteIndentEnd();
			Keyword(StringResolver.GetString(-322466437));

		}

		/// <summary>
		/// Writes the name and its parameters, the return part, optional options, and then exactly
		/// one body form, tested in this order: the three-identifier form when SetOptions is set,
		/// else a statement block, else a keyword followed by an indented query. Parentheses are
		/// always written, even when Parameters is empty, with each parameter on its own indented
		/// line.
		/// </summary>
		private void WriteCreateFunction(CreateFunctionStatement statement)
		{
			KeywordSpace(StringResolver.GetString(-322468794));
			WriteColumnReference(statement.FunctionName);
			PrintOpenParenthesis();
			WriteIndentStart();
			PrintCommaNewLineSeparatedList(statement.Parameters, PrintVariableAssignment);
			WriteIndentEnd();
			PrintCloseParenthesis();
			NewLine();

			KeywordSpace(StringResolver.GetString(-322476470));

			// ExecuteAs is optional. When present it comes before the return type, followed by a
			// space.
			if (statement.ExecuteAs != null)
			{
				WriteIdentifier(statement.ExecuteAs);
				Space();
			}

			// WriteConstraintClause writes the type name and up to two parenthesized arguments.
			WriteConstraintClause(statement.ReturnType);

			if (statement.ReturnColumns.Any)
			{
				NewLine();
				KeywordSpace(StringResolver.GetString(-322467341));
				PrintCommaSeparatedList(statement.ReturnColumns, WriteFunctionOption);
			}
			NewLine();
			Keyword(StringResolver.GetString(-322467819));
			NewLine();

			// Only SetOptions is tested. WithOptions and AsClause are written with it, so they
			// must be non-null then, because WriteIdentifier reads Name without a check.
			if (statement.SetOptions != null)
			{
				KeywordSpace(StringResolver.GetString(-322471075));
				KeywordSpace(StringResolver.GetString(-322471092));
				WriteIdentifier(statement.SetOptions);
				WriteSeparator();
				WriteIdentifier(statement.WithOptions);
				WriteSeparator();
				WriteIdentifier(statement.AsClause);
			}
			else if (statement.FunctionOptions != null)
			{
				WriteBlock(statement.FunctionOptions);
			}
			else if (statement.Declaration != null)
			{
				Keyword(StringResolver.GetString(-322476170));
				WriteIndentStart();
				PrintPivotClause(statement.Declaration);
				WriteIndentEnd();
			}
		}

		/// <summary>
		/// Has the same layout as WriteCreateFunction but a different leading keyword and different
		/// property names. ReturnType is written in the name position, ReturnDataType is the return
		/// type, and Name, Schema and Options form the three-identifier body.
		/// </summary>
		private void WriteAlterFunction(CreateFunctionStatement2 statement)
		{
			KeywordSpace(StringResolver.GetString(-322476420));
			WriteColumnReference(statement.ReturnType);
			PrintOpenParenthesis();
			WriteIndentStart();
			PrintCommaNewLineSeparatedList(statement.Parameters, PrintVariableAssignment);
			WriteIndentEnd();
			PrintCloseParenthesis();
			NewLine();

			KeywordSpace(StringResolver.GetString(-322476470));

			if (statement.Owner != null)
			{
				WriteIdentifier(statement.Owner);
				Space();
			}

			WriteConstraintClause(statement.ReturnDataType);

			if (statement.ReturnColumns.Any)
			{
				NewLine();
				KeywordSpace(StringResolver.GetString(-322467341));
				PrintCommaSeparatedList(statement.ReturnColumns, WriteFunctionOption);
			}

			NewLine();
			Keyword(StringResolver.GetString(-322467819));
			NewLine();

			// Name alone selects the three-identifier form; Schema and Options must then be
			// non-null.
			if (statement.Name != null)
			{
				KeywordSpace(StringResolver.GetString(-322471075));
				KeywordSpace(StringResolver.GetString(-322471092));
				WriteIdentifier(statement.Name);
				WriteSeparator();
				WriteIdentifier(statement.Schema);
				WriteSeparator();
				WriteIdentifier(statement.Options);
			}
			else if (statement.BodyOptions != null)
			{
				WriteBlock(statement.BodyOptions);
			}
			else if (statement.Scope2 != null)
			{
				Keyword(StringResolver.GetString(-322476170));
				WriteIndentStart();
				PrintPivotClause(statement.Scope2);
				WriteIndentEnd();
			}
		}

		/// <summary>
		/// Writes the name and then, when Parameters is set, a resolved string followed by
		/// Parameters through WriteIntervalLiteral. Parentheses appear only when
		/// ProcedureParameters is non-empty, so, unlike the function writers, a procedure with no
		/// parameters gets none.
		/// </summary>
		private void WriteCreateProcedure(CreateProcedureStatement statement)
		{
			KeywordSpace(StringResolver.GetString(-322467946));

			WriteColumnReference(statement.ProcedureName);

			if (statement.Parameters != null)
			{
				Out(StringResolver.GetString(-322463873));
				WriteIntervalLiteral(statement.Parameters);
			}

			if (statement.ProcedureParameters.Any)
			{
				PrintOpenParenthesis();
				WriteIndentStart();
				PrintCommaNewLineSeparatedList(statement.ProcedureParameters, PrintVariableAssignment);
				WriteIndentEnd();
				PrintCloseParenthesis();
			}


			// Options go on their own line before the keyword that opens the body.
			if (statement.Options != null)
			{
				NewLine();
				WriteProcedureOptions(statement.Options);
			}

			NewLine();
			Keyword(StringResolver.GetString(-322467819));
			NewLine();

			// When WithClause is set, the three-identifier form is written and Statements is
			// skipped entirely. Otherwise every body statement is printed in order, with no block
			// keywords around them.
			if (statement.WithClause != null)
			{
				KeywordSpace(StringResolver.GetString(-322471075));
				KeywordSpace(StringResolver.GetString(-322471092));
				WriteIdentifier(statement.WithClause);
				WriteSeparator();
				WriteIdentifier(statement.ReplicationClause);
				WriteSeparator();
				WriteIdentifier(statement.ExecuteClause);
			}
			else
			{
				foreach (var bodyStatement in statement.Statements)
				{
					PrintStatement(bodyStatement);
				}
			}

		}

		/// <summary>
		/// Writes a keyword and then the options as a comma-separated list, each one dispatched by
		/// WriteProcedureOption.
		/// </summary>
		private void WriteProcedureOptions(OptionListNode2 options)
		{
			KeywordSpace(StringResolver.GetString(-322467341));
			PrintCommaSeparatedList(options.Items, WriteProcedureOption);
		}

		/// <summary>
		/// Mirrors WriteCreateProcedure with a different leading keyword. Header is the name,
		/// Condition is the optional value after the resolved string, Clauses are the parameters,
		/// Body holds the options, and First, Second and Third form the three-identifier body.
		/// </summary>
		private void WriteAlterProcedure(CompoundStatement8 statement)
		{
			KeywordSpace(StringResolver.GetString(-322476439));

			WriteColumnReference(statement.Header);

			if (statement.Condition != null)
			{
				Out(StringResolver.GetString(-322463873));
				WriteIntervalLiteral(statement.Condition);
			}

			if (statement.Clauses.Any)
			{
				PrintOpenParenthesis();
				WriteIndentStart();
				PrintCommaNewLineSeparatedList(statement.Clauses, PrintVariableAssignment);
				WriteIndentEnd();
				PrintCloseParenthesis();
			}


			if (statement.Body != null)
			{
				NewLine();
				WriteProcedureOptions(statement.Body);
			}

			NewLine();
			Keyword(StringResolver.GetString(-322467819));
			NewLine();

			// First alone selects the three-identifier form; Second and Third must then be
			// non-null.
			if (statement.First != null)
			{
				KeywordSpace(StringResolver.GetString(-322471075));
				KeywordSpace(StringResolver.GetString(-322471092));
				WriteIdentifier(statement.First);
				WriteSeparator();
				WriteIdentifier(statement.Second);
				WriteSeparator();
				WriteIdentifier(statement.Third);
			}
			else
			{
				foreach (var bodyStatement in statement.Statements)
				{
					PrintStatement(bodyStatement);
				}
			}
		}

		/// <summary>
		/// Maps each option kind to a keyword. Only the execute-as kind has a payload, which is
		/// passed to WriteExecuteAs. Unknown kinds throw.
		/// </summary>
		private void WriteProcedureOption(ProcedureOptionNode option)
		{
			switch (option.GetProcedureOption())
			{
				case ProcedureOptionType.ExecuteAs:
					WriteExecuteAs(option.Options);
					break;
				case ProcedureOptionType.Encryption:
					Keyword(StringResolver.GetString(-322466588));
					break;
				case ProcedureOptionType.Recompile:
					Keyword(StringResolver.GetString(-322479725));
					break;
				case ProcedureOptionType.SchemaBinding:
					Keyword(StringResolver.GetString(-322466568));
					break;
				case ProcedureOptionType.NativeCompilation:
					Keyword(StringResolver.GetString(-322479741));
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// The encryption and schema-binding keys match those in the procedure and trigger option
		/// writers, so these options render the same in all three.
		/// </summary>
		private void WriteFunctionOption(FunctionOptionsNode option)
		{
			switch (option.GetOption())
			{
				case FunctionOptionType.Encryption:
					Keyword(StringResolver.GetString(-322466588));
					break;
				case FunctionOptionType.SchemaBinding:
					Keyword(StringResolver.GetString(-322466568));
					break;
				case FunctionOptionType.ReturnsNullOnNullInput:
					Keyword(StringResolver.GetString(-322479704));
					break;
				case FunctionOptionType.CalledOnNullInput:
					Keyword(StringResolver.GetString(-322479671));
					break;
				case FunctionOptionType.ExecuteAs:
					WriteExecuteAs(option.Options);
					break;
				case FunctionOptionType.InlineOn:
					Keyword(StringResolver.GetString(-322479636));
					break;
				case FunctionOptionType.InlineOff:
					Keyword(StringResolver.GetString(-322479844));
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// Trigger options read their execute-as payload from Body rather than Options. The
		/// native-compilation key here differs from the one WriteProcedureOption uses.
		/// </summary>
		private void WriteTriggerOption(TriggerOptions option)
		{
			switch (option.GetTriggerOptionType())
			{
				case TriggerOptionType.Encryption:
					Keyword(StringResolver.GetString(-322466588));
					break;
				case TriggerOptionType.SchemaBinding:
					Keyword(StringResolver.GetString(-322466568));
					break;
				case TriggerOptionType.NativeCompilation:
					Keyword(StringResolver.GetString(-322479859));
					break;
				case TriggerOptionType.ExecuteAs:
					WriteExecuteAs(option.Body);
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// Writes the leading keyword and then one of three fixed principal keywords. The
		/// named-principal kind writes Principal through WriteDateLiteral instead. An unknown kind
		/// throws with only a resolved message.
		/// </summary>
		private void WriteExecuteAs(ExecuteAsClause clause)
		{
			KeywordSpace(StringResolver.GetString(-322479822));

			switch (clause.GetExecuteAsType())
			{
				case ExecuteAsType.Caller:
					Keyword(StringResolver.GetString(-322479837));
					break;
				case ExecuteAsType.Self:
					Keyword(StringResolver.GetString(-322479788));
					break;
				case ExecuteAsType.Owner:
					Keyword(StringResolver.GetString(-322479797));
					break;
				case ExecuteAsType.LiteralName:
					WriteDateLiteral(clause.Principal);
					break;
				default:
					throw new ArgumentOutOfRangeException(StringResolver.GetString(-322620958));
			}
		}

		/// <summary>
		/// Has two layouts. The standard layout writes a parenthesized list of column and index
		/// items followed by optional clauses. The select layout writes only the optional options
		/// list, a keyword and the query held in CollationOption. includeConstraints is passed to
		/// every column definition and decides whether its check, key and foreign-key constraints
		/// are written.
		/// </summary>
		private void WriteCreateTable(CreateTableStatement6 statement, bool includeConstraints)
		{
			KeywordSpace(StringResolver.GetString(-322467290));
			KeywordSpace(StringResolver.GetString(-322534166));

			WriteColumnReferenceWithSpace(statement.TableName);

			switch (statement.GetCreateTableType())
			{
				case CreateTableType.Standard:
					PrintOpenParenthesis();
					WriteIndentStart();
					if (statement.TableItems.Any)
					{
						foreach (var item in statement.TableItems)
						{
							// An item with DefaultValue is written as a column. Otherwise an item
							// with Name is written as an index. An item with neither still gets
							// the separator line.
							if (item.DefaultValue != null)
							{
								WriteColumnDefinition(item.DefaultValue, includeConstraints);
							}
							else if (item.Name != null)
							{
								WriteIndexDefinition(item.Name);
							}

							PrintIndentedLine();
						}
						// The output after the last item is cut back only when the list is
						// non-empty; an empty list yields just the parentheses with the indent
						// lines.
						PrintTrimToRememberedPosition();
					}
					WriteIndentEnd();
					PrintCloseParenthesis();

					// IndexOption and DistributionOption share the same keyword. StorageOption is
					// written in parentheses only together with DistributionOption, so it must be
					// non-null whenever DistributionOption is set.
					if (statement.IndexOption != null)
					{
						NewLine();
						KeywordSpace(StringResolver.GetString(-322467334));
						WriteIdentifier(statement.IndexOption);
					}

					if (statement.DistributionOption != null)
					{
						NewLine();
						KeywordSpace(StringResolver.GetString(-322467334));
						WriteIdentifier(statement.DistributionOption);
						PrintOpenParenthesis();
						WriteIdentifier(statement.StorageOption);
						PrintCloseParenthesis();
					}

					if (statement.LocationOption != null)
					{
						NewLine();
						KeywordSpace(StringResolver.GetString(-322568420));
						WriteIdentifier(statement.LocationOption);
					}

					// The options list comes last, after any location clause.
					if (statement.WithClause != null)
					{
						NewLine();
						WriteTableOptions(statement.WithClause);
					}

					break;
				case CreateTableType.Select:
					NewLine();
					// In the select layout the options list comes before the keyword and query,
					// not after them.
					if (statement.WithClause != null)
					{
						WriteTableOptions(statement.WithClause);
						NewLine();
					}
					Keyword(StringResolver.GetString(-322467819));
					NewLine();
					PrintPivotClause(statement.CollationOption);
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// Writes the keyword and then the options as an indented, comma-separated list in
		/// parentheses.
		/// </summary>
		private void WriteTableOptions(ListNode2 options)
		{
			Keyword(StringResolver.GetString(-322467341));
			PrintOpenParenthesis();
			WriteIndentStart();
			PrintCommaSeparatedList(options.Items, WriteTableOption);
			WriteIndentEnd();
			PrintCloseParenthesis();
		}

		/// <summary>
		/// Each kind reads a different property: First for clustering, Second for distribution and
		/// Third for partition. The other two properties are not read.
		/// </summary>
		private void WriteTableOption(TableOptionsNode2 option)
		{
			switch (option.GetTableOptionType())
			{
				case TableOptionType.Clustering:
					WriteClusteringOption(option.First);
					break;
				case TableOptionType.Distribution:
					WriteDistributionOption(option.Second);
					break;
				case TableOptionType.Partition:
					WritePartitionOption(option.Third);
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// Two kinds write a keyword followed by a list, which is passed with true as the third
		/// argument. The columnstore and heap kinds write a bare keyword.
		/// </summary>
		private void WriteClusteringOption(ClusteringOptionsNode option)
		{
			switch (option.GetClusteringType())
			{
				case ClusteringTableOptionType.ClusteredIndex:
					Keyword(StringResolver.GetString(-322568391));
					PrintCommaSeparatedList(option.Options, PrintConstraintEntry, true);
					break;
				case ClusteringTableOptionType.ColumnsIndexOrder:
					Keyword(StringResolver.GetString(-322568413));
					PrintCommaSeparatedList(option.Columns, WriteIdentifier, true);
					break;
				case ClusteringTableOptionType.ColumnstoreIndex:
					Keyword(StringResolver.GetString(-322568379));
					break;
				case ClusteringTableOptionType.Heap:
					Keyword(StringResolver.GetString(-322568339));
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// Writes the option keyword and Eq, then the kind. Only the hash kind writes a target,
		/// inside parentheses.
		/// </summary>
		private void WriteDistributionOption(DistributionNode2 option)
		{
			Keyword(StringResolver.GetString(-322568559));
			Eq();
			switch (option.GetDistributionType())
			{
				case DistributionTableOptionType.Hash:
					Keyword(StringResolver.GetString(-322483817));
					PrintOpenParenthesis();
					WriteIdentifier(option.DistributionTarget);
					PrintCloseParenthesis();
					break;
				case DistributionTableOptionType.Replicate:
					Keyword(StringResolver.GetString(-322438356));
					break;
				case DistributionTableOptionType.RoundRobin:
					Keyword(StringResolver.GetString(-322568516));
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// Writes a keyword and a newline, then in parentheses: the boundary, a keyword spaced on
		/// both sides, a left or right keyword, a newline, the values keyword with its list, and a
		/// newline before the close. A range type other than left or right throws after the
		/// boundary is already in the builder, leaving partial output.
		/// </summary>
		private void WritePartitionOption(PartitionRangeNode2 option)
		{
			Keyword(StringResolver.GetString(-322481475));
			NewLine();
			PrintOpenParenthesis();
			WriteIdentifier(option.Boundary);
			KeywordSpaceBoth(StringResolver.GetString(-322481347));

			switch (option.GetRangeType())
			{
				case PartitionRangeType.Left:
					KeywordSpace(StringResolver.GetString(-322439062));
					break;
				case PartitionRangeType.Right:
					KeywordSpace(StringResolver.GetString(-322439126));
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}

			NewLine();
			Keyword(StringResolver.GetString(-322568534));
			PrintCommaSeparatedList(option.Values, WriteExpression, true);
			NewLine();
			PrintCloseParenthesis();
		}

		/// <summary>
		/// Pairs an indent increase with a newline, so the next text starts on a fresh line at the
		/// deeper level. WriteIndentEnd is the matching decrease-then-newline.
		/// </summary>
		private void WriteIndentStart()
		{
			IncreaseIndent();
			NewLine();
		}

		private void WriteIndentEnd()
		{
			DecreaseIndent();
			NewLine();
		}

		/// <summary>
		/// Decreases the indent without a newline and drops one trailing tab, so the next text
		/// continues on the current line. Only one tab is removed. The builder must not be empty,
		/// because reading its last character would throw.
		/// </summary>
		private void WriteTrimmedIndentEnd()
		{
			DecreaseIndent();

			var builder = Builder;
			if (builder[builder.Length - 1] == '\t')
			{
				Builder.Length = Builder.Length - 1;
			}
		}

		/// <summary>
		/// Writes an optional leading clause, a keyword and an optional top clause. An indented
		/// section follows with the target, hints, columns, key clauses, value rows or a query, an
		/// execute part and an output flag. The indent is decreased before the optional trailing
		/// for and option clauses.
		/// </summary>
		private void WriteCreateIndex(InsertStatement statement)
		{
			if (statement.Target != null)
			{
				PrintWithClause(statement.Target);
			}

			KeywordSpace(StringResolver.GetString(-322466924));

			if (statement.Source != null)
			{
				PrintTopClause(statement.Source);
			}

			IncreaseIndent();
			NewLine();

			KeywordSpace(StringResolver.GetString(-322467810));

			WriteColumnReferenceWithSpace(statement.TableName);

			if (statement.Return != null)
			{
				WriteOnClause(statement.Return);
			}

			if (statement.Columns.Any)
			{
				PrintCommaSeparatedList(statement.Columns, WriteColumnReference, true);
			}

			if (statement.Select != null)
			{
				NewLine();
				WriteKeyClauses(statement.Select);
			}
			NewLine();

			// Each row is followed by PrintIndentedLine. After the loop,
			// PrintTrimToRememberedPosition cuts back the output after the last row.
			if (statement.Values.Any)
			{
				KeywordSpace(StringResolver.GetString(-322466935));

				foreach (var row in statement.Values)
				{
					WriteValuesRow(row);
					PrintIndentedLine();
				}

				PrintTrimToRememberedPosition();
			}

			if (statement.Top != null)
			{
				PrintPivotClause(statement.Top);
			}

			if (statement.Where != null)
			{
				PrintExecuteStatement(statement.Where);
			}

			// The flag writes two keywords and no expression.
			if (statement.GetHasOutput())
			{
				KeywordSpace(StringResolver.GetString(-322476199));
				Keyword(StringResolver.GetString(-322466935));
			}

			// Balances the IncreaseIndent above. No newline is written here, so the change only
			// affects lines started later.
			DecreaseIndent();
			if (statement.Output != null)
			{
				NewLine();
				PrintForClause(statement.Output);
			}

			if (statement.OptionClause != null)
			{
				NewLine();
				WriteOptionClause(statement.OptionClause);
			}

		}

		/// <summary>
		/// Writes a keyword and then the hints as a comma-separated list through
		/// PrintTableHintLimited.
		/// </summary>
		private void WriteOnClause(ElementListNode clause)
		{
			KeywordSpace(StringResolver.GetString(-322467341));
			PrintCommaSeparatedList(clause.Items, PrintTableHintLimited, true);
		}

		private void WriteExpressionList(OwnedItemsNode list)
		{
			PrintCommaSeparatedList(list.GetItems(), WriteExpression, true);
		}

		/// <summary>
		/// A BracketedIdentifier2 gets the two resolved strings around Name; any other SimpleName
		/// is written as Name alone. A null name throws, because Name is read in both cases.
		/// </summary>
		private void WriteIdentifier(SimpleName name)
		{
			Out(name is BracketedIdentifier2 ? StringResolver.GetString(-322562363) + name.Name + StringResolver.GetString(-322562307) : name.Name);
		}

		private void WriteIdentifierSpaced(SimpleName name)
		{
			WriteIdentifier(name);
			Space();
		}

		/// <summary>
		/// Writes an optional leading clause, a keyword, an optional top clause with a space, and a
		/// second keyword. Next comes either the rowset function or the target name; OutputClause
		/// wins when both are set. The optional clauses follow in a fixed order, each on a new
		/// line: hints, key clauses, order by, output, for, and option.
		/// </summary>
		private void WriteCreateStatistics(DeleteStatement statement)
		{
			if (statement.Target != null)
			{
				PrintWithClause(statement.Target);
			}

			KeywordSpace(StringResolver.GetString(-322466860));

			if (statement.WithClause != null)
			{
				PrintTopClause(statement.WithClause);
				Space();
			}

			KeywordSpace(StringResolver.GetString(-322466470));

			if (statement.OutputClause != null)
			{
				PrintRowsetFunction(statement.OutputClause);
			}
			else
			{
				WriteColumnReferenceWithSpace(statement.FromClause);
			}

			if (statement.WhereClause != null)
			{
				NewLine();
				WriteOnClause(statement.WhereClause);
			}

			if (statement.WhereCurrentOf != null)
			{
				NewLine();
				WriteKeyClauses(statement.WhereCurrentOf);
			}

			if (statement.OutputIntoClause != null)
			{
				NewLine();
				PrintOrderByClause(statement.OutputIntoClause);
			}

			if (statement.ReturningClause != null)
			{
				NewLine();
				PrintOutputClause(statement.ReturningClause);
			}

			if (statement.TableHints != null)
			{
				NewLine();
				PrintForClause(statement.TableHints);
			}

			if (statement.QueryOptions != null)
			{
				NewLine();
				WriteOptionClause(statement.QueryOptions);
			}
		}

		/// <summary>
		/// hasLead is true when Lead, Tail or a non-empty SecondItems exists. In that case a
		/// keyword section with FirstItems is written, then a second keyword and an indented
		/// target. Lead takes precedence over Tail. SecondItems follows after a space, and
		/// WriteTrimmedIndentEnd ends the section without a newline.
		/// </summary>
		private void WriteKeyClauses(MultiListNode node)
		{
			var hasLead = node.Lead != null || node.Tail != null || node.SecondItems.Any;

			if (hasLead == true)
			{
				Keyword(StringResolver.GetString(-322479758));

				WriteIndentStart();
				PrintCommaSeparatedList(node.FirstItems, WriteColumnDefinition);
				WriteIndentEnd();

				Keyword(StringResolver.GetString(-322467810));

				WriteIndentStart();

				if (node.Lead != null)
				{
					WriteIdentifier(node.Lead);
				}
				else if (node.Tail != null)
				{
					WriteColumnReference(node.Tail);
				}

				if (node.SecondItems.Any)
				{
					Space();
					PrintCommaSeparatedList(node.SecondItems, WriteIdentifier, true);
				}

				WriteTrimmedIndentEnd();
			}

			// Otherwise, when FirstItems is non-empty, a keyword section with the items follows.
			if (hasLead == false && node.FirstItems.Any)
			{
				Keyword(StringResolver.GetString(-322479758));
				WriteIndentStart();
				PrintCommaSeparatedList(node.FirstItems, WriteColumnDefinition);
				WriteTrimmedIndentEnd();
			}
		}

		/// <summary>
		/// With Target set, writes the name and the cursor options from Value. Otherwise writes
		/// each declaration followed by ListCommaSpace and trims after the last one. When Target is
		/// null and Declarations is empty, only the keyword is written.
		/// </summary>
		private void WriteColumnSortList(DeclareVariableStatement statement)
		{
			KeywordSpace(StringResolver.GetString(-322479769));

			if (statement.Target != null)
			{
				WriteIdentifierSpaced(statement.Target);
				WriteCursorOptions(statement.Value);
			}
			else if (statement.Declarations.Count > 0)
			{
				foreach (var declaration in statement.Declarations)
				{
					WriteColumnSortItem(declaration);
					ListCommaSpace();
				}
				PrintTrimToRememberedPosition();
			}
		}

		/// <summary>
		/// Writes optional scope and sensitivity keywords and a fixed keyword, then the cursor-type
		/// and update-mode keywords. A keyword follows, with the query from Name on an indented
		/// line. The Default cursor type and the Unknown update mode write nothing; any other
		/// unlisted value throws.
		/// </summary>
		private void WriteCursorOptions(StatementBlock6 cursor)
		{
			if (cursor.GetLocal())
			{
				KeywordSpace(StringResolver.GetString(-322479975));
			}

			KeywordSpace(StringResolver.GetString(-322554283));

			if (cursor.GetInsensitive())
			{
				KeywordSpace(StringResolver.GetString(-322479993));
			}

			if (cursor.GetGlobal() == false)
			{
				KeywordSpace(StringResolver.GetString(-322479941));
			}

			switch (cursor.GetCursorType())
			{
				case CursorType.Static:
					KeywordSpace(StringResolver.GetString(-322479956));
					break;
				case CursorType.Keyset:
					KeywordSpace(StringResolver.GetString(-322479967));
					break;
				case CursorType.Dynamic:
					KeywordSpace(StringResolver.GetString(-322479918));
					break;
				case CursorType.FastForward:
					KeywordSpace(StringResolver.GetString(-322479932));
					break;
				case CursorType.Default:
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}

			switch (cursor.GetUpdateMode())
			{
				case CursorUpdateMode.ReadOnly:
					KeywordSpace(StringResolver.GetString(-322479885));
					break;
				case CursorUpdateMode.ScrollLocks:
					KeywordSpace(StringResolver.GetString(-322479901));
					break;
				case CursorUpdateMode.Optimistic:
					KeywordSpace(StringResolver.GetString(-322480114));
					break;
				case CursorUpdateMode.Unknown:
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}

			if (cursor.GetForwardOnly())
			{
				KeywordSpace(StringResolver.GetString(-322480065));

			}

			Keyword(StringResolver.GetString(-322467031));
			WriteIndentStart();
			PrintPivotClause(cursor.Name);
			// Only the indent is decreased here, with no newline. The query text ends where it
			// stopped, and the optional scroll clause starts its own line through NewLine.
			DecreaseIndent();

			if (cursor.GetScrollable())
			{
				NewLine();
				KeywordSpace(StringResolver.GetString(-322480086));
				PrintCommaSeparatedList(cursor.Items, WriteIdentifier);
			}
		}

		/// <summary>
		/// Writes the name, the type and, when Value is set, a space, a keyword and the expression.
		/// Without a value the output ends right after the type.
		/// </summary>
		private void WriteColumnSortItem(DeclaredTypeNode declaration)
		{
			WriteIdentifierSpaced(declaration.Identifier);
			WriteConstraintClause(declaration.DataType);

			if (declaration.Value != null)
			{
				Space();
				KeywordSpace(StringResolver.GetString(-322463881));
				WriteExpression(declaration.Value);
			}
		}

		/// <summary>
		/// Writes the type name as a keyword. FirstChild alone gives one parenthesized argument;
		/// FirstChild and SecondChild give two, joined by Comma. SecondChild is ignored when
		/// FirstChild is null. For example, FirstChild 10 and SecondChild 2 are written as the name
		/// followed by 10 and 2 inside parentheses, with Comma's output between them.
		/// </summary>
		internal void WriteConstraintClause(DataTypeReference dataType)
		{
			Keyword(dataType.GetTypeName());

			if (dataType.FirstChild != null)
			{
				PrintOpenParenthesis();
				WriteIntervalLiteral(dataType.FirstChild);

				if (dataType.SecondChild != null)
				{
					Comma();
					WriteIntervalLiteral(dataType.SecondChild);

				}

				PrintCloseParenthesis();
			}
		}

		/// <summary>
		/// Each part is optional: a keyword with the name, a flag keyword spaced on both sides, and
		/// a list of constraint entries. The name keyword is the same one WriteIndexDefinition
		/// writes before its name.
		/// </summary>
		private void WriteIdentityClause(FlaggedNode node)
		{
			if (node.Name != null)
			{
				KeywordSpace(StringResolver.GetString(-322480042));
				WriteColumnReference(node.Name);
			}

			if (node.IsFlagged())
			{
				KeywordSpaceBoth(StringResolver.GetString(-322480054));
			}

			if (node.Options.Count > 0)
			{
				this.PrintCommaSeparatedList(node.Options, PrintConstraintEntry, true);
			}
		}

		/// <summary>
		/// Key-column kinds and the spatial kind list KeyColumns through PrintConstraintEntry. The
		/// two columnstore kinds list IncludeColumns as identifiers. Clustered columnstore and
		/// nonclustered hash write no columns. An index type not listed here writes nothing and
		/// throws nothing.
		/// </summary>
		private void WriteIndexDefinition(TableIndexDefinition index)
		{
			if (index.IdentifierName != null)
			{
				KeywordSpace(StringResolver.GetString(-322480042));
				WriteColumnReference(index.IdentifierName);
				Space();
			}

			switch (index.GetIndexType())
			{
				case IndexType.Standard:
				case IndexType.Unique:
				case IndexType.Clustered:
				case IndexType.NonClustered:
					PrintCommaSeparatedList(index.KeyColumns, PrintConstraintEntry, true);
					break;
				case IndexType.Columnstore:
				case IndexType.NonClusteredColumnstore:
					PrintCommaSeparatedList(index.IncludeColumns, WriteIdentifier, true);
					break;
				case IndexType.ClusteredColumnstore:
				case IndexType.NonClusteredHash:
					break;
				case IndexType.Spatial:
					PrintCommaSeparatedList(index.KeyColumns, PrintConstraintEntry, true);
					break;
			}
		}

		/// <summary>
		/// Each option writes its keyword, Eq and its value, and each kind reads its own property
		/// of IndexDefinition. Those property names do not match the option names, so the per-case
		/// mapping is what must be kept when editing. Data and XML compression can add a keyword
		/// followed by a list of partition entries.
		/// </summary>
		private void WriteIndexOption(IndexDefinition option)
		{
			switch (option.GetOptionType())
			{
				case IndexOptionType.PadIndex:
					Keyword(StringResolver.GetString(-322480006));
					Eq();
					PrintOnOffOption(option.Compression);
					break;
				case IndexOptionType.IgnoreDupKey:
					Keyword(StringResolver.GetString(-322480022));
					Eq();
					PrintOnOffOption(option.Filegroup);
					break;

				case IndexOptionType.AllowRowLocks:
					Keyword(StringResolver.GetString(-322479209));
					Eq();
					PrintOnOffOption(option.Partition);
					break;

				case IndexOptionType.AllowPageLocks:
					Keyword(StringResolver.GetString(-322479231));
					Eq();
					PrintOnOffOption(option.PrimaryKey);
					break;
				case IndexOptionType.SortInTempDB:
					Keyword(StringResolver.GetString(-322479192));
					Eq();
					PrintOnOffOption(option.Sort);
					break;
				case IndexOptionType.StatisticsNoRecompute:
					Keyword(StringResolver.GetString(-322479147));
					Eq();
					PrintOnOffOption(option.Padding);
					break;
				case IndexOptionType.StatisticsIncremental:
					Keyword(StringResolver.GetString(-322479114));
					Eq();
					PrintOnOffOption(option.Fillfactor);
					break;
				// Compression delay is the only option whose value is written as an expression
				// rather than through PrintOnOffOption.
				case IndexOptionType.CompressionDelay:
					Keyword(StringResolver.GetString(-322479333));
					Eq();
					WriteExpression(option.Table);
					break;
				case IndexOptionType.DataCompression:
					Keyword(StringResolver.GetString(-322479357));
					Eq();
					WriteDataCompressionType(option.GetCompressionType());
					if (option.Columns.Any)
					{
						KeywordSpace(StringResolver.GetString(-322479318));
						PrintCommaSeparatedList(option.Columns, WriteCompressionPartition, true);
					}

					break;
				case IndexOptionType.OptimizeForSequentialKey:
					Keyword(StringResolver.GetString(-322479274));
					Eq();
					PrintOnOffOption(option.Filestream);

					break;
				case IndexOptionType.XmlCompression:
					Keyword(StringResolver.GetString(-322479243));
					Eq();
					PrintOnOffOption(option.IgnoreDup);
					if (option.IncludeColumns.Any)
					{
						KeywordSpace(StringResolver.GetString(-322479318));
						PrintCommaSeparatedList(option.IncludeColumns, WriteCompressionPartition, true);
					}

					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// Second is written only when it is non-null, separated from First by CommaSpace.
		/// </summary>
		private void WriteCompressionPartition(PairNode11 pair)
		{
			WriteExpression(pair.First);

			if (pair.Second == null)
			{
				return;
			}

			CommaSpace();
			WriteExpression(pair.Second);
		}

		/// <summary>
		/// Resolves one keyword per compression kind and writes it with Out rather than Keyword. An
		/// unknown value throws with the resolved argument name and the value.
		/// </summary>
		private void WriteDataCompressionType(DataCompressionType compressionType)
		{
			string keyword;
			switch (compressionType)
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
					throw new ArgumentOutOfRangeException(StringResolver.GetString(-322621159), compressionType, null);
			}

			Out(keyword);
		}

		/// <summary>
		/// Writes the name, then either the data type or, when DataType is null, a keyword and the
		/// Collation expression. After that come the optional computed identifier, the Extra
		/// clause, a row-end keyword, the identity clause and finally the constraint options.
		/// </summary>
		private void WriteColumnDefinition(ColumnDefinitionNode2 column, bool includeConstraints)
		{
			WriteIdentifierSpaced(column.Name);

			if (column.DataType != null)
			{
				WriteConstraintClause(column.DataType);
			}
			else
			{
				KeywordSpace(StringResolver.GetString(-322467819));
				WriteExpression(column.Collation);
			}


			if (column.ComputedExpression != null)
			{
				Space();
				KeywordSpace(StringResolver.GetString(-322479418));
				WriteIdentifier(column.ComputedExpression);
			}

			if (column.Extra != null)
			{
				Space();
				KeywordSpace(StringResolver.GetString(-322443997));

				// The increment (UpperBound) is written only together with a seed (LowerBound).
				// For example, seed 1 and increment 1 give the keyword and then 1 and 1 in
				// parentheses, separated by CommaSpace. A seed alone gives one value, and with no
				// seed only the keyword is written.
				if (column.Extra.LowerBound != null)
				{
					PrintOpenParenthesis();

					WriteExpression(column.Extra.LowerBound);

					if (column.Extra.UpperBound != null)
					{
						CommaSpace();
						WriteExpression(column.Extra.UpperBound);
					}

					PrintCloseParenthesis();
				}
			}

			if (column.GetIsRowEnd())
			{
				Space();
				Keyword(StringResolver.GetString(-322479368));
			}

			if (column.Constraints != null)
			{
				Space();
				WriteIdentityClause(column.Constraints);
			}

			// Options are written inside an indented section. When includeConstraints is false,
			// check, foreign-key, primary-key and unique constraints are skipped, and only the
			// remaining ones reach WriteDefaultConstraint.
			if (column.Options?.Count > 0)
			{
				WriteIndentStart();

				var needsNewLine = false;
				foreach (var constraint in column.Options)
				{
					if (!includeConstraints && constraint.GetConstraintType() is ColumnConstraintType.Check or ColumnConstraintType.ForeignKey
					              or ColumnConstraintType.PrimaryKey or ColumnConstraintType.UniqueKey)
					{
						continue;
					}

					WriteDefaultConstraint(constraint);
					PrintSpaceAfterTrim();
					needsNewLine = true;
				}
				// needsNewLine records whether any constraint was written. Only then is the output
				// cut back to the remembered position; the indent is decreased in every case.
				if (needsNewLine)
				{
					PrintTrimToRememberedPosition();
				}
				DecreaseIndent();
			}
		}

		/// <summary>
		/// When Expression is set, writes a named prefix: a trim, a space, a keyword and the name.
		/// It then trims again and adds one space. Only the Default type is handled, by writing
		/// Reference through PrintReferencedTable. Any other type throws after the prefix and space
		/// are already in the builder.
		/// </summary>
		internal virtual void WriteDefaultConstraint(ColumnConstraintNode constraint)
		{
			if (constraint.Expression != null)
			{
				this.TrimWhiteSpace();
				
				Space();
				KeywordSpace(StringResolver.GetString(-322476261));
				WriteColumnReference(constraint.Expression);
			}

			this.TrimWhiteSpace();
			Space();

			if (constraint.GetConstraintType() == ColumnConstraintType.Default)
			{
				PrintReferencedTable(constraint.Reference);
			}
			else
			{
				throw new ArgumentOutOfRangeException();
			}
		}

		#endregion

	#endregion

	}
}
