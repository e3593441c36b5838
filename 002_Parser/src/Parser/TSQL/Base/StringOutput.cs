/*
 * Turns statement nodes of a syntax tree into script text: PrintStatement picks a writer method
 * for each node type, and the writer emits tokens in output order through shared base-class
 * helpers for keywords, spacing, parentheses, list printing and indentation. Writers for compound
 * nodes call back into PrintStatement or PrintNode for their children, so output grows
 * depth-first, one call at a time. PrintStatement saves the indentation level before the writer
 * runs and restores it afterwards, then tidies trailing text and ends the statement. Every keyword
 * or fixed piece of text comes from StringResolver by a numeric key, and some keys are reused
 * across writers for the same token.
 */
using System;
using Parser.Base;
using Parser.TSQL.Base.Ast;
using Statement = Parser.TSQL.Base.Ast.Statement;
namespace Parser.TSQL.Base
{
    public partial class StringOutput : BaseStringOutput
    {
        public StringOutput()
        {
        }

        /// <summary>
        /// Central dispatch for one statement node. It matches the runtime type, runs the matching
        /// writer, then puts the indentation back, trims trailing text and adds the statement
        /// ending. Nested statements, such as the bodies of the try and catch blocks, come back
        /// through here. Each nested call restores its own level, so a child writer cannot change
        /// the indentation its parent sees.
        /// </summary>
        protected override void PrintStatement(AstNode stmt)
        {
            // Saved so that any indentation a writer leaves open is undone below.
            // PrintReceiveStatement and PrintGetConversationGroup call BeginIndentedBlock with no
            // matching end, and this saved value is what brings the level back.
            int level = Level;
            // A derived node type must be listed before any base type it would also match, because
            // C# rejects a case that an earlier case already covers. Keep that order when adding
            // node types.
            switch (stmt)
            {
                case SelectStatement selectStatement:
                    PrintMergeOutput(selectStatement);
                    break;
                case UpdateStatement2 updateStatement:
                    PrintCreateFunction(updateStatement);
                    break;
                case InsertStatement insertStatement:
                    PrintCreateIndex(insertStatement);
                    break;
                case DeleteStatement deleteStatement:
                    PrintCreateView(deleteStatement);
                    break;
                case PassThroughStatement _:
                    PrintNullKeyword();
                    break;
                case ExecuteAsStatement executeAsStatement:
                    PrintExecuteAsClause(executeAsStatement);
                    break;
                case TableActionStatement tableActionStatement:
                    PrintSetCommand(tableActionStatement);
                    break;
                case SetStatement setStatement:
                    PrintSetOption(setStatement);
                    break;
                case DeclareVariableStatement declareVariableStatement:
                    PrintDeclareCursor(declareVariableStatement);
                    break;
                case DropIndexStatement dropIndexStatement:
                    PrintDeclareStatement(dropIndexStatement);
                    break;
                case CreateProcedureStatement createProcedureStatement:
                    PrintCreateFunction(createProcedureStatement);
                    break;
                case CreateFunctionStatement createFunctionStatement:
                    PrintCreateProcedure(createFunctionStatement);
                    break;
                case CreateTriggerStatement createTriggerStatement:
                    WriteCreateTrigger(createTriggerStatement);
                    break;
                case CreateSynonymStatement createSynonymStatement:
                    PrintNameAlias(createSynonymStatement);
                    break;
                case CreateViewStatement3 createViewStatement:
                    PrintProcedureDefinition(createViewStatement);
                    break;
                case CreateSequenceStatement2 createSequenceStatement:
                    PrintSequenceDefinition(createSequenceStatement);
                    break;
                case AlterTableStatement3 alterTableStatement:
                    PrintAlterTableAction(alterTableStatement);
                    break;
                case CompoundStatement8 compoundStatement:
                    PrintAlterFunction(compoundStatement);
                    break;
                case CreateFunctionStatement2 createFunctionStatement2:
                    PrintAlterProcedure(createFunctionStatement2);
                    break;
                case TriggerStatement2 triggerStatement2:
                    WriteAlterTrigger(triggerStatement2);
                    break;
                case FlaggedStatement5 flaggedStatement5:
                    WriteCreateView(flaggedStatement5);
                    break;
                case TwoBranchStatement twoBranchStatement:
                    PrintPermissionClause(twoBranchStatement);
                    break;
                case CreateUserTypeStatement createUserTypeStatement:
                    PrintCreateUserStatement(createUserTypeStatement);
                    break;
                case CreateStatementNode createStatementNode:
                    PrintUnsupportedClause(createStatementNode);
                    break;
                case StatementBlock3 statementBlock:
                    PrintBeginEndBlock(statementBlock);
                    break;
                case IfElseStatement ifElseStatement:
                    PrintAliasedExpression(ifElseStatement);
                    break;
                case StatementList statementList:
                    PrintOutputColumns(statementList);
                    break;
                case NegatableStatement negatableStatement:
                    PrintTop(negatableStatement);
                    break;
                case FetchStatement fetchStatement:
                    PrintFetch(fetchStatement);
                    break;
                case ComparisonStatement comparisonStatement:
                    PrintOffsetFetch(comparisonStatement);
                    break;
                case FlaggedStatement2 flaggedStatement2:
                    PrintOffset(flaggedStatement2);
                    break;
                case ConditionalStatement7 conditionalStatement:
                    PrintKeywordExpressionPair(conditionalStatement);
                    break;
                case PlainStatement2 plainStatement2:
                    PrintSimpleKeyword(plainStatement2);
                    break;
                case PlainStatement plainStatement:
                    PrintKeywordClause(plainStatement);
                    break;
                case SingleExpressionStatement singleExpressionStatement:
                    PrintOptionalValueClause(singleExpressionStatement);
                    break;
                case RaiseErrorStatement raiseErrorStatement:
                    WriteExecuteStatement(raiseErrorStatement);
                    break;
                case MergeStatement8 mergeStatement:
                    PrintMergeStatement(mergeStatement);
                    break;
                case SingleChildStatement4 singleChildStatement4:
                    WriteSuffixedName(singleChildStatement4);
                    break;
                case ExpressionStatement3 expressionStatement:
                    WriteTargetName(expressionStatement);
                    break;
                case BoolOptionStatement boolOptionStatement:
                    WriteAuthorization(boolOptionStatement);
                    break;
                case SingleExpressionStatement3 singleExpressionStatement3:
                    WriteOwnerClause(singleExpressionStatement3);
                    break;
                case BlockStatement blockStatement:
                    PrintTryCatchStatement(blockStatement);
                    break;
                case CommitTransaction commitTransaction:
                    WriteSchemaOwner(commitTransaction);
                    break;
                case SingleChildStatement5 singleChildStatement5:
                    PrintReturnStatement(singleChildStatement5);
                    break;
                case PrintStatement printStatement:
                    WriteAuthorizationTarget(printStatement);
                    break;
                case PrivilegeStatement3 privilegeStatement:
                    WriteDenyStatement(privilegeStatement);
                    break;
                case GrantStatement3 grantStatement:
                    WriteGrantStatement(grantStatement);
                    break;
                case PrivilegeStatement2 privilegeStatement2:
                    WriteRevokeStatement(privilegeStatement2);
                    break;
                case FlaggedStatement4 flaggedStatement4:
                    WriteCheckOption(flaggedStatement4);
                    break;
                case CheckpointStatement checkpointStatement:
                    PrintGotoLabel(checkpointStatement);
                    break;
                case EmptyStatementNode emptyStatementNode:
                    PrintKeywordOnly(emptyStatementNode);
                    break;
                case WaitForStatement waitForStatement:
                    PrintWaitForStatement(waitForStatement);
                    break;
                case FlaggedStatement3 flaggedStatement3:
                    PrintCollation(flaggedStatement3);
                    break;
                case CompoundStatement2 compoundStatement2:
                    PrintTruncateTable(compoundStatement2);
                    break;
                case EmptyStatement _:
                    PrintNothing();
                    break;
                case TriggerStatement4 triggerStatement4:
                    PrintDdlTrigger(triggerStatement4);
                    break;
                case TriggerStatement triggerStatement:
                    PrintDatabaseTrigger(triggerStatement);
                    break;
                case DbccStatement2 dbccStatement:
                    PrintUnsupportedKeyword(dbccStatement);
                    break;
                case ContainerStatement containerStatement:
                    PrintKeywordTarget(containerStatement);
                    break;
                case TableDefinitionStatement2 tableDefinitionStatement:
                    PrintExecuteStatement(tableDefinitionStatement);
                    break;
                case DelimitedStatement delimitedStatement:
                    PrintTripleClause(delimitedStatement);
                    break;
                case DropStatement dropStatement:
                    PrintTableOptions(dropStatement);
                    break;
                case NamePairNode namePairNode:
                    PrintLiteralBlock(namePairNode);
                    break;
                case CommentStatement2 commentStatement:
                    WriteErrorMessage(commentStatement);
                    break;
                default:
                    // Any node type without a case stops rendering with this exception. The
                    // message is a resolved prefix followed by the node's string form, so every
                    // new statement node needs a case above.
                    throw new ArgumentOutOfRangeException(StringResolver.GetString(-322464233) + stmt);
            }

            // Restoring the level before trimming and ending means the terminator and the
            // following new line are written at the statement's own indentation, not at whatever
            // level the writer left behind.
            SetLevel(level);
            TrimWhiteSpace();
            // EmptyStatement writes nothing through PrintNothing. Trimming trailing semicolons for
            // it would reach back into the previous statement's text, so only the whitespace trim
            // applies to it.
            if (!(stmt is EmptyStatement))
            {
                TrimTrailingSemicolons();
            }

            // These six node kinds get no terminator. Every other kind, EmptyStatement included,
            // gets the resolved terminator, so an EmptyStatement comes out as a bare terminator on
            // its own line.
            if (!(stmt is PassThroughStatement || stmt is PlainStatement2 || stmt is PlainStatement || stmt is SingleExpressionStatement || stmt is SingleChildStatement4 || stmt is NamePairNode))
            {
                Out(StringResolver.GetString(-322463873));
            }
            // Runs for every node kind, so the next statement always starts on a fresh line.
            NewLine();
        }

        /// <summary>
        /// Writes a leading keyword, then a second keyword only when IsIfExists is true, then every
        /// drop target as a multi-part name in a comma-separated list. An empty DropTargets list
        /// leaves only the keywords, and PrintStatement trims the trailing space.
        /// </summary>
        private void PrintTableOptions(DropStatement statement)
        {
            KeywordSpace(StringResolver.GetString(-322464221));
            if (statement.IsIfExists())
            {
                KeywordSpace(StringResolver.GetString(-322464176));
            }
            PrintCommaSeparatedList<FullyQualifiedNameNode>(statement.DropTargets, WriteMultiPartName, false);
        }

        /// <summary>
        /// Emits the node as an opening marker, an optional suffix, one prefixed output line per
        /// text line of the left name, and a closing marker on its own line. The right name is
        /// written only when it holds a non-blank character, and then it is trimmed first.
        /// </summary>
        private void PrintLiteralBlock(NamePairNode node)
        {
            Out(StringResolver.GetString(-322464192));
            if (!string.IsNullOrWhiteSpace(node.GetRightName()))
            {
                Out(StringResolver.GetString(-322508289) + node.GetRightName().Trim());
            }

            // Line breaks are normalised before splitting. After the first replacement, every
            // remaining carriage return becomes a line feed, so a bare carriage return also starts
            // a new output line. StringSplitOptions.None keeps empty segments, so a trailing break
            // yields one extra prefixed empty line.
            string[] lines = node.GetLeftName()
                .Replace(StringResolver.GetString(-322508300), StringResolver.GetString(-322508307))
                .Replace('\r', '\n')
                .Split('\n', StringSplitOptions.None);
            // Each line starts with NewLine, so the first text line already sits below the opening
            // marker and the suffix.
            foreach (string line in lines)
            {
                NewLine();
                Out(StringResolver.GetString(-322467427) + line);
            }

            NewLine();
            Out(StringResolver.GetString(-322467437));
        }

        /// <summary>
        /// Writes the keyword alone when Open is null. Otherwise it writes a space and Open, Body
        /// and Close separated by comma-space. Body and Close are printed without checks, so they
        /// must be set whenever Open is set.
        /// </summary>
        private void PrintTripleClause(DelimitedStatement statement)
        {
            Keyword(StringResolver.GetString(-322467405));
            if (statement.Open == null)
            {
                return;
            }

            Space();
            PrintNode(statement.Open);
            CommaSpace();
            PrintNode(statement.Body);
            CommaSpace();
            PrintNode(statement.Close);
        }

        /// <summary>
        /// Writes a keyword and TableName, then a keyword with spaces on both sides and
        /// TableOptions as a multi-part name, then the column list. The table comment goes on a new
        /// line through PrintCheckConstraintBody. A keyword and the index options go on another new
        /// line, and only when Indexes holds at least one entry.
        /// </summary>
        private void PrintExecuteStatement(TableDefinitionStatement2 statement)
        {
            KeywordSpace(StringResolver.GetString(-322467374));
            PrintIdentifier(statement.TableName);
            KeywordSpaceBoth(StringResolver.GetString(-322467334));
            WriteMultiPartName(statement.TableOptions);
            Space();
            PrintCommaSeparatedList<SimpleName>(statement.Columns, PrintIdentifier, true);
            if (statement.TableComment != null)
            {
                NewLine();
                PrintCheckConstraintBody(statement.TableComment);
            }

            if (statement.Indexes.Any)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467341));
                PrintCommaSeparatedList<StatisticsNode>(statement.Indexes, PrintStatisticsOption, false);
            }
        }

        /// <summary>
        /// Each option kind reads its own field of the node: MaxDop uses Primary, PageCount uses
        /// Value, RowCount uses ExtraValue, StatsStream uses Extra and Sample uses Secondary. Only
        /// FullScan and Sample go on to PrintAssignment with the shared state. Any unrecognised
        /// option kind throws.
        /// </summary>
        private void PrintStatisticsOption(StatisticsNode option)
        {
            // AssignmentState is a local struct, and passing it by ref requires it to be
            // definitely assigned. That is why both fields are set before the switch, even though
            // only two of the cases use it.
            AssignmentState state;
            state.Assignment2 = option;
            state.Output2 = this;
            switch (option.GetStatisticsOption())
            {
                case StatisticsOptionType.FullScan:
                    Keyword(StringResolver.GetString(-322467354));
                    PrintAssignment(ref state);
                    return;
                case StatisticsOptionType.Incremental:
                    KeywordSpace(StringResolver.GetString(-322467559));
                    PrintOnOffOption(option.Flag);
                    return;
                case StatisticsOptionType.MaxDop:
                    Keyword(StringResolver.GetString(-322467577));
                    Eq();
                    PrintNode(option.Primary);
                    return;
                case StatisticsOptionType.NoRecompute:
                    Keyword(StringResolver.GetString(-322467528));
                    return;
                case StatisticsOptionType.PageCount:
                    Keyword(StringResolver.GetString(-322467546));
                    Eq();
                    PrintNode(option.Value);
                    return;
                case StatisticsOptionType.RowCount:
                    Keyword(StringResolver.GetString(-322467498));
                    Eq();
                    PrintNode(option.ExtraValue);
                    return;
                case StatisticsOptionType.Sample:
                    KeywordSpace(StringResolver.GetString(-322467511));
                    PrintNode(option.Secondary);
                    // The unit keyword comes after the sample size and gets its own leading space.
                    // For example, a Secondary of 10 with SampleType.Rows produces the sample
                    // keyword, the value 10 and then the rows keyword. A sample type other than
                    // the two listed throws before PrintAssignment runs.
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
                    PrintAssignment(ref state);
                    return;
                case StatisticsOptionType.StatsStream:
                    Keyword(StringResolver.GetString(-322467485));
                    Eq();
                    PrintNode(option.Extra);
                    return;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes one of two keywords with a space before it, chosen by GetOnOff. Any value other
        /// than On or Off throws. Callers such as the Incremental case write their own keyword
        /// first and rely on this method for the separating space.
        /// </summary>
        private void PrintOnOffOption(OnOffOptionNode option)
        {
            switch (option.GetOnOff())
            {
                case OnOffType.Off:
                    KeywordSpaceBefore(StringResolver.GetString(-322467698));
                    return;
                case OnOffType.On:
                    KeywordSpaceBefore(StringResolver.GetString(-322467334));
                    return;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes a keyword followed by the target's multi-part name, with no optional parts.
        /// </summary>
        private void PrintKeywordTarget(ContainerStatement statement)
        {
            KeywordSpace(StringResolver.GetString(-322467708));
            WriteMultiPartName(statement.TargetName);
        }

        /// <summary>
        /// Writes a keyword followed by a parenthesised argument list: Owner, the index columns,
        /// and Filegroup. PartitionScheme, preceded by its keyword, and Compression follow only
        /// when set. Each optional part writes its own leading comma-space, so a missing part
        /// leaves no dangling separator. With both unset, the list has exactly three arguments.
        /// </summary>
        private void PrintCreateClause(IndexDefinition2 definition)
        {
            Keyword(StringResolver.GetString(-322467677));
            PrintOpenParen();
            WriteMultiPartName(definition.Owner);
            CommaSpace();
            // The list flag is true only when there is more than one column. A single column and a
            // larger set of columns are therefore printed differently by PrintCommaSeparatedList.
            PrintCommaSeparatedList<AssignmentNode2>(definition.IndexColumns, PrintColumnExpression, definition.IndexColumns.Count > 1);
            CommaSpace();
            PrintNode(definition.Filegroup);
            if (definition.PartitionScheme != null)
            {
                CommaSpace();
                KeywordSpace(StringResolver.GetString(-322467633));
                PrintNode(definition.PartitionScheme);
            }

            if (definition.Compression != null)
            {
                CommaSpace();
                PrintNode(definition.Compression);
            }
            PrintCloseParen();
        }

        /// <summary>
        /// Same layout as PrintCreateClause, applied to TableOptionsNode3. SecondBound gets the
        /// same keyword key as PartitionScheme, and ThirdBound is appended bare. Both optional
        /// parts carry their own comma-space, and the first three parts are always written.
        /// </summary>
        private void PrintAlterClause(TableOptionsNode3 node)
        {
            Keyword(StringResolver.GetString(-322467586));
            PrintOpenParen();
            WriteMultiPartName(node.Table);
            CommaSpace();
            PrintCommaSeparatedList<AssignmentNode2>(node.Items, PrintColumnExpression, node.Items.Count > 1);
            CommaSpace();
            PrintNode(node.FirstBound);
            if (node.SecondBound != null)
            {
                CommaSpace();
                KeywordSpace(StringResolver.GetString(-322467633));
                PrintNode(node.SecondBound);
            }

            if (node.ThirdBound != null)
            {
                CommaSpace();
                PrintNode(node.ThirdBound);
            }
            PrintCloseParen();
        }

        /// <summary>
        /// Writes the statement's parts in a fixed order. The optional common-table prefix comes
        /// before the main keyword. The optional WhenMatched part is followed by a line break. Then
        /// come the keyword and Source, the optional option clause and alias keyword, the keyword
        /// and Predicate on a new line, an optional Alias after its keyword, and every action on
        /// its own line. Filter, Ordering and QueryOption follow, each on a new line only when set.
        /// </summary>
        private void PrintMergeStatement(MergeStatement8 statement)
        {
            if (statement.Target != null)
            {
                PrintWithCommonTables(statement.Target);
            }

            // Ends with a space, so an optional WhenMatched part printed by PrintOpenXmlWith
            // continues on the same line as this keyword.
            KeywordSpace(StringResolver.GetString(-322467606));
            if (statement.WhenMatched != null)
            {
                PrintOpenXmlWith(statement.WhenMatched);
                NewLine();
            }

            KeywordSpace(StringResolver.GetString(-322467810));
            WriteMultiPartName(statement.Source);
            if (statement.WhenNotMatched != null)
            {
                NewLine();
                PrintOptionClause(statement.WhenNotMatched);
            }

            if (statement.Subquery != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467819));
                PrintIdentifier(statement.Subquery);
            }

            NewLine();
            KeywordSpace(StringResolver.GetString(-322467830));
            PrintTableSource(statement.Predicate);
            if (statement.Alias != null)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467334));
                PrintNode(statement.Alias);
            }

            NewLine();
            // Each MergeWhenClause is handled by PrintMergeWhenClause. The false flag here matches
            // the one used for the actions inside each clause.
            PrintNewLineSeparatedList<MergeWhenClause>(statement.Actions, PrintMergeWhenClause, false);
            if (statement.Filter != null)
            {
                NewLine();
                PrintForClause(statement.Filter);
            }

            if (statement.Ordering != null)
            {
                NewLine();
                PrintColumnCollection(statement.Ordering);
            }

            if (statement.QueryOption != null)
            {
                NewLine();
                WriteOptionClause(statement.QueryOption);
            }
        }

        /// <summary>
        /// Writes a keyword followed by the table hints. The list flag is true here, unlike the
        /// drop and declare lists.
        /// </summary>
        private void PrintOptionClause(WithOptions options)
        {
            KeywordSpace(StringResolver.GetString(-322467341));
            PrintCommaSeparatedList<TableHintClause>(options.Elements, PrintTableHint, true);
        }

        /// <summary>
        /// Three clause shapes, chosen by GetMatchType. Matched puts its optional ThenAction inside
        /// an indented block, then a keyword and the matched actions one per line, indented.
        /// NotMatchedBySource writes its optional ElseAction inline and then indents its actions.
        /// NotMatchedByTarget indents a single insert part. Every BeginIndentedBlock is paired with
        /// an EndBlockTrimTab within the same case, so the level is balanced when this method
        /// returns.
        /// </summary>
        private void PrintMergeWhenClause(MergeWhenClause clause)
        {
            switch (clause.GetMatchType())
            {
                case MergeMatchType.Matched:
                    Keyword(StringResolver.GetString(-322467778));
                    if (clause.ThenAction != null)
                    {
                        BeginIndentedBlock();
                        KeywordSpaceBoth(StringResolver.GetString(-322467795));
                        PrintNode(clause.ThenAction);
                        EndBlockTrimTab();
                    }
                    // The space is written whether or not a ThenAction was printed, so the
                    // following keyword is always separated from the text before it.
                    Space();
                    Keyword(StringResolver.GetString(-322467805));
                    BeginIndentedBlock();
                    PrintNewLineSeparatedList<MergeAction>(clause.MatchedActions, PrintMergeUpdateOrDelete, false);
                    EndBlockTrimTab();
                    return;
                case MergeMatchType.NotMatchedBySource:
                    Keyword(StringResolver.GetString(-322467754));
                    if (clause.ElseAction != null)
                    {
                        KeywordSpaceBoth(StringResolver.GetString(-322467795));
                        PrintNode(clause.ElseAction);
                    }
                    KeywordSpaceBoth(StringResolver.GetString(-322467805));
                    BeginIndentedBlock();
                    PrintNewLineSeparatedList<MergeAction>(clause.NotMatchedActions, PrintMergeUpdateOrDelete, false);
                    EndBlockTrimTab();
                    return;
                case MergeMatchType.NotMatchedByTarget:
                    Keyword(StringResolver.GetString(-322467721));
                    if (clause.ElseAction != null)
                    {
                        KeywordSpaceBoth(StringResolver.GetString(-322467795));
                        PrintNode(clause.ElseAction);
                    }
                    BeginIndentedBlock();
                    KeywordSpace(StringResolver.GetString(-322467805));
                    PrintNotMatchedInsert(clause.Condition);
                    EndBlockTrimTab();
                    return;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes a keyword, then the column list only when Columns is not empty, followed by a
        /// line break. Then it writes either a single keyword for DefaultValues, or a keyword and
        /// the value expressions. Any other not-matched type throws after the columns have already
        /// been written.
        /// </summary>
        private void PrintNotMatchedInsert(MergeNotMatchedClause clause)
        {
            KeywordSpace(StringResolver.GetString(-322466924));
            if (clause.Columns.Any)
            {
                PrintCommaSeparatedList<FullyQualifiedNameNode>(clause.Columns, WriteMultiPartName, true);
                NewLine();
            }

            switch (clause.GetMergeNotMatchedType())
            {
                case MergeNotMatchedType.DefaultValues:
                    Keyword(StringResolver.GetString(-322466886));
                    return;
                case MergeNotMatchedType.Values:
                    KeywordSpace(StringResolver.GetString(-322466935));
                    PrintCommaSeparatedList<SqlExpression>(clause.Actions, PrintNode, true);
                    return;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Delete writes a single keyword. Set writes a keyword and a comma-separated list of
        /// assignments, each made of the target name, a space, the operator from GetOperatorType, a
        /// space and the value. Any other matched type throws.
        /// </summary>
        private void PrintMergeUpdateOrDelete(MergeAction action)
        {
            switch (action.GetMatchedType())
            {
                case MergeMatchedType.Delete:
                    Keyword(StringResolver.GetString(-322466860));
                    return;
                case MergeMatchedType.Set:
                    KeywordSpace(StringResolver.GetString(-322466905));
                    PrintCommaSeparatedList<AssignmentNode5>(action.Actions, assignment =>
                    {
                        WriteMultiPartName(assignment.Target);
                        Space();
                        PrintAssignmentOperator(assignment.GetOperatorType());
                        Space();
                        PrintNode(assignment.Value);
                    }, false);
                    return;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// When IsEnabled is true, a single keyword replaces the list of statement names. Otherwise
        /// the names are printed comma-separated. After a keyword, the target depends on
        /// GetTriggerOn: Head for Object, or a fixed keyword for Database or AllServer.
        /// PrintDatabaseTrigger below uses the same keys for those targets and differs only in its
        /// leading keyword and in using Body for the object target.
        /// </summary>
        private void PrintDdlTrigger(TriggerStatement4 statement)
        {
            KeywordSpace(StringResolver.GetString(-322466871));
            if (statement.IsEnabled())
            {
                Keyword(StringResolver.GetString(-322510090));
            }
            else
            {
                PrintCommaSeparatedList<FullyQualifiedNameNode>(statement.Statements, WriteMultiPartName, false);
            }

            Space();
            KeywordSpace(StringResolver.GetString(-322467334));
            switch (statement.GetTriggerOn())
            {
                case TriggerOnType.Object:
                    WriteMultiPartName(statement.Head);
                    return;
                case TriggerOnType.Database:
                    Keyword(StringResolver.GetString(-322466830));
                    return;
                case TriggerOnType.AllServer:
                    Keyword(StringResolver.GetString(-322466843));
                    return;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Same shape as PrintDdlTrigger, driven by GetEnabled and GetTriggerOnType. Any trigger
        /// target outside the three listed throws after the leading text has been written.
        /// </summary>
        private void PrintDatabaseTrigger(TriggerStatement statement)
        {
            KeywordSpace(StringResolver.GetString(-322467054));
            if (statement.GetEnabled())
            {
                Keyword(StringResolver.GetString(-322510090));
            }
            else
            {
                PrintCommaSeparatedList<FullyQualifiedNameNode>(statement.Statements, WriteMultiPartName, false);
            }

            Space();
            KeywordSpace(StringResolver.GetString(-322467334));
            switch (statement.GetTriggerOnType())
            {
                case TriggerOnType.Object:
                    WriteMultiPartName(statement.Body);
                    return;
                case TriggerOnType.Database:
                    Keyword(StringResolver.GetString(-322466830));
                    return;
                case TriggerOnType.AllServer:
                    Keyword(StringResolver.GetString(-322466843));
                    return;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes a keyword and SynonymName, then a second keyword and TargetName, all on one line
        /// with no optional parts.
        /// </summary>
        private void PrintNameAlias(CreateSynonymStatement statement)
        {
            KeywordSpace(StringResolver.GetString(-322467012));
            WriteMultiPartName(statement.SynonymName);
            Space();
            KeywordSpace(StringResolver.GetString(-322467031));
            WriteMultiPartName(statement.TargetName);
        }

        /// <summary>
        /// Writes a keyword and SequenceName. When Options is set, a keyword and the data type
        /// follow. Each entry in OptionList is then preceded by a space and written according to
        /// GetItemKind. Kinds that carry a value print a node after their keyword. Cache and
        /// Restart print their value only when it is set, and Restart puts a keyword in front of
        /// it.
        /// </summary>
        private void PrintSequenceDefinition(CreateSequenceStatement2 statement)
        {
            KeywordSpace(StringResolver.GetString(-322466977));
            WriteMultiPartName(statement.SequenceName);
            if (statement.Options != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467819));
                PrintDataType(statement.Options);
            }

            foreach (SequenceOptions item in statement.OptionList)
            {
                Space();
                switch (item.GetItemKind())
                {
                    case SequenceItemType.StartWith:
                        KeywordSpace(StringResolver.GetString(-322466999));
                        PrintNode(item.Increment);
                        break;
                    case SequenceItemType.Increment:
                        KeywordSpace(StringResolver.GetString(-322466954));
                        PrintNode(item.StartValue);
                        break;
                    case SequenceItemType.MinValue:
                        KeywordSpace(StringResolver.GetString(-322466971));
                        PrintNode(item.MaxValue);
                        break;
                    case SequenceItemType.NoMinValue:
                        Keyword(StringResolver.GetString(-322467180));
                        break;
                    case SequenceItemType.MaxValue:
                        KeywordSpace(StringResolver.GetString(-322467198));
                        PrintNode(item.MinValue);
                        break;
                    case SequenceItemType.NoMaxValue:
                        Keyword(StringResolver.GetString(-322467147));
                        break;
                    case SequenceItemType.Cache:
                        KeywordSpace(StringResolver.GetString(-322467165));
                        if (item.CycleOption != null)
                        {
                            PrintNode(item.CycleOption);
                        }
                        break;
                    case SequenceItemType.NoCache:
                        Keyword(StringResolver.GetString(-322467113));
                        break;
                    case SequenceItemType.Cycle:
                        Keyword(StringResolver.GetString(-322467130));
                        break;
                    case SequenceItemType.NoCycle:
                        Keyword(StringResolver.GetString(-322467078));
                        break;
                    case SequenceItemType.Restart:
                        KeywordSpace(StringResolver.GetString(-322467091));
                        if (item.CacheSize != null)
                        {
                            KeywordSpace(StringResolver.GetString(-322467341));
                            PrintNode(item.CacheSize);
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Writes nothing. The EmptyStatement path relies entirely on PrintStatement to emit its
        /// terminator and line break.
        /// </summary>
        private static void PrintNothing()
        {
        }

        /// <summary>
        /// Writes two keywords, then Child as an identifier after a space, only when Child is set.
        /// </summary>
        private void PrintReturnStatement(SingleChildStatement5 statement)
        {
            KeywordSpace(StringResolver.GetString(-322467297));
            Keyword(StringResolver.GetString(-322467310));
            if (statement.Child == null)
            {
                return;
            }

            Space();
            PrintIdentifier(statement.Child);
        }

        /// <summary>
        /// Writes two keywords and the Header name. Only when Statements is not empty does it add a
        /// keyword and two opening parentheses, separated by a keyword, then the items, then two
        /// closing parentheses. The parentheses must stay balanced if the layout changes. For
        /// example, items 2 and the range 4 to 6 come out as 2 and then 4, a keyword, 6,
        /// comma-separated inside both parentheses.
        /// </summary>
        private void PrintTruncateTable(CompoundStatement2 statement)
        {
            KeywordSpace(StringResolver.GetString(-322446982));
            KeywordSpace(StringResolver.GetString(-322534166));
            WriteMultiPartName(statement.Header);
            if (statement.Statements.Any)
            {
                KeywordSpaceBoth(StringResolver.GetString(-322467341));
                PrintOpenParen();
                KeywordSpace(StringResolver.GetString(-322467328));
                PrintOpenParen();
                PrintCommaSeparatedList<TruncateItemNode>(statement.Statements, item =>
                {
                    // Each item is either a single partition expression taken from Operand, or a
                    // range taken from Target and printed by PrintPartitionRange. Any other item
                    // type throws partway through the list.
                    switch (item.GetItemType())
                    {
                        case TruncateItemType.PartitionNumberExpression:
                            PrintNode(item.Operand);
                            return;
                        case TruncateItemType.Range:
                            PrintPartitionRange(item.Target);
                            return;
                        default:
                            throw new ArgumentOutOfRangeException();
                    }
                }, false);
                PrintCloseParen();
                PrintCloseParen();
            }
        }

        /// <summary>
        /// Writes First, a keyword with spaces on both sides, and Second. Both ends are required.
        /// </summary>
        private void PrintPartitionRange(TwoOperandNode2 range)
        {
            PrintNode(range.First);
            KeywordSpaceBoth(StringResolver.GetString(-322467279));
            PrintNode(range.Second);
        }

        /// <summary>
        /// Writes two keywords and ThenStatement as an identifier. ElseStatement, preceded by a
        /// space and its keyword, follows only when it is set. The first keyword key is shared with
        /// PrintCreateUserStatement.
        /// </summary>
        private void PrintPermissionClause(TwoBranchStatement statement)
        {
            KeywordSpace(StringResolver.GetString(-322467290));
            KeywordSpace(StringResolver.GetString(-322467237));
            PrintIdentifier(statement.ThenStatement);
            if (statement.ElseStatement != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467250));
                PrintIdentifier(statement.ElseStatement);
            }
        }

        /// <summary>
        /// After two keywords and the name, GetUserTypeKind decides the source part. The three From
        /// forms with a source print a keyword and DefaultValue. FromExternalProvider and
        /// WithoutLogin print only a keyword. WindowsPrincipal prints CheckValue, then the same
        /// keyword key as FromLogin, then Extra. Any other kind throws before the optional trailing
        /// assignment.
        /// </summary>
        private void PrintCreateUserStatement(CreateUserTypeStatement statement)
        {
            KeywordSpace(StringResolver.GetString(-322467290));
            KeywordSpace(StringResolver.GetString(-322464871));
            PrintIdentifier(statement.Name);
            switch (statement.GetUserTypeKind())
            {
                case CreateUserType.FromLogin:
                    KeywordSpaceBoth(StringResolver.GetString(-322467206));
                    PrintIdentifier(statement.DefaultValue);
                    break;
                case CreateUserType.FromCertificate:
                    KeywordSpaceBoth(StringResolver.GetString(-322467221));
                    PrintIdentifier(statement.DefaultValue);
                    break;
                case CreateUserType.FromAsymmetricKey:
                    KeywordSpaceBoth(StringResolver.GetString(-322466414));
                    PrintIdentifier(statement.DefaultValue);
                    break;
                case CreateUserType.FromExternalProvider:
                    KeywordSpaceBoth(StringResolver.GetString(-322466376));
                    break;
                case CreateUserType.WithoutLogin:
                    KeywordSpaceBoth(StringResolver.GetString(-322466339));
                    break;
                case CreateUserType.WindowsPrincipal:
                    Space();
                    PrintIdentifier(statement.CheckValue);
                    KeywordSpaceBoth(StringResolver.GetString(-322467206));
                    PrintIdentifier(statement.Extra);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }

            // BaseType is written as a keyword, an equals sign and an identifier after a space,
            // whichever kind was chosen above.
            if (statement.BaseType != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322466359));
                Eq();
                PrintIdentifier(statement.BaseType);
            }
        }

        /// <summary>
        /// Writes a keyword, then the wait form chosen by GetWaitForType. Delay prints Target and
        /// Time prints Condition, each after a keyword. Receive and GetConversationGroup wrap a
        /// nested statement in parentheses. Body goes after a keyword on a new line, only when set.
        /// Any other wait form throws.
        /// </summary>
        private void PrintWaitForStatement(WaitForStatement statement)
        {
            KeywordSpace(StringResolver.GetString(-322466321));
            switch (statement.GetWaitForType())
            {
                case WaitForType.Delay:
                    KeywordSpace(StringResolver.GetString(-322466335));
                    PrintNode(statement.Target);
                    break;
                case WaitForType.Time:
                    KeywordSpace(StringResolver.GetString(-322533912));
                    PrintNode(statement.Condition);
                    break;
                case WaitForType.Receive:
                    PrintOpenParen();
                    // PrintReceiveStatement opens an indented block it never closes, so the
                    // closing parenthesis and any Body are written at the deeper level until
                    // PrintStatement restores the saved level.
                    PrintReceiveStatement(statement.Timeout);
                    PrintCloseParen();
                    break;
                case WaitForType.GetConversationGroup:
                    PrintOpenParen();
                    PrintGetConversationGroup(statement.Delay);
                    PrintCloseParen();
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }

            if (statement.Body != null)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322466539));
                PrintNode(statement.Body);
            }
        }

        /// <summary>
        /// Writes a keyword and, when set, Source in parentheses. It then starts an indented block
        /// and writes the column expressions separated by comma and line break. Filter, after a
        /// keyword, and Alias, through PrintCheckConstraintBody, each follow on a new line only
        /// when set. No EndBlock call follows, so the indentation stays open until PrintStatement
        /// restores its saved level.
        /// </summary>
        private void PrintReceiveStatement(ForStatement statement)
        {
            KeywordSpace(StringResolver.GetString(-322466553));
            if (statement.Source != null)
            {
                PrintOpenParen();
                PrintNode(statement.Source);
                PrintCloseParen();
            }

            BeginIndentedBlock();
            PrintCommaNewLineSeparatedList<AssignmentNode2>(statement.Items, PrintColumnExpression, false);
            if (statement.Filter != null)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467810));
                PrintIdentifier(statement.Filter);
            }

            if (statement.Alias != null)
            {
                NewLine();
                PrintCheckConstraintBody(statement.Alias);
            }
        }

        /// <summary>
        /// Writes a keyword and Second as an identifier, then starts an indented block and writes a
        /// keyword with First as a multi-part name. The block is left open and is undone only by
        /// the level restore in PrintStatement.
        /// </summary>
        private void PrintGetConversationGroup(TwoPartStatement2 statement)
        {
            KeywordSpace(StringResolver.GetString(-322466503));
            PrintIdentifier(statement.Second);
            BeginIndentedBlock();
            KeywordSpace(StringResolver.GetString(-322466470));
            WriteMultiPartName(statement.First);
        }

        /// <summary>
        /// Writes two blocks of the same shape. Each block has an opening keyword pair, its nested
        /// statements indented through PrintStatement, EndBlockTrimTab, and a closing keyword pair
        /// that reuses the opening pair's second key. Each nested statement ends with its own
        /// terminator and line break. An empty Body or Handler puts the closing pair directly after
        /// the opening one.
        /// </summary>
        private void PrintTryCatchStatement(BlockStatement statement)
        {
            KeywordSpace(StringResolver.GetString(-322466479));
            Keyword(StringResolver.GetString(-322466491));
            BeginIndentedBlock();
            foreach (Statement bodyStatement in statement.Body)
            {
                PrintStatement(bodyStatement);
            }
            EndBlockTrimTab();
            KeywordSpace(StringResolver.GetString(-322466437));
            Keyword(StringResolver.GetString(-322466491));
            // Separates the two blocks. The second block's closing pair gets no line break here,
            // because PrintStatement adds the terminator and line break after this method returns.
            NewLine();

            KeywordSpace(StringResolver.GetString(-322466479));
            Keyword(StringResolver.GetString(-322466447));
            BeginIndentedBlock();
            foreach (Statement handlerStatement in statement.Handler)
            {
                PrintStatement(handlerStatement);
            }
            EndBlockTrimTab();
            KeywordSpace(StringResolver.GetString(-322466437));
            Keyword(StringResolver.GetString(-322466447));
        }

        /// <summary>
        /// Writes a single resolved keyword and ignores everything else on the node.
        /// </summary>
        private void PrintKeywordOnly(EmptyStatementNode statement)
        {
            Keyword(StringResolver.GetString(-322466459));
        }

        /// <summary>
        /// Writes a keyword, then Content after a space, only when Content is set.
        /// </summary>
        private void PrintGotoLabel(CheckpointStatement statement)
        {
            Keyword(StringResolver.GetString(-322466666));
            if (statement.Content != null)
            {
                Space();
                PrintNode(statement.Content);
            }
        }

        /// <summary>
        /// Writes a keyword, a second keyword when GetFlagged is true (the same key
        /// PrintTableOptions uses for IsIfExists), then each item through PrintDeclareItem, in list
        /// order, separated by commas.
        /// </summary>
        private void PrintDeclareStatement(DropIndexStatement statement)
        {
            KeywordSpace(StringResolver.GetString(-322466681));
            if (statement.GetFlagged())
            {
                KeywordSpace(StringResolver.GetString(-322464176));
            }
            PrintCommaSeparatedList<RangeNode>(statement.Items, PrintDeclareItem, false);
        }

        /// <summary>
        /// Always writes Start. End, preceded by a keyword, is written only when set. The Items
        /// list, preceded by a keyword with a space before it, is printed only inside that branch,
        /// so Items are dropped whenever End is null.
        /// </summary>
        private void PrintDeclareItem(RangeNode range)
        {
            WriteMultiPartName(range.Start);
            if (range.End != null)
            {
                KeywordSpaceBoth(StringResolver.GetString(-322467334));
                WriteMultiPartName(range.End);
                if (range.Items.Any)
                {
                    KeywordSpaceBefore(StringResolver.GetString(-322467341));
                    PrintCommaSeparatedList<DropClusteredIndexNode>(range.Items, PrintUnsupportedItem, true);
                }
            }
        }

        /// <summary>
        /// Writes a keyword, Name, and the Options list when it is not empty. The optional
        /// ColumnSpec goes on a new line through PrintWithClause. A keyword then stands alone on
        /// its own line, followed by Select on the next line. Select is rendered by
        /// PrintMergeOutput, the same writer PrintStatement uses for a SelectStatement, so the body
        /// looks like a standalone statement but without its own terminator.
        /// </summary>
        private void PrintProcedureDefinition(CreateViewStatement3 statement)
        {
            KeywordSpace(StringResolver.GetString(-322466636));
            PrintNode(statement.Name);
            if (statement.Options.Any)
            {
                Space();
                PrintCommaSeparatedList<SimpleName>(statement.Options, PrintIdentifier, true);
            }

            if (statement.ColumnSpec != null)
            {
                NewLine();
                PrintWithClause(statement.ColumnSpec);
            }

            NewLine();
            Keyword(StringResolver.GetString(-322467819));
            NewLine();
            PrintMergeOutput(statement.Select);
            // When GetIsWithCheck is true, three keywords go on a final new line. They are written
            // before PrintStatement trims the text and adds the terminator.
            if (statement.GetIsWithCheck())
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467341));
                KeywordSpace(StringResolver.GetString(-322466654));
                Keyword(StringResolver.GetString(-322466602));
            }
        }

        /// <summary>
        /// Writes a keyword followed by the entries as a comma-separated list, each rendered by
        /// WriteViewAttribute.
        /// </summary>
        private void PrintWithClause(ExpressionList list)
        {
            KeywordSpace(StringResolver.GetString(-322467341));
            PrintCommaSeparatedList<ViewAttributeNode>(list.Entries, WriteViewAttribute, false);
        }
    }
}
