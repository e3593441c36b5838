/*
 * Renders parsed statement nodes back to text through output helpers inherited from
 * BaseStringOutput. PrintStatement is the single entry point. It notes the current indent level,
 * picks a printer by the node's runtime type, and then restores that level. It also trims trailing
 * whitespace, calls TrimTrailingSemicolon, appends a resolver string for most kinds and starts a
 * new line. The per-kind printers write only the statement body and rely on that shared cleanup;
 * some open an indented block and never close it. Block printers call PrintStatement again for
 * every nested statement, so the cleanup also runs once per nested statement. Keywords come either
 * as literals or from numeric StringResolver keys, and several printers share keys.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.FabricWarehouse;
using System;
using System.Linq;
using Util.Extensions;

namespace Parser.TSQL.FabricWarehouse
{
    public partial class StringOutput : BaseStringOutput
    {
        public StringOutput() : base()
        {
        }

        protected override void PrintStatement(AstNode stmt)
        {
            // The level is captured before any printer runs so SetIndentLevel can restore it
            // afterwards. Without this, printers that call OpenIndentedBlock without a matching
            // TrimLastTab, such as PrintReceiveStatement and PrintGetConversationGroup, would
            // leave every later statement indented one step deeper.
            var level = Level;
            // C# tests type patterns from top to bottom and takes the first match. If one node
            // type derives from another that is listed later, the earlier case wins, so moving a
            // case can silently change which printer runs.
            switch (stmt)
            {
                case SelectStatement selectStatement:
                    PrintMergeStatement(selectStatement);
                    break;
                case UpdateStatement2 updateStatement:
                    PrintUpdateStatement(updateStatement);
                    break;
                case InsertStatement insertStatement:
                    PrintCreateIndex(insertStatement);
                    break;
                case DeleteStatement deleteStatement:
                    PrintCreateStatistics(deleteStatement);
                    break;
                // The node itself is not passed on, so whatever PrintKeywordSpaceOnly writes is
                // the whole body. This kind is also exempt from the closing string further down.
                case PassThroughStatement:
                    PrintKeywordSpaceOnly();
                    break;
                case ExecuteAsStatement executeAsStatement:
                    PrintExecuteStatement(executeAsStatement);
                    break;
                case TableActionStatement tableActionStatement:
                    PrintMessageStatement(tableActionStatement);
                    break;
                case WrappedNode3 wrappedNode:
                    PrintSetStatement(wrappedNode);
                    break;
                case DeclareVariableStatement declareVariableStatement:
                    PrintCursorDeclaration(declareVariableStatement);
                    break;
                case DropIndexStatement dropIndexStatement:
                    PrintDeclareList(dropIndexStatement);
                    break;
                case CreateTableStatement3 createTableStatement:
                    // The true argument distinguishes this path from PrintDeclaration, which
                    // prints the same node type with false.
                    PrintCreateTable(createTableStatement, true);
                    break;
                case CreateProcedureStatement createProcedureStatement:
                    PrintCreateView(createProcedureStatement);
                    break;
                case CreateFunctionStatement createFunctionStatement:
                    PrintCreateProcedure(createFunctionStatement);
                    break;
                case CopyIntoStatement copyIntoStatement:
                    PrintAddFile(copyIntoStatement);
                    break;
                case CreateTriggerStatement createTriggerStatement:
                    PrintCreateTrigger(createTriggerStatement);
                    break;
                case AlterIndexStatement2 alterIndexStatement:
                    PrintCreateIndex(alterIndexStatement);
                    break;
                case CreateSynonymStatement createSynonymStatement:
                    PrintRenameStatement(createSynonymStatement);
                    break;
                case CreateViewStatement3 createViewStatement:
                    PrintProcedureDefinition(createViewStatement);
                    break;
                case AlterTableStatement3 alterTableStatement:
                    PrintAlterTable(alterTableStatement);
                    break;
                case CompoundStatement8 compoundStatement:
                    PrintCreateFunction(compoundStatement);
                    break;
                case CreateFunctionStatement2 createFunctionStatement2:
                    PrintAlterProcedure(createFunctionStatement2);
                    break;
                case TriggerStatement2 triggerStatement2:
                    PrintAlterTrigger(triggerStatement2);
                    break;
                case FlaggedStatement5 flaggedStatement5:
                    PrintCreateView(flaggedStatement5);
                    break;
                case TwoBranchStatement twoBranchStatement:
                    PrintRoleMember(twoBranchStatement);
                    break;
                case CreateUserTypeStatement createUserTypeStatement:
                    PrintCreateUser(createUserTypeStatement);
                    break;
                case CreateStatementNode createStatementNode:
                    PrintUnimplementedStatement(createStatementNode);
                    break;
                case StatementBlock3 statementBlock:
                    PrintBeginEndBlock(statementBlock);
                    break;
                case IfElseStatement ifElseStatement:
                    PrintSetVariable(ifElseStatement);
                    break;
                case StatementList statementList:
                    PrintKeywordExpressionList(statementList);
                    break;
                case NegatableStatement negatableStatement:
                    PrintKeywordIdentifierOptionalClause(negatableStatement);
                    break;
                case FetchStatement fetchStatement:
                    PrintFetch(fetchStatement);
                    break;
                case ComparisonStatement comparisonStatement:
                    PrintKeywordIdentifierPairClause(comparisonStatement);
                    break;
                case FlaggedStatement2 flaggedStatement2:
                    PrintKeywordIdentifierClause(flaggedStatement2);
                    break;
                case ConditionalStatement7 conditionalStatement:
                    PrintKeywordExpressionStatement(conditionalStatement);
                    break;
                case PlainStatement2 plainStatement2:
                    PrintSimpleKeywordB(plainStatement2);
                    break;
                case PlainStatement plainStatement:
                    PrintSimpleKeywordA(plainStatement);
                    break;
                case SingleExpressionStatement singleExpressionStatement:
                    PrintOptionalExpressionClause(singleExpressionStatement);
                    break;
                case RaiseErrorStatement raiseErrorStatement:
                    PrintRaiseError(raiseErrorStatement);
                    break;
                case MergeStatement8 mergeStatement:
                    PrintCreateFunction(mergeStatement);
                    break;
                case TableDefinitionStatement tableDefinitionStatement:
                    PrintCopyInto(tableDefinitionStatement);
                    break;
                case SingleChildStatement4 singleChildStatement4:
                    PrintNameWithSuffix(singleChildStatement4);
                    break;
                case ExpressionStatement3 expressionStatement:
                    PrintNameClause(expressionStatement);
                    break;
                case BoolOptionStatement boolOptionStatement:
                    PrintColumnReference(boolOptionStatement);
                    break;
                case BlockStatement blockStatement:
                    PrintIfElseBlock(blockStatement);
                    break;
                case CommitTransaction commitTransaction:
                    PrintSchemaAuthorization(commitTransaction);
                    break;
                case SingleChildStatement5 singleChildStatement5:
                    PrintGoto(singleChildStatement5);
                    break;
                case PrintStatement printStatement:
                    PrintOwnerClause(printStatement);
                    break;
                case PrivilegeStatement3 privilegeStatement:
                    PrintRevokeStatement(privilegeStatement);
                    break;
                case GrantStatement3 grantStatement:
                    PrintGrantStatement(grantStatement);
                    break;
                case FlaggedStatement4 flaggedStatement4:
                    PrintViewOption(flaggedStatement4);
                    break;
                case CheckpointStatement checkpointStatement:
                    PrintReturn(checkpointStatement);
                    break;
                case EmptyStatementNode emptyStatementNode:
                    PrintBreakStatement(emptyStatementNode);
                    break;
                case WaitForStatement waitForStatement:
                    PrintWaitFor(waitForStatement);
                    break;
                case FlaggedStatement3 flaggedStatement3:
                    PrintKeywordNamedClause(flaggedStatement3);
                    break;
                case CompoundStatement2 compoundStatement2:
                    PrintTruncateWithPartitions(compoundStatement2);
                    break;
                // Nothing is written for the node itself, yet the closing string and new line are
                // still appended below, so an empty statement still produces a terminated line of
                // its own.
                case EmptyStatement:
                    PrintNoOp();
                    break;
                case TriggerStatement4 triggerStatement4:
                    PrintDdlTrigger(triggerStatement4);
                    break;
                case TriggerStatement triggerStatement:
                    PrintDatabaseTrigger(triggerStatement);
                    break;
                case DbccStatement2 dbccStatement:
                    PrintUnimplementedStatement(dbccStatement);
                    break;
                case ContainerStatement containerStatement:
                    PrintUseDatabase(containerStatement);
                    break;
                case TableDefinitionStatement2 tableDefinitionStatement2:
                    PrintCreateStatistics(tableDefinitionStatement2);
                    break;
                case DelimitedStatement delimitedStatement:
                    PrintTripleArguments(delimitedStatement);
                    break;
                case DropStatement dropStatement:
                    PrintGrantList(dropStatement);
                    break;
                case OptionStatement optionStatement:
                    PrintRevokeList(optionStatement);
                    break;
                case OptionStatement2 optionStatement2:
                    PrintDenyList(optionStatement2);
                    break;
                // Printed inline rather than through a helper. It writes a resolver string, then
                // Text2 as a table reference when Text2 is present. When Target is present it adds
                // a second resolver string followed by the target's name, then a new line. Either
                // part may be absent, which leaves just the leading string.
                case CommentStatement2 commentStatement:
                    Out(StringResolver.GetString(-322568752));
                    if (commentStatement.Text2 != null)
                        FormatTableReference(commentStatement.Text2);
                    var target = commentStatement.Target;
                    if (target != null)
                    {
                        Out(StringResolver.GetString(-322466695));
                        Out(target.GetName());
                    }
                    NewLine();
                    break;
                case NamePairNode namePairNode:
                    PrintTextBlock(namePairNode);
                    break;
                default:
                    // Any node type not listed above stops printing with an exception, so a new
                    // statement node needs a case here before it can be rendered.
                    throw new ArgumentOutOfRangeException("Unknown Statement: " + stmt);
            }
            // Restores the level saved on entry, which undoes any indentation the chosen printer
            // opened but did not close.
            SetIndentLevel(level);
            // Trimming runs before the closing string is appended. This places the string directly
            // after the last visible token rather than after spaces or new lines a printer left
            // behind.
            TrimWhiteSpace();
            // An EmptyStatement writes no text, so any trailing text at this point belongs to the
            // previous output; TrimTrailingSemicolon is skipped for that kind.
            if (stmt is not EmptyStatement)
                TrimTrailingSemicolon();
            // PassThroughStatement, PlainStatement2, PlainStatement, SingleExpressionStatement,
            // SingleChildStatement4 and NamePairNode get no closing string. Every other kind
            // receives it, including EmptyStatement and nested statements printed from a block.
            // Because an `is not` pattern is false for derived types too, a subtype of any listed
            // kind is also exempt.
            if (stmt is not PassThroughStatement and not PlainStatement2 and not PlainStatement and not SingleExpressionStatement and not SingleChildStatement4 and not NamePairNode)
                Out(StringResolver.GetString(-322463873));
            // Every statement ends on its own line, which lets block printers write their closing
            // keywords straight after the nested statements.
            NewLine();
        }

        /// <summary>
        /// Writes a resolver string and an optional trimmed right name. It then writes the left
        /// name one line at a time, each on a fresh line after a resolver prefix, and ends with a
        /// closing resolver string on its own line. The left name first goes through one
        /// resolver-key replacement, and then every carriage return becomes a line feed before
        /// splitting. For example, "a\rb" yields the two lines "a" and "b". A trailing line break
        /// leaves a final empty element and therefore an empty prefixed line, and an empty left
        /// name gives one empty line. GetLeftName must not return null, because Replace is called
        /// on it directly.
        /// </summary>
        private void PrintTextBlock(NamePairNode a)
        {
            Out(StringResolver.GetString(-322464192));
            // A right name that is null, empty or whitespace-only is skipped entirely; otherwise
            // it is trimmed and joined to its separator string in a single Out call.
            if (!string.IsNullOrWhiteSpace(a.GetRightName()))
                Out(StringResolver.GetString(-322508289) + a.GetRightName().Trim());
            foreach (var line in a.GetLeftName()
                         .Replace(StringResolver.GetString(-322508300), StringResolver.GetString(-322508307))
                         .Replace('\r', '\n')
                         .Split('\n'))
            {
                NewLine();
                Out(StringResolver.GetString(-322467427) + line);
            }
            NewLine();
            Out(StringResolver.GetString(-322467437));
        }

        /// <summary>
        /// Prints the same node type as the dispatcher's CreateTableStatement3 case, but passes
        /// false as the second argument. Because it bypasses PrintStatement, it adds no level
        /// restore, closing string or new line.
        /// </summary>
        internal void PrintDeclaration(CreateTableStatement3 a)
        {
            PrintCreateTable(a, false);
        }

        /// <summary>
        /// Writes the leading keyword, then a second keyword only when IsIfExists is true, then
        /// every DropTargets entry as a table reference, comma-separated with false as the list
        /// flag. The optional keyword uses the same resolver key as the flag-controlled keyword in
        /// PrintRevokeList, PrintDenyList and PrintDeclareList.
        /// </summary>
        private void PrintGrantList(DropStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322464221));
            if (a.IsIfExists())
                KeywordSpace(StringResolver.GetString(-322464176));
            this.PrintCommaSeparatedList(a.DropTargets, FormatTableReference, false);
        }

        /// <summary>
        /// Has the same shape as PrintGrantList with a different leading keyword. GetIsEnabled
        /// controls the shared optional keyword, and Options are written as table references.
        /// </summary>
        private void PrintRevokeList(OptionStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322568947));
            if (a.GetIsEnabled())
                KeywordSpace(StringResolver.GetString(-322464176));
            this.PrintCommaSeparatedList(a.Options, FormatTableReference, false);
        }

        private void PrintTruncateSingle(CompoundStatement2 a)
        {
            KeywordSpace(StringResolver.GetString(-322568899));
            FormatTableReference(a.Header);
        }

        /// <summary>
        /// Has the same shape again, but GetExclusive controls the optional keyword and Options go
        /// through PrintIdentifier instead of FormatTableReference.
        /// </summary>
        private void PrintDenyList(OptionStatement2 a)
        {
            KeywordSpace(StringResolver.GetString(-322568922));
            if (a.GetExclusive())
                KeywordSpace(StringResolver.GetString(-322464176));
            this.PrintCommaSeparatedList(a.Options, PrintIdentifier, false);
        }

        /// <summary>
        /// Open acts as the switch for the argument part. When Open is null, only the keyword is
        /// written and Body and Close are ignored. When Open is set, all three are written in the
        /// order Open, Body, Close with comma separators, so Body and Close are expected to be
        /// non-null in that case.
        /// </summary>
        private void PrintTripleArguments(DelimitedStatement a)
        {
            Keyword(StringResolver.GetString(-322467405));
            if (a.Open == null)
                return;
            Space();
            FormatExpression(a.Open);
            CommaSpace();
            FormatExpression(a.Body);
            CommaSpace();
            FormatExpression(a.Close);
        }

        /// <summary>
        /// The output order is keyword, TableName, ON, TableOptions, then Columns as an identifier
        /// list with true as the list flag. A non-null TableComment adds a new line and an
        /// into-clause. A non-empty Indexes collection adds a new line, WITH, and each entry
        /// through PrintStatisticsOption, comma-separated.
        /// </summary>
        private void PrintCreateStatistics(TableDefinitionStatement2 a)
        {
            KeywordSpace(StringResolver.GetString(-322467374));
            PrintIdentifier(a.TableName);
            KeywordSpaceBoth("ON");
            FormatTableReference(a.TableOptions);
            Space();
            this.PrintCommaSeparatedList(a.Columns, PrintIdentifier, true);
            if (a.TableComment != null)
            {
                NewLine();
                PrintIntoClause(a.TableComment);
            }
            // An empty Indexes collection leaves out the whole WITH clause rather than printing
            // WITH with nothing after it.
            if (a.Indexes.Any)
            {
                NewLine();
                KeywordSpace("WITH");
                this.PrintCommaSeparatedList(a.Indexes, PrintStatisticsOption, false);
            }
        }

        /// <summary>
        /// The node is wrapped in an OutputState together with this printer so that PrintAssignment
        /// can receive both by reference. Each option kind reads a different field: Primary for
        /// MaxDop, Value for PageCount, ExtraValue for RowCount, Secondary for Sample, Extra for
        /// StatsStream and Flag for Incremental. NoRecompute writes only its keyword, and an
        /// unknown option kind throws ArgumentOutOfRangeException.
        /// </summary>
        private void PrintStatisticsOption(StatisticsNode a)
        {
            var state = new OutputState { Target = a, Output = this };
            switch (state.Target.GetStatisticsOption())
            {
                case StatisticsOptionType.FullScan:
                    Keyword(StringResolver.GetString(-322467354));
                    // FullScan writes its keyword and then hands the state to PrintAssignment,
                    // whose output follows the keyword directly with no space written here.
                    PrintAssignment(ref state);
                    return;
                case StatisticsOptionType.Incremental:
                    KeywordSpace(StringResolver.GetString(-322467559));
                    PrintOnOffOption(state.Target.Flag);
                    return;
                case StatisticsOptionType.MaxDop:
                    Keyword(StringResolver.GetString(-322467577));
                    Eq();
                    FormatExpression(state.Target.Primary);
                    return;
                case StatisticsOptionType.NoRecompute:
                    Keyword(StringResolver.GetString(-322467528));
                    return;
                case StatisticsOptionType.PageCount:
                    Keyword(StringResolver.GetString(-322467546));
                    Eq();
                    FormatExpression(state.Target.Value);
                    return;
                case StatisticsOptionType.RowCount:
                    Keyword(StringResolver.GetString(-322467498));
                    Eq();
                    FormatExpression(state.Target.ExtraValue);
                    return;
                // Sample writes its keyword, the Secondary expression, then a unit keyword chosen
                // by GetSampleType, and finally PrintAssignment. A sample type other than Percent
                // or Rows throws before PrintAssignment is reached.
                case StatisticsOptionType.Sample:
                    KeywordSpace(StringResolver.GetString(-322467511));
                    FormatExpression(state.Target.Secondary);
                    switch (state.Target.GetSampleType())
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
                    FormatExpression(state.Target.Extra);
                    return;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Maps the node's on/off value to a keyword: On writes the literal ON, Off comes from the
        /// resolver, and any other value throws.
        /// </summary>
        private void PrintOnOffOption(OnOffOptionNode a)
        {
            switch (a.GetOnOff())
            {
                case OnOffType.Off:
                    Keyword(StringResolver.GetString(-322467698));
                    return;
                case OnOffType.On:
                    Keyword("ON");
                    return;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes a resolver keyword followed by TargetName as a table reference.
        /// </summary>
        private void PrintUseDatabase(ContainerStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322467708));
            FormatTableReference(a.TargetName);
        }

        /// <summary>
        /// Writes a keyword and a parenthesised argument list: Owner, the IndexColumns list,
        /// Filegroup, then the optional PartitionScheme with a resolver keyword and the optional
        /// Compression. Each optional part is preceded by its own comma. The list flag is true only
        /// when there is more than one column, so three columns pass true and one column passes
        /// false. The optional parts are independent, so Compression can appear without
        /// PartitionScheme. Filegroup has no null check and is always passed to FormatExpression.
        /// </summary>
        private void PrintBulkInsert(IndexDefinition2 a)
        {
            Keyword(StringResolver.GetString(-322467677));
            OpenParenthesis();
            FormatTableReference(a.Owner);
            CommaSpace();
            this.PrintCommaSeparatedList(a.IndexColumns, FormatColumnDefinition, a.IndexColumns.Count > 1);
            CommaSpace();
            FormatExpression(a.Filegroup);
            if (a.PartitionScheme != null)
            {
                CommaSpace();
                KeywordSpace(StringResolver.GetString(-322467633));
                FormatExpression(a.PartitionScheme);
            }
            if (a.Compression != null)
            {
                CommaSpace();
                FormatExpression(a.Compression);
            }
            CloseParenthesis();
        }

        /// <summary>
        /// Mirrors PrintBulkInsert field for field on a different node. It writes Table, Items,
        /// FirstBound, then an optional SecondBound with the same resolver keyword and an optional
        /// ThirdBound. The list flag follows Items.Count &gt; 1, so two items give true and one
        /// gives false.
        /// </summary>
        private void PrintBulkInsertOptions(TableOptionsNode3 a)
        {
            Keyword(StringResolver.GetString(-322467586));
            OpenParenthesis();
            FormatTableReference(a.Table);
            CommaSpace();
            this.PrintCommaSeparatedList(a.Items, FormatColumnDefinition, a.Items.Count > 1);
            CommaSpace();
            FormatExpression(a.FirstBound);
            if (a.SecondBound != null)
            {
                CommaSpace();
                KeywordSpace(StringResolver.GetString(-322467633));
                FormatExpression(a.SecondBound);
            }
            if (a.ThirdBound != null)
            {
                CommaSpace();
                FormatExpression(a.ThirdBound);
            }
            CloseParenthesis();
        }

        /// <summary>
        /// The clauses come out in a fixed order. First come the optional Target as a query clause,
        /// then MERGE, then the optional WhenMatched hint clause and its new line. Next are a
        /// resolver keyword and Source, the optional WhenNotMatched on a new line, and the optional
        /// AS with Subquery. After that, USING with Predicate as a table source is written on a new
        /// line. Alias, when present, becomes the ON condition; then the Actions follow one per
        /// line, and Filter, Ordering and QueryOption each come on a new line when set.
        /// </summary>
        private void PrintCreateFunction(MergeStatement8 a)
        {
            if (a.Target != null)
                FormatQueryClause(a.Target);
            KeywordSpace("MERGE");
            if (a.WhenMatched != null)
            {
                PrintTableHintClause(a.WhenMatched);
                NewLine();
            }
            KeywordSpace(StringResolver.GetString(-322467810));
            FormatTableReference(a.Source);
            if (a.WhenNotMatched != null)
            {
                NewLine();
                PrintOutputClause(a.WhenNotMatched);
            }
            if (a.Subquery != null)
            {
                Space();
                KeywordSpace("AS");
                PrintIdentifier(a.Subquery);
            }
            NewLine();
            KeywordSpace("USING");
            WriteTableSource(a.Predicate);
            if (a.Alias != null)
            {
                NewLine();
                KeywordSpace("ON");
                FormatExpression(a.Alias);
            }
            NewLine();
            // Actions has no emptiness check, so an empty list still leaves the new line written
            // before it.
            this.PrintNewLineSeparatedList(a.Actions, PrintMergeWhenClause, false);
            if (a.Filter != null)
            {
                NewLine();
                FormatForClause(a.Filter);
            }
            if (a.Ordering != null)
            {
                NewLine();
                PrintTableHints(a.Ordering);
            }
            if (a.QueryOption != null)
            {
                NewLine();
                WriteOptionClause(a.QueryOption);
            }
        }

        /// <summary>
        /// Writes WITH and then each element through PrintTableHint, with true as the list flag.
        /// </summary>
        private void PrintOutputClause(WithOptions a)
        {
            KeywordSpace("WITH");
            this.PrintCommaSeparatedList(a.Elements, PrintTableHint, true);
        }

        /// <summary>
        /// Each branch writes its own header, an optional AND condition, THEN and the actions.
        /// Every OpenIndentedBlock is paired with a TrimLastTab, so the clause finishes at the
        /// indentation it started at. An unknown match type throws.
        /// </summary>
        private void PrintMergeWhenClause(MergeWhenClause a)
        {
            switch (a.GetMatchType())
            {
                case MergeMatchType.Matched:
                    Keyword("WHEN MATCHED");
                    // For a matched clause the extra condition comes from ThenAction. It is
                    // printed inside its own indented block, which TrimLastTab closes again before
                    // THEN is written, so THEN returns to the clause's level.
                    if (a.ThenAction != null)
                    {
                        OpenIndentedBlock();
                        KeywordSpaceBoth("AND");
                        FormatExpression(a.ThenAction);
                        TrimLastTab();
                    }
                    Space();
                    Keyword("THEN");
                    OpenIndentedBlock();
                    this.PrintNewLineSeparatedList(a.MatchedActions, PrintMergeMatchedAction, false);
                    TrimLastTab();
                    break;

                // This branch reads its condition from ElseAction and its actions from
                // NotMatchedActions, not from MatchedActions. Both action lists are still rendered
                // through PrintMergeMatchedAction.
                case MergeMatchType.NotMatchedBySource:
                    Keyword(StringResolver.GetString(-322467754));
                    if (a.ElseAction != null)
                    {
                        KeywordSpaceBoth("AND");
                        FormatExpression(a.ElseAction);
                    }
                    KeywordSpaceBoth("THEN");
                    OpenIndentedBlock();
                    this.PrintNewLineSeparatedList(a.NotMatchedActions, PrintMergeMatchedAction, false);
                    TrimLastTab();
                    break;

                // Here THEN is written after OpenIndentedBlock, unlike in the other branches. The
                // body is a single insert taken from Condition, which must be non-null for this
                // match type.
                case MergeMatchType.NotMatchedByTarget:
                    Keyword("WHEN NOT MATCHED BY TARGET");
                    if (a.ElseAction != null)
                    {
                        KeywordSpaceBoth("AND");
                        FormatExpression(a.ElseAction);
                    }
                    OpenIndentedBlock();
                    KeywordSpace("THEN");
                    PrintMergeNotMatchedInsert(a.Condition);
                    TrimLastTab();
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Columns are written only when there are any, followed by a new line, so an insert
        /// without columns goes straight from INSERT to DEFAULT VALUES or VALUES. VALUES takes its
        /// expressions from Actions with true as the list flag, while DEFAULT VALUES ignores
        /// Actions. Any other kind throws.
        /// </summary>
        private void PrintMergeNotMatchedInsert(MergeNotMatchedClause a)
        {
            KeywordSpace("INSERT");
            if (a.Columns.Any)
            {
                this.PrintCommaSeparatedList(a.Columns, FormatTableReference, true);
                NewLine();
            }

            switch (a.GetMergeNotMatchedType())
            {
                case MergeNotMatchedType.DefaultValues:
                    Keyword("DEFAULT VALUES");
                    break;

                case MergeNotMatchedType.Values:
                    KeywordSpace("VALUES");
                    this.PrintCommaSeparatedList(a.Actions, FormatExpression, true);
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Set writes a resolver keyword and then, for each action, the target, the assignment
        /// operator from GetOperatorType and the value, separated by spaces and joined with commas.
        /// Delete writes only DELETE and ignores Actions. Other kinds throw.
        /// </summary>
        private void PrintMergeMatchedAction(MergeAction a)
        {
            switch (a.GetMatchedType())
            {
                case MergeMatchedType.Set:
                    KeywordSpace(StringResolver.GetString(-322466905));
                    this.PrintCommaSeparatedList(a.Actions, (c) =>
                    {
                        FormatTableReference(c.Target);
                        Space();
                        PrintAssignmentOperator(c.GetOperatorType());
                        Space();
                        FormatExpression(c.Value);
                    }, false);
                    break;

                case MergeMatchedType.Delete:
                    Keyword("DELETE");
                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// When IsEnabled is true, a single resolver keyword replaces the Statements list entirely;
        /// otherwise the list is written as comma-separated table references. After ON, Object
        /// targets print Head, while Database and AllServer print fixed resolver keywords shared
        /// with PrintDatabaseTrigger. An unknown target kind throws.
        /// </summary>
        private void PrintDdlTrigger(TriggerStatement4 a)
        {
            KeywordSpace(StringResolver.GetString(-322466871));
            if (a.IsEnabled())
                Keyword(StringResolver.GetString(-322510090));
            else
                this.PrintCommaSeparatedList(a.Statements, FormatTableReference, false);
            Space();
            KeywordSpace("ON");
            switch (a.GetTriggerOn())
            {
                case TriggerOnType.Object:
                    FormatTableReference(a.Head);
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
        /// Uses the same layout as PrintDdlTrigger with a different leading keyword. GetEnabled
        /// chooses between the single keyword and Statements, and Object targets print Body instead
        /// of Head.
        /// </summary>
        private void PrintDatabaseTrigger(TriggerStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322467054));
            if (a.GetEnabled())
                Keyword(StringResolver.GetString(-322510090));
            else
                this.PrintCommaSeparatedList(a.Statements, FormatTableReference, false);
            Space();
            KeywordSpace("ON");
            switch (a.GetTriggerOnType())
            {
                case TriggerOnType.Object:
                    FormatTableReference(a.Body);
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
        /// Writes a keyword, SynonymName, another keyword and TargetName, in that order, with both
        /// names as table references.
        /// </summary>
        private void PrintRenameStatement(CreateSynonymStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322467012));
            FormatTableReference(a.SynonymName);
            Space();
            KeywordSpace(StringResolver.GetString(-322467031));
            FormatTableReference(a.TargetName);
        }

        /// <summary>
        /// Writes nothing at all; it is static because it touches no printer state. The
        /// EmptyStatement case still passes through the trimming and closing steps in
        /// PrintStatement.
        /// </summary>
        private static void PrintNoOp()
        {
        }

        /// <summary>
        /// Writes two keywords, then a space and Child as an identifier only when Child is present;
        /// without Child the statement ends after the second keyword.
        /// </summary>
        private void PrintGoto(SingleChildStatement5 a)
        {
            KeywordSpace(StringResolver.GetString(-322467297));
            Keyword(StringResolver.GetString(-322467310));
            if (a.Child == null)
                return;
            Space();
            PrintIdentifier(a.Child);
        }

        /// <summary>
        /// The WITH part is written only when Statements is non-empty, so a plain truncate never
        /// gets empty parentheses. Each item is either an expression or a range. For example, an
        /// item 2 and a range from 4 to 6 give 2 followed by 4 TO 6, inside the PARTITIONS
        /// parentheses, which sit inside the WITH parentheses. The two CloseParenthesis calls match
        /// the two OpenParenthesis calls above. An unknown item type throws.
        /// </summary>
        private void PrintTruncateWithPartitions(CompoundStatement2 a)
        {
            KeywordSpace("TRUNCATE");
            KeywordSpace("TABLE");
            FormatTableReference(a.Header);
            if (a.Statements.Any)
            {
                KeywordSpaceBoth("WITH");
                OpenParenthesis();
                KeywordSpace("PARTITIONS");
                OpenParenthesis();
                this.PrintCommaSeparatedList(a.Statements, (b) =>
                {
                    switch (b.GetItemType())
                    {
                        case TruncateItemType.PartitionNumberExpression:
                            FormatExpression(b.Operand);
                            break;

                        case TruncateItemType.Range:
                            PrintRangeBoundary(b.Target);
                            break;

                        default:
                            throw new ArgumentOutOfRangeException();
                    }
                }, false);
                CloseParenthesis();
                CloseParenthesis();
            }
        }

        /// <summary>
        /// Writes First, TO and Second, formatting both operands as plain expressions with no null
        /// check.
        /// </summary>
        private void PrintRangeBoundary(TwoOperandNode2 a)
        {
            FormatExpression(a.First);
            KeywordSpaceBoth("TO");
            FormatExpression(a.Second);
        }

        /// <summary>
        /// Writes two keywords and ThenStatement as an identifier. ElseStatement, when present,
        /// adds a further keyword and identifier. The first keyword uses the same resolver key as
        /// PrintCreateUser.
        /// </summary>
        private void PrintRoleMember(TwoBranchStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322467290));
            KeywordSpace(StringResolver.GetString(-322467237));
            PrintIdentifier(a.ThenStatement);
            if (a.ElseStatement != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467250));
                PrintIdentifier(a.ElseStatement);
            }
        }

        /// <summary>
        /// After the shared leading keywords and Name, the user kind decides the rest. FromLogin,
        /// FromCertificate and FromAsymmetricKey each add a keyword and DefaultValue.
        /// FromExternalProvider and WithoutLogin add only a keyword. WindowsPrincipal writes
        /// CheckValue, then the FromLogin keyword and Extra. Every kind may end with an optional
        /// BaseType clause, and an unknown kind throws.
        /// </summary>
        private void PrintCreateUser(CreateUserTypeStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322467290));
            KeywordSpace(StringResolver.GetString(-322464871));
            PrintIdentifier(a.Name);
            switch (a.GetUserTypeKind())
            {
                case CreateUserType.FromLogin:
                    KeywordSpaceBoth(StringResolver.GetString(-322467206));
                    PrintIdentifier(a.DefaultValue);
                    break;
                case CreateUserType.FromCertificate:
                    KeywordSpaceBoth(StringResolver.GetString(-322467221));
                    PrintIdentifier(a.DefaultValue);
                    break;
                case CreateUserType.FromAsymmetricKey:
                    KeywordSpaceBoth(StringResolver.GetString(-322466414));
                    PrintIdentifier(a.DefaultValue);
                    break;
                case CreateUserType.FromExternalProvider:
                    KeywordSpaceBoth(StringResolver.GetString(-322466376));
                    break;
                case CreateUserType.WithoutLogin:
                    KeywordSpaceBoth(StringResolver.GetString(-322466339));
                    break;
                case CreateUserType.WindowsPrincipal:
                    Space();
                    PrintIdentifier(a.CheckValue);
                    KeywordSpaceBoth(StringResolver.GetString(-322467206));
                    PrintIdentifier(a.Extra);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            if (a.BaseType != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322466359));
                Eq();
                PrintIdentifier(a.BaseType);
            }
        }

        /// <summary>
        /// After the leading keyword, the wait type selects one field. Delay prints Target, Time
        /// prints Condition, Receive wraps PrintReceiveStatement of Timeout in parentheses, and
        /// GetConversationGroup wraps PrintGetConversationGroup of Delay. Body, when present, adds
        /// a new line, a keyword and its expression after any of these. An unknown type throws.
        /// </summary>
        private void PrintWaitFor(WaitForStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322466321));
            switch (a.GetWaitForType())
            {
                case WaitForType.Delay:
                    KeywordSpace(StringResolver.GetString(-322466335));
                    FormatExpression(a.Target);
                    break;
                case WaitForType.Time:
                    KeywordSpace(StringResolver.GetString(-322533912));
                    FormatExpression(a.Condition);
                    break;
                case WaitForType.Receive:
                    OpenParenthesis();
                    PrintReceiveStatement(a.Timeout);
                    CloseParenthesis();
                    break;
                case WaitForType.GetConversationGroup:
                    OpenParenthesis();
                    PrintGetConversationGroup(a.Delay);
                    CloseParenthesis();
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
            if (a.Body != null)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322466539));
                FormatExpression(a.Body);
            }
        }

        /// <summary>
        /// Writes a keyword and an optional parenthesised Source expression, then opens an indented
        /// block for the Items, one per line with commas. Filter adds a keyword and identifier, and
        /// Alias adds an into-clause, each on a new line. The indented block is not closed here;
        /// the level restore in PrintStatement ends it.
        /// </summary>
        private void PrintReceiveStatement(ForStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322466553));
            if (a.Source != null)
            {
                OpenParenthesis();
                FormatExpression(a.Source);
                CloseParenthesis();
            }
            OpenIndentedBlock();
            this.PrintCommaNewLineSeparatedList(a.Items, FormatColumnDefinition, false);
            if (a.Filter != null)
            {
                NewLine();
                KeywordSpace(StringResolver.GetString(-322467810));
                PrintIdentifier(a.Filter);
            }
            if (a.Alias != null)
            {
                NewLine();
                PrintIntoClause(a.Alias);
            }
        }

        /// <summary>
        /// Writes a keyword and Second, then opens an indented block for a second keyword and
        /// First. As in PrintReceiveStatement, the block stays open until PrintStatement restores
        /// the level.
        /// </summary>
        private void PrintGetConversationGroup(TwoPartStatement2 a)
        {
            KeywordSpace(StringResolver.GetString(-322466503));
            PrintIdentifier(a.Second);
            OpenIndentedBlock();
            KeywordSpace(StringResolver.GetString(-322466470));
            FormatTableReference(a.First);
        }

        /// <summary>
        /// Writes an opening keyword pair, then every Body statement through PrintStatement at one
        /// extra indent, then a closing pair. It repeats this for Handler on a new line with a
        /// different second keyword. Because each nested statement goes through PrintStatement,
        /// each one gets its own closing string and new line. Its level restore returns to the
        /// indented level rather than the outer one.
        /// </summary>
        private void PrintIfElseBlock(BlockStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322466479));
            Keyword(StringResolver.GetString(-322466491));
            OpenIndentedBlock();
            foreach (Parser.TSQL.Base.Ast.Statement statement in a.Body)
                PrintStatement(statement);
            // TrimLastTab undoes the indent opened above before the closing keyword pair is
            // written, so the closing pair lines up with the opening one.
            TrimLastTab();
            KeywordSpace(StringResolver.GetString(-322466437));
            Keyword(StringResolver.GetString(-322466491));
            NewLine();
            KeywordSpace(StringResolver.GetString(-322466479));
            Keyword(StringResolver.GetString(-322466447));
            OpenIndentedBlock();
            foreach (Parser.TSQL.Base.Ast.Statement statement in a.Handler)
                PrintStatement(statement);
            TrimLastTab();
            KeywordSpace(StringResolver.GetString(-322466437));
            Keyword(StringResolver.GetString(-322466447));
        }

        /// <summary>
        /// Writes a single resolver keyword and never reads the node.
        /// </summary>
        private void PrintBreakStatement(EmptyStatementNode a)
        {
            Keyword(StringResolver.GetString(-322466459));
        }

        /// <summary>
        /// Only the keyword is written when Content is null; otherwise a space and the expression
        /// follow.
        /// </summary>
        private void PrintReturn(CheckpointStatement a)
        {
            Keyword(StringResolver.GetString(-322466666));
            if (a.Content != null)
            {
                Space();
                FormatExpression(a.Content);
            }
        }

        /// <summary>
        /// Writes a keyword, a second keyword only when GetFlagged is true, then each item through
        /// PrintDeclareVariable in list order. An empty Items list leaves just the keywords.
        /// </summary>
        private void PrintDeclareList(DropIndexStatement a)
        {
            KeywordSpace(StringResolver.GetString(-322466681));
            if (a.GetFlagged())
                KeywordSpace(StringResolver.GetString(-322464176));
            this.PrintCommaSeparatedList(a.Items, PrintDeclareVariable, false);
        }

        /// <summary>
        /// Start is always written. The ON part appears only when End is present, and the WITH list
        /// of Items is nested under that same check, so Items are never printed when End is null,
        /// even if the list is non-empty.
        /// </summary>
        private void PrintDeclareVariable(RangeNode a)
        {
            FormatTableReference(a.Start);
            if (a.End != null)
            {
                KeywordSpaceBoth("ON");
                FormatTableReference(a.End);
                if (a.Items.Any)
                {
                    KeywordSpaceBefore("WITH");
                    this.PrintCommaSeparatedList(a.Items, PrintUnimplementedItem, true);
                }
            }
        }

        /// <summary>
        /// The output order is keyword, Name, optional Options as an identifier list, and optional
        /// ColumnSpec on its own line through PrintWithOptions. Then AS goes on its own line,
        /// followed by the Select node through PrintMergeStatement, the same printer the dispatcher
        /// uses for SelectStatement. GetIsWithCheck appends WITH and two resolver keywords on a
        /// final line.
        /// </summary>
        private void PrintProcedureDefinition(CreateViewStatement3 a)
        {
            KeywordSpace(StringResolver.GetString(-322466636));
            FormatExpression(a.Name);
            if (a.Options.Any)
            {
                Space();
                this.PrintCommaSeparatedList(a.Options, PrintIdentifier, true);
            }
            if (a.ColumnSpec != null)
            {
                NewLine();
                PrintWithOptions(a.ColumnSpec);
            }
            NewLine();
            Keyword("AS");
            NewLine();
            PrintMergeStatement(a.Select);
            if (a.GetIsWithCheck())
            {
                NewLine();
                KeywordSpace("WITH");
                KeywordSpace(StringResolver.GetString(-322466654));
                Keyword(StringResolver.GetString(-322466602));
            }
        }

        /// <summary>
        /// Writes WITH and then each entry through PrintViewAttribute, with false as the list flag.
        /// </summary>
        private void PrintWithOptions(ExpressionList a)
        {
            KeywordSpace("WITH");
            this.PrintCommaSeparatedList(a.Entries, PrintViewAttribute, false);
        }
    }
}
