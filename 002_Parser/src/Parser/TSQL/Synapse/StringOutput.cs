/*
 * Renders statement syntax-tree nodes as SQL text by sending each node type to a writer that emits
 * keywords, identifiers, expressions and lists through the output helpers inherited from
 * BaseStringOutput. PrintStatement is the single entry point: it saves the indentation level, runs
 * the matching writer, restores the level, trims the tail, adds a terminating semicolon for most
 * node types and ends the line. Writers for nested constructs call back into PrintStatement or
 * into smaller writers, so one call can print a whole block. Many keyword texts come from
 * StringResolver.GetString with numeric ids rather than literals, and several ids are shared
 * between writers. Enum values or node types that no branch handles throw
 * ArgumentOutOfRangeException.
 */
#nullable disable
using System;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Util.Extensions;

namespace Parser.TSQL.Synapse
{
    public partial class StringOutput : BaseStringOutput
    {
        /// <summary>
        /// Adds no setup beyond the base constructor, so every instance starts in the state
        /// BaseStringOutput gives it.
        /// </summary>
        public StringOutput()
        {
        }

        /// <summary>
        /// Writes one complete statement: the body from the type-specific writer, then the shared
        /// tail of trimming, optional semicolon and line break. Writers that print nested
        /// statements, such as PrintVariableStatement, call this method again, so each nested
        /// statement gets its own tail.
        /// </summary>
        protected override void PrintStatement(AstNode stmt)
        {
            // The level is captured before any writer runs so it can be put back afterwards.
            // Writers open indentation with WriteIndentStart, and restoring here makes the next
            // statement start at this level whatever the writer left open.
            int level = Level;
            // Pattern cases are tested top to bottom and the first match wins. If a listed node
            // type derives from one listed later, the earlier case takes it, so reordering cases
            // can change which writer runs. A null stmt matches no type pattern and falls to the
            // default branch.
            switch (stmt)
            {
                case SelectStatement selectStatement:
                    PrintPivotClause(selectStatement);
                    break;
                case UpdateStatement2 updateStatement:
                    PrintUpdateStatement(updateStatement);
                    break;
                case InsertStatement insertStatement:
                    WriteCreateIndex(insertStatement);
                    break;
                case DeleteStatement deleteStatement:
                    WriteCreateStatistics(deleteStatement);
                    break;
                case PassThroughStatement:
                    // PassThroughStatement is also exempt from the trailing semicolon below, so
                    // only what this call writes appears for it.
                    PrintKeywordAndSpace();
                    break;
                case ExecuteAsStatement executeAsStatement:
                    // ExecuteAsStatement and CreateSynonymStatement (the latter at the synonym
                    // case further down) both call PrintExecuteStatement. Overload resolution
                    // picks by the static argument type, so they reach different methods.
                    PrintExecuteStatement(executeAsStatement);
                    break;
                case TableActionStatement tableActionStatement:
                    PrintProcedureOption(tableActionStatement);
                    break;
                case WrapperStatementNode wrapperStatement:
                    PrintSetStatement(wrapperStatement);
                    break;
                case DeclareVariableStatement declareVariableStatement:
                    WriteColumnSortList(declareVariableStatement);
                    break;
                case DropIndexStatement dropIndexStatement:
                    PrintCreateRuleStatement(dropIndexStatement);
                    break;
                case CreateTableStatement6 createTableStatement:
                    // The flag passed here is true; PrintRuleBody passes false for the same node
                    // type.
                    WriteCreateTable(createTableStatement, true);
                    break;
                case CreateProcedureStatement createProcedureStatement:
                    WriteCreateProcedure(createProcedureStatement);
                    break;
                case CreateFunctionStatement createFunctionStatement:
                    WriteCreateFunction(createFunctionStatement);
                    break;
                case StatementBlockNode statementBlockNode:
                    WriteCreateDatabase(statementBlockNode);
                    break;
                case CreateTriggerStatement createTriggerStatement:
                    PrintCreateTrigger(createTriggerStatement);
                    break;
                case CreateIndexStatement2 createIndexStatement:
                    PrintCreateIndex(createIndexStatement);
                    break;
                case CreateSynonymStatement createSynonymStatement:
                    // Resolves to the PrintExecuteStatement(CreateSynonymStatement) overload
                    // defined in this file, not the one used for ExecuteAsStatement.
                    PrintExecuteStatement(createSynonymStatement);
                    break;
                case CreateViewStatement3 createViewStatement:
                    PrintCreateViewStatement(createViewStatement);
                    break;
                case AlterTableStatement3 alterTableStatement:
                    WriteUnsupportedStatement(alterTableStatement);
                    break;
                case CompoundStatement8 alterProcedureStatement:
                    WriteAlterProcedure(alterProcedureStatement);
                    break;
                case CreateFunctionStatement2 alterFunctionStatement:
                    WriteAlterFunction(alterFunctionStatement);
                    break;
                case TriggerStatement2 alterTriggerStatement:
                    PrintTriggerStatement(alterTriggerStatement);
                    break;
                case FlaggedStatement5 alterViewStatement:
                    PrintAlterViewStatement(alterViewStatement);
                    break;
                case TwoBranchStatement twoBranchStatement:
                    PrintGoStatement(twoBranchStatement);
                    break;
                case CreateUserTypeStatement createUserStatement:
                    PrintCreateUserStatement(createUserStatement);
                    break;
                case CreateStatementNode createStatementNode:
                    PrintAndClause(createStatementNode);
                    break;
                case StatementBlock3 statementBlock:
                    WriteBlock(statementBlock);
                    break;
                case IfElseStatement ifElseStatement:
                    WriteConditional(ifElseStatement);
                    break;
                case StatementList statementList:
                    WriteDeallocate(statementList);
                    break;
                case NegatableStatement negatableStatement:
                    WriteCloseCursor(negatableStatement);
                    break;
                case FetchStatement fetchStatement:
                    WriteFetch(fetchStatement);
                    break;
                case ComparisonStatement comparisonStatement:
                    WriteDeclareCursor(comparisonStatement);
                    break;
                case FlaggedStatement2 declareVariable:
                    WriteDeclareVariable(declareVariable);
                    break;
                case ConditionalStatement7 whileStatement:
                    WriteWhile(whileStatement);
                    break;
                case PlainStatement2 breakStatement:
                    WriteBreak(breakStatement);
                    break;
                case PlainStatement continueStatement:
                    WriteContinue(continueStatement);
                    break;
                case SingleExpressionStatement returnStatement:
                    WriteReturn(returnStatement);
                    break;
                case RaiseErrorStatement raiseErrorStatement:
                    PrintRaiseError(raiseErrorStatement);
                    break;
                case MergeStatement8 mergeStatement:
                    // MergeStatement8 nodes are written by PrintCreateTriggerBody, which prints
                    // the whole clause sequence for that node.
                    PrintCreateTriggerBody(mergeStatement);
                    break;
                case SingleChildStatement4 singleChildStatement:
                    PrintSingleChildStatement(singleChildStatement);
                    break;
                case ExpressionStatement3 expressionStatement:
                    PrintExpressionStatement(expressionStatement);
                    break;
                case BoolOptionStatement boolOptionStatement:
                    PrintBoolOptionStatement(boolOptionStatement);
                    break;
                case BlockStatement blockStatement:
                    PrintVariableStatement(blockStatement);
                    break;
                case CommitTransaction commitTransaction:
                    PrintCommitTransaction(commitTransaction);
                    break;
                case SingleChildStatement5 baseStatement:
                    PrintBaseStatement(baseStatement);
                    break;
                case PrintStatement printStatement:
                    PrintPrintStatement(printStatement);
                    break;
                case PrivilegeStatement3 privilegeStatement:
                    PrintPrivilegeStatement3(privilegeStatement);
                    break;
                case GrantStatement3 grantStatement:
                    PrintGrantStatement(grantStatement);
                    break;
                case PrivilegeStatement2 denyStatement:
                    PrintPrivilegeStatement(denyStatement);
                    break;
                case FlaggedStatement4 flaggedStatement:
                    PrintFlaggedStatement(flaggedStatement);
                    break;
                case CheckpointStatement checkpointStatement:
                    PrintWaitStatement(checkpointStatement);
                    break;
                case EmptyStatementNode emptyStatementNode:
                    // EmptyStatementNode is a different type from EmptyStatement below; this one
                    // prints a keyword and then gets the usual semicolon.
                    PrintExecutionStatement(emptyStatementNode);
                    break;
                case WaitForStatement waitForStatement:
                    PrintWaitForStatement(waitForStatement);
                    break;
                case FlaggedStatement3 setStatement:
                    WriteSet(setStatement);
                    break;
                case CompoundStatement2 truncateStatement:
                    PrintTruncateStatement(truncateStatement);
                    break;
                case EmptyStatement:
                    // The writer prints nothing, so an EmptyStatement still produces a ';' and a
                    // line break from the shared tail.
                    PrintUnrecognizedStatement();
                    break;
                case TriggerStatement4 createTriggerOn:
                    PrintCreateTriggerOn(createTriggerOn);
                    break;
                case TriggerStatement disableTriggerOn:
                    PrintDisableTriggerOn(disableTriggerOn);
                    break;
                case DbccStatement2 dbccStatement:
                    PrintReceiveStatement(dbccStatement);
                    break;
                case ContainerStatement useDatabase:
                    PrintUseDatabase(useDatabase);
                    break;
                case TableDefinitionStatement2 statisticsStatement:
                    PrintStatisticsStatement(statisticsStatement);
                    break;
                case DelimitedStatement throwStatement:
                    PrintThreeValueClause(throwStatement);
                    break;
                case DropStatement dropStatement:
                    PrintSecurityTargets(dropStatement);
                    break;
                case NamePairNode namePairNode:
                    PrintTextBlock(namePairNode);
                    break;
                default:
                    // For a null stmt the conditional access yields null, and string concatenation
                    // treats it as empty, so the message is only the prefix.
                    throw new ArgumentOutOfRangeException("Unexpected statement " + stmt?.ToString());
            }

            // Puts indentation back to the value saved on entry. For a nested call from
            // PrintVariableStatement that is the indented level of the block, not the outer one.
            SetIndentLevel(level);
            TrimWhiteSpace();
            // EmptyStatement writes nothing itself, so the trailing-semicolon trim is skipped for
            // it and only the whitespace trim above applies.
            if (stmt is not EmptyStatement)
                PrintTrimTrailingSemicolons();
            // These node types end without a semicolon. Because 'is not' is a type test,
            // subclasses of any listed type also skip it. Example: a NamePairNode ends with ')'
            // and then only the line break.
            if (stmt is not PassThroughStatement && stmt is not PlainStatement2 && stmt is not PlainStatement && stmt is not SingleExpressionStatement && stmt is not SingleChildStatement4 && stmt is not NamePairNode)
                Out(";");
            NewLine();
        }

        /// <summary>
        /// Emits a fixed '--pseudo' marker line, an optional right name, and the left name as a
        /// tab-indented block closed by ')'.
        /// </summary>
        private void PrintTextBlock(NamePairNode namePairNode)
        {
            Out("--pseudo PRINT VIEW OR CREATE SPEC VIEW OR CREATE CONTINUOUS ETL ");
            // A right name that is null, empty or whitespace adds nothing. Otherwise it follows a
            // resolved prefix with surrounding whitespace trimmed.
            if (!string.IsNullOrWhiteSpace(namePairNode.GetRightName()))
            {
                Out(StringResolver.GetString(-322508289) + namePairNode.GetRightName().Trim());
            }
            // After the resolved substitution, carriage returns become line feeds before
            // splitting, and empty pieces are kept. Example: "a\r\nb", if the substitution leaves
            // it unchanged, becomes "a\n\nb" and splits into "a", "" and "b". That gives three
            // tab-prefixed lines, the middle one holding only the tab.
            foreach (var cluster in namePairNode.GetLeftName().Replace(StringResolver.GetString(-322508300), StringResolver.GetString(-322508307)).Replace('\r', '\n').Split('\n', StringSplitOptions.None))
            {
                NewLine();
                Out("\t" + cluster);
            }
            NewLine();
            Out(")");
        }

        /// <summary>
        /// Same writer as the CreateTableStatement6 case in PrintStatement, but with the second
        /// argument false. Being internal, it can be reached without going through PrintStatement
        /// and its semicolon tail.
        /// </summary>
        internal void PrintRuleBody(CreateTableStatement6 createTableStatement)
        {
            WriteCreateTable(createTableStatement, false);
        }

        /// <summary>
        /// Writes a resolved keyword, an optional IF EXISTS and the DropTargets as comma-separated
        /// column references.
        /// </summary>
        private void PrintSecurityTargets(DropStatement dropStatement)
        {
            KeywordSpace(StringResolver.GetString(-322464221));
            if (dropStatement.IsIfExists())
            {
                KeywordSpace("IF EXISTS");
            }
            PrintCommaSeparatedList<FullyQualifiedNameNode>(dropStatement.DropTargets, WriteColumnReference, false);
        }

        /// <summary>
        /// A THROW with no Open expression is written as the bare keyword. When Open is set, Body
        /// and Close are written without null checks, so all three must be present. Example: Open
        /// 50000, Body 'msg' and Close 1 print as THROW 50000, 'msg', 1.
        /// </summary>
        private void PrintThreeValueClause(DelimitedStatement throwStatement)
        {
            Keyword("THROW");
            if (throwStatement.Open == null)
            {
                return;
            }
            Space();
            WriteExpression(throwStatement.Open);
            CommaSpace();
            WriteExpression(throwStatement.Body);
            CommaSpace();
            WriteExpression(throwStatement.Close);
        }

        /// <summary>
        /// Order is keyword, TableName, ON, TableOptions, column list, then an optional
        /// TableComment line and an optional options line. The options line appears only when
        /// Indexes has at least one element.
        /// </summary>
        private void PrintStatisticsStatement(TableDefinitionStatement2 statisticsStatement)
        {
            KeywordSpace(StringResolver.GetString(-322467374));
            WriteIdentifier(statisticsStatement.TableName);
            KeywordSpaceBoth("ON");
            WriteColumnReference(statisticsStatement.TableOptions);
            Space();
            PrintCommaSeparatedList<SimpleName>(statisticsStatement.Columns, WriteIdentifier, true);
            if (statisticsStatement.TableComment != null)
            {
                NewLine();
                PrintOutputClause(statisticsStatement.TableComment);
            }
            if (statisticsStatement.Indexes.Any)
            {
                NewLine();
                // Id -322467341 is the same resolved keyword used before option lists in
                // PrintWithOptions, PrintColumnList, PrintRuleEntry and PrintTruncateStatement.
                KeywordSpace(StringResolver.GetString(-322467341));
                PrintCommaSeparatedList<StatisticsNode>(statisticsStatement.Indexes, PrintStatisticsOption, false);
            }
        }

        /// <summary>
        /// Each option type reads a different field of StatisticsNode: Primary for MaxDop, Value
        /// for PageCount, ExtraValue for RowCount, Secondary for Sample, Extra for StatsStream and
        /// Flag for Incremental.
        /// </summary>
        private void PrintStatisticsOption(StatisticsNode option)
        {
            // PrintContext is a struct local filled field by field. Passing it by ref below needs
            // every field assigned, so any field added to the struct must also be set here.
            PrintContext context;
            context.Clause = option;
            context.Output = this;
            switch (option.GetStatisticsOption())
            {
                case StatisticsOptionType.FullScan:
                    Keyword(StringResolver.GetString(-322467354));
                    // FullScan and Sample are the only options that pass the context on to
                    // PrintHintValue after their own text.
                    PrintHintValue(ref context);
                    break;
                case StatisticsOptionType.Incremental:
                    KeywordSpace(StringResolver.GetString(-322467559));
                    PrintOnOffOption(option.Flag);
                    break;
                case StatisticsOptionType.MaxDop:
                    Keyword(StringResolver.GetString(-322467577));
                    Eq();
                    WriteExpression(option.Primary);
                    break;
                case StatisticsOptionType.NoRecompute:
                    Keyword(StringResolver.GetString(-322467528));
                    break;
                case StatisticsOptionType.PageCount:
                    Keyword(StringResolver.GetString(-322467546));
                    Eq();
                    WriteExpression(option.Value);
                    break;
                case StatisticsOptionType.RowCount:
                    Keyword(StringResolver.GetString(-322467498));
                    Eq();
                    WriteExpression(option.ExtraValue);
                    break;
                case StatisticsOptionType.Sample:
                    // Sample writes the amount first, then a unit keyword chosen by the sample
                    // type, then the hint value. A sample type other than Percent or Rows throws
                    // after the amount has been written.
                    KeywordSpace(StringResolver.GetString(-322467511));
                    WriteExpression(option.Secondary);
                    switch (option.GetSampleType())
                    {
                        case SampleType.Percent:
                            KeywordSpaceBefore(StringResolver.GetString(-322467462));
                            break;
                        case SampleType.Rows:
                            KeywordSpaceBefore(StringResolver.GetString(-322467476));
                            break;
                        default:
                            throw new ArgumentOutOfRangeException();
                    }
                    PrintHintValue(ref context);
                    break;
                case StatisticsOptionType.StatsStream:
                    Keyword(StringResolver.GetString(-322467485));
                    Eq();
                    WriteExpression(option.Extra);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes ON or OFF for the node's setting. Any other value throws, so callers must pass a
        /// node set to one of the two.
        /// </summary>
        private void PrintOnOffOption(OnOffOptionNode onOffOption)
        {
            switch (onOffOption.GetOnOff())
            {
                case OnOffType.On:
                    Keyword("ON");
                    break;
                case OnOffType.Off:
                    Keyword("OFF");
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes a resolved keyword followed by the TargetName reference.
        /// </summary>
        private void PrintUseDatabase(ContainerStatement useDatabase)
        {
            KeywordSpace(StringResolver.GetString(-322467708));
            WriteColumnReference(useDatabase.TargetName);
        }

        /// <summary>
        /// Writes a resolved keyword and a parenthesized argument list: Owner, the IndexColumns,
        /// Filegroup, then optional PartitionScheme and Compression entries, each preceded by a
        /// comma.
        /// </summary>
        private void PrintCreateSequenceStatement(IndexDefinition2 indexDefinition)
        {
            Keyword(StringResolver.GetString(-322467677));
            PrintOpenParenthesis();
            WriteColumnReference(indexDefinition.Owner);
            CommaSpace();
            // The list flag is true only with more than one column. Example: two columns pass true
            // and one column passes false.
            PrintCommaSeparatedList<AssignmentNode2>(indexDefinition.IndexColumns, WriteColumnDefinition, indexDefinition.IndexColumns.Count > 1);
            CommaSpace();
            WriteExpression(indexDefinition.Filegroup);
            if (indexDefinition.PartitionScheme != null)
            {
                CommaSpace();
                // Id -322467633 also precedes the optional second bound in
                // PrintAlterSequenceStatement.
                KeywordSpace(StringResolver.GetString(-322467633));
                WriteExpression(indexDefinition.PartitionScheme);
            }
            if (indexDefinition.Compression != null)
            {
                CommaSpace();
                WriteExpression(indexDefinition.Compression);
            }
            PrintCloseParenthesis();
        }

        /// <summary>
        /// Same argument layout as PrintCreateSequenceStatement, read from TableOptionsNode3:
        /// Table, Items, FirstBound, then the optional SecondBound and ThirdBound entries.
        /// </summary>
        private void PrintAlterSequenceStatement(TableOptionsNode3 tableOptions)
        {
            Keyword(StringResolver.GetString(-322467586));
            PrintOpenParenthesis();
            WriteColumnReference(tableOptions.Table);
            CommaSpace();
            PrintCommaSeparatedList<AssignmentNode2>(tableOptions.Items, WriteColumnDefinition, tableOptions.Items.Count > 1);
            CommaSpace();
            WriteExpression(tableOptions.FirstBound);
            if (tableOptions.SecondBound != null)
            {
                CommaSpace();
                KeywordSpace(StringResolver.GetString(-322467633));
                WriteExpression(tableOptions.SecondBound);
            }
            if (tableOptions.ThirdBound != null)
            {
                CommaSpace();
                WriteExpression(tableOptions.ThirdBound);
            }
            PrintCloseParenthesis();
        }

        /// <summary>
        /// Builds the statement clause by clause. The order is: optional Target before the main
        /// keyword; optional WhenMatched and then Source; optional WhenNotMatched and Subquery;
        /// Predicate as a table source; optional ON with the Alias expression; the Actions; and
        /// finally the optional Filter, Ordering and QueryOption clauses, each on its own line.
        /// </summary>
        private void PrintCreateTriggerBody(MergeStatement8 mergeStatement)
        {
            if (mergeStatement.Target != null)
            {
                PrintWithClause(mergeStatement.Target);
            }
            KeywordSpace(StringResolver.GetString(-322467606));
            if (mergeStatement.WhenMatched != null)
            {
                PrintTopClause(mergeStatement.WhenMatched);
                NewLine();
            }
            KeywordSpace(StringResolver.GetString(-322467810));
            WriteColumnReference(mergeStatement.Source);
            if (mergeStatement.WhenNotMatched != null)
            {
                NewLine();
                PrintWithOptions(mergeStatement.WhenNotMatched);
            }
            if (mergeStatement.Subquery != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467819));
                // Id -322467819 is the same keyword that separates the header from the query in
                // the two view writers.
                WriteIdentifier(mergeStatement.Subquery);
            }
            NewLine();
            KeywordSpace(StringResolver.GetString(-322467830));
            // Predicate is written with PrintTableSource, while the expression after ON below
            // comes from the Alias field.
            PrintTableSource(mergeStatement.Predicate);
            if (mergeStatement.Alias != null)
            {
                NewLine();
                KeywordSpace("ON");
                WriteExpression(mergeStatement.Alias);
            }
            NewLine();
            // Each MergeWhenClause goes on its own line through PrintMergeWhenClause.
            PrintNewLineSeparatedList<MergeWhenClause>(mergeStatement.Actions, PrintMergeWhenClause, false);
            if (mergeStatement.Filter != null)
            {
                NewLine();
                PrintForClause(mergeStatement.Filter);
            }
            if (mergeStatement.Ordering != null)
            {
                NewLine();
                WriteKeyClauses(mergeStatement.Ordering);
            }
            if (mergeStatement.QueryOption != null)
            {
                NewLine();
                WriteOptionClause(mergeStatement.QueryOption);
            }
        }

        /// <summary>
        /// Writes the resolved keyword shared with other option lists, then the table hints with
        /// the list flag true.
        /// </summary>
        private void PrintWithOptions(WithOptions withOptions)
        {
            KeywordSpace(StringResolver.GetString(-322467341));
            PrintCommaSeparatedList<TableHintClause>(withOptions.Elements, PrintTableHint, true);
        }

        /// <summary>
        /// All three branches write the optional condition after id -322467795 and the actions
        /// after id -322467805. Each WriteIndentStart is closed by WriteTrimmedIndentEnd in the
        /// same branch, so indentation is balanced when this returns.
        /// </summary>
        private void PrintMergeWhenClause(MergeWhenClause whenClause)
        {
            switch (whenClause.GetMatchType())
            {
                case MergeMatchType.Matched:
                    Keyword(StringResolver.GetString(-322467778));
                    if (whenClause.ThenAction != null)
                    {
                        // In the Matched branch only the condition is inside its own indentation
                        // block, which closes before the actions keyword.
                        WriteIndentStart();
                        KeywordSpaceBoth(StringResolver.GetString(-322467795));
                        WriteExpression(whenClause.ThenAction);
                        WriteTrimmedIndentEnd();
                    }
                    Space();
                    Keyword(StringResolver.GetString(-322467805));
                    WriteIndentStart();
                    PrintNewLineSeparatedList<MergeAction>(whenClause.MatchedActions, PrintMergeMatchedAction, false);
                    WriteTrimmedIndentEnd();
                    break;
                case MergeMatchType.NotMatchedBySource:
                    Keyword(StringResolver.GetString(-322467754));
                    if (whenClause.ElseAction != null)
                    {
                        KeywordSpaceBoth(StringResolver.GetString(-322467795));
                        WriteExpression(whenClause.ElseAction);
                    }
                    KeywordSpaceBoth(StringResolver.GetString(-322467805));
                    WriteIndentStart();
                    PrintNewLineSeparatedList<MergeAction>(whenClause.NotMatchedActions, PrintMergeMatchedAction, false);
                    WriteTrimmedIndentEnd();
                    break;
                case MergeMatchType.NotMatchedByTarget:
                    Keyword(StringResolver.GetString(-322467721));
                    if (whenClause.ElseAction != null)
                    {
                        KeywordSpaceBoth(StringResolver.GetString(-322467795));
                        WriteExpression(whenClause.ElseAction);
                    }
                    // For NotMatchedByTarget the indented part holds a single insert from
                    // PrintNotMatchedInsert rather than a list of actions.
                    WriteIndentStart();
                    KeywordSpace(StringResolver.GetString(-322467805));
                    PrintNotMatchedInsert(whenClause.Condition);
                    WriteTrimmedIndentEnd();
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes a resolved keyword, then the column list when Columns is non-empty, then either a
        /// default-values keyword or a values keyword with the expression list.
        /// </summary>
        private void PrintNotMatchedInsert(MergeNotMatchedClause notMatchedClause)
        {
            KeywordSpace(StringResolver.GetString(-322466924));
            // An empty Columns list writes neither the list nor the line break, so the values part
            // follows the keyword directly.
            if (notMatchedClause.Columns.Any)
            {
                PrintCommaSeparatedList<FullyQualifiedNameNode>(notMatchedClause.Columns, WriteColumnReference, true);
                NewLine();
            }
            switch (notMatchedClause.GetMergeNotMatchedType())
            {
                case MergeNotMatchedType.DefaultValues:
                    Keyword(StringResolver.GetString(-322466886));
                    break;
                case MergeNotMatchedType.Values:
                    KeywordSpace(StringResolver.GetString(-322466935));
                    PrintCommaSeparatedList<SqlExpression>(notMatchedClause.Actions, WriteExpression, true);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Delete is a single keyword. Set writes each assignment as target, space, operator from
        /// PrintAssignmentOperator, space, value, joined as a comma-separated list. Example: target
        /// c1 and value 1 give c1, the operator, and 1.
        /// </summary>
        private void PrintMergeMatchedAction(MergeAction mergeAction)
        {
            switch (mergeAction.GetMatchedType())
            {
                case MergeMatchedType.Delete:
                    Keyword(StringResolver.GetString(-322466860));
                    break;
                case MergeMatchedType.Set:
                    KeywordSpace(StringResolver.GetString(-322466905));
                    PrintCommaSeparatedList<AssignmentNode5>(mergeAction.Actions, assignment =>
                    {
                        WriteColumnReference(assignment.Target);
                        Space();
                        PrintAssignmentOperator(assignment.GetOperatorType());
                        Space();
                        WriteExpression(assignment.Value);
                    }, false);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// When IsEnabled is true, a resolved keyword (id -322510090) replaces the list of names.
        /// The scope after ON is an object reference from Head or one of two resolved keywords.
        /// </summary>
        private void PrintCreateTriggerOn(TriggerStatement4 triggerStatement)
        {
            KeywordSpace(StringResolver.GetString(-322466871));
            if (triggerStatement.IsEnabled())
            {
                Keyword(StringResolver.GetString(-322510090));
            }
            else
            {
                PrintCommaSeparatedList<FullyQualifiedNameNode>(triggerStatement.Statements, WriteColumnReference, false);
            }
            Space();
            KeywordSpace("ON");
            switch (triggerStatement.GetTriggerOn())
            {
                case TriggerOnType.Object:
                    WriteColumnReference(triggerStatement.Head);
                    break;
                case TriggerOnType.Database:
                    Keyword(StringResolver.GetString(-322466830));
                    break;
                case TriggerOnType.AllServer:
                    Keyword(StringResolver.GetString(-322466843));
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Same shape as PrintCreateTriggerOn, but reads GetEnabled, GetTriggerOnType and the Body
        /// field for the object target.
        /// </summary>
        private void PrintDisableTriggerOn(TriggerStatement triggerStatement)
        {
            KeywordSpace(StringResolver.GetString(-322467054));
            if (triggerStatement.GetEnabled())
            {
                Keyword(StringResolver.GetString(-322510090));
            }
            else
            {
                PrintCommaSeparatedList<FullyQualifiedNameNode>(triggerStatement.Statements, WriteColumnReference, false);
            }
            Space();
            KeywordSpace("ON");
            switch (triggerStatement.GetTriggerOnType())
            {
                case TriggerOnType.Object:
                    WriteColumnReference(triggerStatement.Body);
                    break;
                case TriggerOnType.Database:
                    Keyword(StringResolver.GetString(-322466830));
                    break;
                case TriggerOnType.AllServer:
                    Keyword(StringResolver.GetString(-322466843));
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes a keyword, the SynonymName, a second keyword and the TargetName. Both names go
        /// through WriteColumnReference, so multi-part names print the same way.
        /// </summary>
        private void PrintExecuteStatement(CreateSynonymStatement synonymStatement)
        {
            KeywordSpace(StringResolver.GetString(-322467012));
            WriteColumnReference(synonymStatement.SynonymName);
            Space();
            KeywordSpace(StringResolver.GetString(-322467031));
            WriteColumnReference(synonymStatement.TargetName);
        }

        /// <summary>
        /// Writes no text; for an EmptyStatement the only output is the tail added by
        /// PrintStatement.
        /// </summary>
        private static void PrintUnrecognizedStatement()
        {
        }

        /// <summary>
        /// Two resolved keywords are always written. The Child identifier and its leading space
        /// appear only when Child is not null.
        /// </summary>
        private void PrintBaseStatement(SingleChildStatement5 baseStatement)
        {
            KeywordSpace(StringResolver.GetString(-322467297));
            Keyword(StringResolver.GetString(-322467310));
            if (baseStatement.Child == null)
            {
                return;
            }
            Space();
            WriteIdentifier(baseStatement.Child);
        }

        /// <summary>
        /// Partition items are written only when Statements is non-empty, inside two parenthesis
        /// levels opened and closed in matching order. Example: a number item 1 and a range from 3
        /// to 5 give one comma-separated list inside the inner parentheses. In it, 1 is followed by
        /// 3, the range keyword, then 5.
        /// </summary>
        private void PrintTruncateStatement(CompoundStatement2 truncateStatement)
        {
            KeywordSpace(StringResolver.GetString(-322446982));
            KeywordSpace(StringResolver.GetString(-322534166));
            WriteColumnReference(truncateStatement.Header);
            if (truncateStatement.Statements.Any)
            {
                KeywordSpaceBoth(StringResolver.GetString(-322467341));
                PrintOpenParenthesis();
                KeywordSpace(StringResolver.GetString(-322467328));
                PrintOpenParenthesis();
                PrintCommaSeparatedList<TruncateItemNode>(truncateStatement.Statements, item =>
                {
                    switch (item.GetItemType())
                    {
                        case TruncateItemType.PartitionNumberExpression:
                            WriteExpression(item.Operand);
                            break;
                        case TruncateItemType.Range:
                            PrintTruncateRange(item.Target);
                            break;
                        default:
                            throw new ArgumentOutOfRangeException();
                    }
                }, false);
                PrintCloseParenthesis();
                PrintCloseParenthesis();
            }
        }

        /// <summary>
        /// Writes First, the range keyword with spaces on both sides, then Second; both bounds are
        /// expected to be set.
        /// </summary>
        private void PrintTruncateRange(TwoOperandNode2 range)
        {
            WriteExpression(range.First);
            KeywordSpaceBoth(StringResolver.GetString(-322467279));
            WriteExpression(range.Second);
        }

        /// <summary>
        /// ThenStatement and ElseStatement are written as identifiers, not as statements. The
        /// second clause with its keyword appears only when ElseStatement is set.
        /// </summary>
        private void PrintGoStatement(TwoBranchStatement twoBranchStatement)
        {
            KeywordSpace(StringResolver.GetString(-322467290));
            KeywordSpace(StringResolver.GetString(-322467237));
            WriteIdentifier(twoBranchStatement.ThenStatement);
            if (twoBranchStatement.ElseStatement != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467250));
                WriteIdentifier(twoBranchStatement.ElseStatement);
            }
        }

        /// <summary>
        /// Login, certificate and asymmetric-key kinds write DefaultValue after their keyword,
        /// while external-provider and without-login kinds write only a keyword. WindowsPrincipal
        /// writes CheckValue, the same keyword as FromLogin, then Extra.
        /// </summary>
        private void PrintCreateUserStatement(CreateUserTypeStatement createUserStatement)
        {
            KeywordSpace(StringResolver.GetString(-322467290));
            KeywordSpace(StringResolver.GetString(-322464871));
            WriteIdentifier(createUserStatement.Name);
            switch (createUserStatement.GetUserTypeKind())
            {
                case CreateUserType.FromLogin:
                    KeywordSpaceBoth(StringResolver.GetString(-322467206));
                    WriteIdentifier(createUserStatement.DefaultValue);
                    break;
                case CreateUserType.FromCertificate:
                    KeywordSpaceBoth(StringResolver.GetString(-322467221));
                    WriteIdentifier(createUserStatement.DefaultValue);
                    break;
                case CreateUserType.FromAsymmetricKey:
                    KeywordSpaceBoth(StringResolver.GetString(-322466414));
                    WriteIdentifier(createUserStatement.DefaultValue);
                    break;
                case CreateUserType.FromExternalProvider:
                    KeywordSpaceBoth(StringResolver.GetString(-322466376));
                    break;
                case CreateUserType.WithoutLogin:
                    KeywordSpaceBoth(StringResolver.GetString(-322466339));
                    break;
                case CreateUserType.WindowsPrincipal:
                    Space();
                    WriteIdentifier(createUserStatement.CheckValue);
                    KeywordSpaceBoth(StringResolver.GetString(-322467206));
                    WriteIdentifier(createUserStatement.Extra);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            // The optional trailing setting is written as a keyword and the BaseType identifier.
            if (createUserStatement.BaseType != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322466359));
                Eq();
                WriteIdentifier(createUserStatement.BaseType);
            }
        }

        /// <summary>
        /// Each wait type reads its own field: Target for DELAY, Condition for TIME, Timeout for
        /// the parenthesized receive clause and Delay for the conversation-group clause. The
        /// TIMEOUT value comes from Body, on a new line.
        /// </summary>
        private void PrintWaitForStatement(WaitForStatement waitForStatement)
        {
            KeywordSpace("WAITFOR");

            switch (waitForStatement.GetWaitForType())
            {
                case WaitForType.Delay:
                    KeywordSpace("DELAY");
                    WriteExpression(waitForStatement.Target);
                    break;
                case WaitForType.Time:
                    KeywordSpace("TIME");
                    WriteExpression(waitForStatement.Condition);
                    break;
                case WaitForType.Receive:
                    PrintOpenParenthesis();
                    PrintReceiveClause(waitForStatement.Timeout);
                    PrintCloseParenthesis();
                    break;
                case WaitForType.GetConversationGroup:
                    PrintOpenParenthesis();
                    PrintWaitForConversationGroup(waitForStatement.Delay);
                    PrintCloseParenthesis();
                    break;
                default: throw new ArgumentOutOfRangeException();
            }

            if (waitForStatement.Body != null)
            {
                NewLine();
                KeywordSpace("TIMEOUT");
                WriteExpression(waitForStatement.Body);
            }
        }

        /// <summary>
        /// Writes RECEIVE, an optional parenthesized Source, the Items one per line separated by
        /// commas, then the optional Filter and Alias clauses. Id -322467810 is also the keyword
        /// before Source in PrintCreateTriggerBody.
        /// </summary>
        private void PrintReceiveClause(ForStatement receiveStatement)
        {
            KeywordSpace("RECEIVE");
            if (receiveStatement.Source != null)
            {
                PrintOpenParenthesis();
                WriteExpression(receiveStatement.Source);
                PrintCloseParenthesis();
            }

            WriteIndentStart();
            PrintCommaNewLineSeparatedList<AssignmentNode2>(receiveStatement.Items, WriteColumnDefinition, false);
            if (receiveStatement.Filter != null)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467810));
                WriteIdentifier(receiveStatement.Filter);
            }

            if (receiveStatement.Alias != null)
            {
                NewLine();
                PrintOutputClause(receiveStatement.Alias);
            }
        }

        /// <summary>
        /// Writes a keyword and the Second identifier, then starts indentation and writes a keyword
        /// with the First reference.
        /// </summary>
        private void PrintWaitForConversationGroup(TwoPartStatement2 conversationGroupStatement)
        {
            KeywordSpace(StringResolver.GetString(-322466503));
            WriteIdentifier(conversationGroupStatement.Second);
            WriteIndentStart();
            KeywordSpace(StringResolver.GetString(-322466470));
            WriteColumnReference(conversationGroupStatement.First);
        }

        /// <summary>
        /// Prints two blocks, Body and then Handler, each wrapped in an opening keyword pair and a
        /// closing keyword pair. Every nested statement goes through PrintStatement and gets its
        /// own terminator and line break. An empty Body or Handler still prints both of its
        /// wrapping pairs with nothing between them.
        /// </summary>
        private void PrintVariableStatement(BlockStatement variableStatement)
        {
            KeywordSpace(StringResolver.GetString(-322466479));
            Keyword(StringResolver.GetString(-322466491));
            WriteIndentStart();
            foreach (Statement statement in variableStatement.Body)
            {
                PrintStatement(statement);
            }

            // Closing indentation before the end keywords puts them back at the level of the
            // opening keywords.
            WriteTrimmedIndentEnd();
            KeywordSpace(StringResolver.GetString(-322466437));
            Keyword(StringResolver.GetString(-322466491));
            NewLine();
            KeywordSpace(StringResolver.GetString(-322466479));
            Keyword(StringResolver.GetString(-322466447));
            WriteIndentStart();
            foreach (Statement statement in variableStatement.Handler)
            {
                PrintStatement(statement);
            }

            WriteTrimmedIndentEnd();
            KeywordSpace(StringResolver.GetString(-322466437));
            // The whole block then gets a ';' from PrintStatement, since BlockStatement is not
            // among the exempt types.
            Keyword(StringResolver.GetString(-322466447));
        }

        /// <summary>
        /// Writes a single resolved keyword; PrintStatement adds the semicolon.
        /// </summary>
        private void PrintExecutionStatement(EmptyStatementNode emptyStatement)
        {
            Keyword(StringResolver.GetString(-322466459));
        }

        /// <summary>
        /// Writes a resolved keyword, and the Content expression after a space only when Content is
        /// set.
        /// </summary>
        private void PrintWaitStatement(CheckpointStatement checkpointStatement)
        {
            Keyword(StringResolver.GetString(-322466666));
            if (checkpointStatement.Content != null)
            {
                Space();
                WriteExpression(checkpointStatement.Content);
            }
        }

        /// <summary>
        /// Writes a keyword, IF EXISTS when GetFlagged is true, then each entry of Items through
        /// PrintRuleEntry in list order.
        /// </summary>
        private void PrintCreateRuleStatement(DropIndexStatement dropIndexStatement)
        {
            KeywordSpace(StringResolver.GetString(-322466681));
            if (dropIndexStatement.GetFlagged())
            {
                KeywordSpace("IF EXISTS");
            }
            PrintCommaSeparatedList<RangeNode>(dropIndexStatement.Items, PrintRuleEntry, false);
        }

        /// <summary>
        /// Start is always written. End is written after ON only when present, and the option list
        /// is written only when End is present and Items is non-empty.
        /// </summary>
        private void PrintRuleEntry(RangeNode entry)
        {
            WriteColumnReference(entry.Start);
            if (entry.End != null)
            {
                KeywordSpaceBoth("ON");
                WriteColumnReference(entry.End);
                if (entry.Items.Any)
                {
                    KeywordSpaceBefore(StringResolver.GetString(-322467341));
                    PrintCommaSeparatedList<DropClusteredIndexNode>(entry.Items, PrintForeignKeyAction, true);
                }
            }
        }

        /// <summary>
        /// Layout is keyword, Name, optional options, optional column list, then a keyword and the
        /// query on lines of their own. The query uses PrintPivotClause, the same writer
        /// PrintStatement uses for SelectStatement. Three trailing keywords follow when
        /// GetIsWithCheck is true.
        /// </summary>
        private void PrintCreateViewStatement(CreateViewStatement3 createViewStatement)
        {
            KeywordSpace(StringResolver.GetString(-322466636));
            WriteExpression(createViewStatement.Name);
            if (createViewStatement.Options.Any)
            {
                Space();
                PrintCommaSeparatedList<SimpleName>(createViewStatement.Options, WriteIdentifier, true);
            }
            if (createViewStatement.ColumnSpec != null)
            {
                NewLine();
                PrintColumnList(createViewStatement.ColumnSpec);
            }
            NewLine();
            Keyword(StringResolver.GetString(-322467819));
            NewLine();
            PrintPivotClause(createViewStatement.Select);
            if (createViewStatement.GetIsWithCheck())
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467341));
                KeywordSpace(StringResolver.GetString(-322466654));
                Keyword(StringResolver.GetString(-322466602));
            }
        }

        /// <summary>
        /// Despite the ExpressionList type, its Entries are ViewAttributeNode items, each written
        /// by PrintViewAttribute.
        /// </summary>
        private void PrintColumnList(ExpressionList columnList)
        {
            KeywordSpace(StringResolver.GetString(-322467341));
            PrintCommaSeparatedList<ViewAttributeNode>(columnList.Entries, PrintViewAttribute, false);
        }

        /// <summary>
        /// Mirrors PrintCreateViewStatement with a different opening keyword. It reads Target,
        /// Options, Condition and Source, and IsExtended controls the trailing three keywords.
        /// </summary>
        private void PrintAlterViewStatement(FlaggedStatement5 alterViewStatement)
        {
            KeywordSpace(StringResolver.GetString(-322466613));
            WriteExpression(alterViewStatement.Target);
            if (alterViewStatement.Options.Any)
            {
                Space();
                PrintCommaSeparatedList<SimpleName>(alterViewStatement.Options, WriteIdentifier, true);
            }
            if (alterViewStatement.Condition != null)
            {
                NewLine();
                PrintColumnList(alterViewStatement.Condition);
            }
            NewLine();
            Keyword(StringResolver.GetString(-322467819));
            NewLine();
            PrintPivotClause(alterViewStatement.Source);
            if (alterViewStatement.IsExtended())
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467341));
                KeywordSpace(StringResolver.GetString(-322466654));
                Keyword(StringResolver.GetString(-322466602));
            }
        }

        /// <summary>
        /// Each supported attribute maps to a single keyword; any other value throws.
        /// </summary>
        private void PrintViewAttribute(ViewAttributeNode viewAttribute)
        {
            switch (viewAttribute.GetAttributeType())
            {
                case ViewAttributeType.SchemaBinding:
                    Keyword(StringResolver.GetString(-322466568));
                    break;
                case ViewAttributeType.Encryption:
                    Keyword(StringResolver.GetString(-322466588));
                    break;
                case ViewAttributeType.ViewMetadata:
                    Keyword(StringResolver.GetString(-322466795));
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }
    }
}
