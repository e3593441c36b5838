/*
 * Renders parsed statement nodes back into script text by appending keywords, identifiers and
 * expressions to a builder and indentation Level inherited from BaseStringOutput. Each Print
 * method handles one construct and passes nested parts to Write helpers or to other Print methods.
 * For example, the update printer calls the WITH-clause, top, rowset-function, set-item, output
 * and FOR printers in a fixed order. Keyword text is fetched from StringResolver by numeric id, so
 * one id yields the same text wherever it is used. List loops write a separator after every item
 * and then cut the output back to a remembered position. Enum values that have no printer usually
 * end in ArgumentOutOfRangeException.
 */
using System;
using System.Text;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;

namespace Parser.TSQL.Synapse
{
    public partial class StringOutput : BaseStringOutput
    {
        #region Specific fragments

        /// <summary>
        /// Writes a keyword and then the clause's Option expression. Only when the
        /// not-for-replication flag is set does it add a space and two more keywords, so an
        /// unflagged clause ends right after the expression. The leading keyword uses the same
        /// resolved id as the negated branch of PrintCommonTableExpressionColumn.
        /// </summary>
        private void PrintReferencedTable(NotForReplicationClause clause)
        {
            KeywordSpace(StringResolver.GetString(-322476199));
            WriteExpression(clause.Option);
            if (clause.GetIsNotForReplication())
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467341));
                KeywordSpace(StringResolver.GetString(-322466935));
            }
        }

        /// <summary>
        /// Builds a foreign-key constraint from optional pieces. The local column list and its two
        /// keywords appear only when Columns has entries, and the referenced column list only when
        /// ReferencedColumns has entries. The update and delete actions are printed only when they
        /// differ from Undefined.
        /// </summary>
        private void PrintForeignKeyConstraint(ForeignKeyConstraint constraint)
        {
            if (constraint.Columns.Any)
            {
                KeywordSpace(StringResolver.GetString(-322479592));
                KeywordSpace(StringResolver.GetString(-322479606));
                PrintCommaSeparatedList(constraint.Columns, WriteIdentifier, true);
                Space();
            }
            KeywordSpace(StringResolver.GetString(-322471491));
            WriteColumnReferenceWithSpace(constraint.ReferencedTable);
            if (constraint.ReferencedColumns.Any)
            {
                PrintCommaSeparatedList(constraint.ReferencedColumns, WriteIdentifier, true);
            }
            // The Undefined check must stay: PrintForeignKeyAction has no case for Undefined and
            // would throw ArgumentOutOfRangeException if it were passed through.
            if (constraint.GetUpdateAction() != ForeignKeyAction.Undefined)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479616));
                PrintForeignKeyAction(constraint.GetUpdateAction());
            }
            if (constraint.GetDeleteAction() != ForeignKeyAction.Undefined)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479568));
                PrintForeignKeyAction(constraint.GetDeleteAction());
            }
        }

        /// <summary>
        /// Maps each of the four concrete actions to one resolved keyword, written without trailing
        /// space. Any other value, Undefined included, throws, so callers must filter Undefined
        /// first.
        /// </summary>
        private void PrintForeignKeyAction(ForeignKeyAction action)
        {
            switch (action)
            {
                case ForeignKeyAction.NoAction:
                    Keyword(StringResolver.GetString(-322479584));
                    break;
                case ForeignKeyAction.Cascade:
                    Keyword(StringResolver.GetString(-322466708));
                    break;
                case ForeignKeyAction.SetNull:
                    Keyword(StringResolver.GetString(-322479536));
                    break;
                case ForeignKeyAction.SetDefault:
                    Keyword(StringResolver.GetString(-322479549));
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes a keyword, then a second keyword only when the node is flagged. The operand is
        /// then wrapped between PrintOpenParenthesis and PrintCloseParenthesis with no space before
        /// it.
        /// </summary>
        private void PrintDropIndexClause(FlaggedChildNode node)
        {
            KeywordSpace(StringResolver.GetString(-322466654));
            if (node.IsFlagged())
            {
                KeywordSpace(StringResolver.GetString(-322479503));
            }
            PrintOpenParenthesis();
            WriteExpression(node.Operand);
            PrintCloseParenthesis();
        }

        /// <summary>
        /// Every form starts with the same resolved keyword. The kind from GetSetKind then picks
        /// which properties of the wrapper node are read, and each case reads a different property.
        /// A maintainer adding a kind must add a case here, because unknown kinds reach the default
        /// branch and throw.
        /// </summary>
        private void PrintSetStatement(WrapperStatementNode statement)
        {
            KeywordSpace(StringResolver.GetString(-322478693));
            SetType subType = statement.GetSetKind();
            switch (subType)
            {
                // Writes the items comma-separated through PrintSetOnOffItem, then a space, then
                // the on/off option taken from VariableDesignator.
                case SetType.OnOffItems:
                    PrintCommaSeparatedList(statement.Items, PrintSetOnOffItem);
                    Space();
                    PrintOnOffOption(statement.VariableDesignator);
                    break;

                case SetType.IdentityInsert:
                    KeywordSpace(StringResolver.GetString(-322478703));
                    WriteExpression(statement.Body);
                    Space();
                    PrintOnOffOption(statement.Target);
                    Space();
                    break;

                // Writes the variable, then the operator chosen by PrintAssignmentOperator. The
                // right side is written as cursor options when SecondOperand is set; otherwise the
                // AnsiNullsOption expression is used, so exactly one of the two ever appears.
                case SetType.LocalVarOperation:
                    WriteIdentifier(statement.LanguageLiteral);
                    PrintAssignmentOperator(statement.GetAssignmentKind());
                    if (statement.SecondOperand is not null)
                    {
                        WriteCursorOptions(statement.SecondOperand);
                    }
                    else
                    {
                        WriteExpression(statement.AnsiNullsOption);
                    }

                    break;

                // Property form: variable, separator, property name, Eq, then the value
                // expression, with no spaces added by this method.
                case SetType.LocalVarPropertyAssignment:
                    WriteIdentifier(statement.LanguageLiteral);
                    WriteSeparator();
                    WriteIdentifier(statement.Literal);
                    Eq();
                    WriteExpression(statement.AnsiNullsOption);
                    break;

                // Mutator form: variable, separator, method name, then the Options expressions as
                // a comma-separated list.
                case SetType.LocalVarMutatorMethod:
                    WriteIdentifier(statement.LanguageLiteral);
                    WriteSeparator();
                    WriteIdentifier(statement.Literal);
                    PrintCommaSeparatedList(statement.Options, WriteExpression, true);
                    break;

                // Writes a keyword and then one isolation-level keyword; an isolation value
                // outside the five handled ones throws.
                case SetType.TransactionIsolationLevel:
                    KeywordSpace(StringResolver.GetString(-322478661));
                    switch (statement.GetIsolationLevel())
                    {
                        case TransactionIsolation.ReadUncommitted:
                            Keyword(StringResolver.GetString(-322478631));
                            break;

                        case TransactionIsolation.ReadCommitted:
                            Keyword(StringResolver.GetString(-322478656));
                            break;

                        case TransactionIsolation.RepeatableRead:
                            Keyword(StringResolver.GetString(-322478611));
                            break;

                        case TransactionIsolation.Snapshot:
                            Keyword(StringResolver.GetString(-322478825));
                            break;

                        case TransactionIsolation.Serializable:
                            Keyword(StringResolver.GetString(-322478842));
                            break;
                        default:
                            throw new ArgumentOutOfRangeException();
                    }

                    break;

                case SetType.RowCount:
                    KeywordSpace(StringResolver.GetString(-322467498));
                    WriteExpression(statement.FormatOnlyOption);
                    break;

                // The date-format names are written through Out rather than Keyword, so whatever
                // Keyword applies to keyword text is not applied to them. An unknown format throws
                // with the format value attached to the exception.
                case SetType.DateFormat:
                    KeywordSpace(StringResolver.GetString(-322478795));
                    switch (statement.GetDateFormat())
                    {
                        case DateFormatType.Dmy:
                            Out(StringResolver.GetString(-322478814));
                            break;

                        case DateFormatType.Dym:
                            Out(StringResolver.GetString(-322478760));
                            break;

                        case DateFormatType.Mdy:
                            Out(StringResolver.GetString(-322478770));
                            break;

                        case DateFormatType.Myd:
                            Out(StringResolver.GetString(-322478780));
                            break;

                        case DateFormatType.Ydm:
                            Out(StringResolver.GetString(-322478726));
                            break;

                        case DateFormatType.Ymd:
                            Out(StringResolver.GetString(-322478736));
                            break;
                        default:
                            throw new ArgumentOutOfRangeException(StringResolver.GetString(-322440471), statement.GetDateFormat(), null);
                    }

                    break;

                case SetType.DateFirst:
                    KeywordSpace(StringResolver.GetString(-322478746));
                    WriteExpression(statement.QuotedIdentifierOption);
                    break;

                case SetType.ContextInfo:
                    KeywordSpace(StringResolver.GetString(-322444405));
                    WriteExpression(statement.ArithAbortOption);
                    break;

                case SetType.Language:
                    KeywordSpace(StringResolver.GetString(-322467633));
                    WriteExpression(statement.RowcountOption);
                    break;

                case SetType.LockTimeout:
                    KeywordSpace(StringResolver.GetString(-322478954));
                    WriteExpression(statement.NoCountOption);
                    break;

                // The four statistics kinds write only their own keyword followed by a space; no
                // operand is read from the node.
                case SetType.StatisticsIo:
                    KeywordSpace(StringResolver.GetString(-322478971));
                    break;

                case SetType.StatisticsTime:
                    KeywordSpace(StringResolver.GetString(-322478927));
                    break;

                case SetType.StatisticsProfile:
                    KeywordSpace(StringResolver.GetString(-322478885));
                    break;

                case SetType.StatisticsXml:
                    KeywordSpace(StringResolver.GetString(-322478912));
                    break;

                // Unlike the other nested switches, this one has no default. A priority other than
                // Low, Normal or High leaves only the leading keyword and its space in the output,
                // with no exception.
                case SetType.DeadlockPriority:
                    KeywordSpace(StringResolver.GetString(-322478867));
                    switch (statement.GetDeadlockPriority())
                    {
                        case DeadlockPriorityType.Low:
                            Keyword(StringResolver.GetString(-322479083));
                            break;

                        case DeadlockPriorityType.Normal:
                            Keyword(StringResolver.GetString(-322479093));
                            break;

                        case DeadlockPriorityType.High:
                            Keyword(StringResolver.GetString(-322479044));
                            break;
                    }

                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Resolves the text for one on/off item into str and writes it with Out once, after the
        /// switch. An unknown item type throws, with the offending value attached, before anything
        /// is written.
        /// </summary>
        private void PrintSetOnOffItem(SetOnOffOption item)
        {
            string str;
            switch (item.GetItemType())
            {
                case SetOnOffItemType.AnsiDefaults:
                    str = StringResolver.GetString(-322479053); break;
                case SetOnOffItemType.AnsiNullDefaultOff:
                    str = StringResolver.GetString(-322479009); break;
                case SetOnOffItemType.AnsiNullDefaultOn:
                    str = StringResolver.GetString(-322479036); break;
                case SetOnOffItemType.AnsiNulls:
                    str = StringResolver.GetString(-322478996); break;
                case SetOnOffItemType.AnsiPadding:
                    str = StringResolver.GetString(-322478179); break;
                case SetOnOffItemType.AnsiWarnings:
                    str = StringResolver.GetString(-322478200); break;
                case SetOnOffItemType.ArithAbort:
                    str = StringResolver.GetString(-322478156); break;
                case SetOnOffItemType.ArithIgnore:
                    str = StringResolver.GetString(-322478171); break;
                case SetOnOffItemType.ConcatNullYieldsNull:
                    str = StringResolver.GetString(-322478125); break;
                case SetOnOffItemType.CursorCloseOnCommit:
                    str = StringResolver.GetString(-322478091); break;
                case SetOnOffItemType.FmtOnly:
                    str = StringResolver.GetString(-322478314); break;
                case SetOnOffItemType.ForcePlan:
                    str = StringResolver.GetString(-322478328); break;
                case SetOnOffItemType.ImplicitTransactions:
                    str = StringResolver.GetString(-322478280); break;
                case SetOnOffItemType.NoCount:
                    str = StringResolver.GetString(-322478244); break;
                case SetOnOffItemType.NoExec:
                    str = StringResolver.GetString(-322478258); break;
                case SetOnOffItemType.NumericRoundAbort:
                    str = StringResolver.GetString(-322478269); break;
                case SetOnOffItemType.ParseOnly:
                    str = StringResolver.GetString(-322478232); break;
                case SetOnOffItemType.QuotedIdentifier:
                    str = StringResolver.GetString(-322478440); break;
                case SetOnOffItemType.RemoteProcTransactions:
                    str = StringResolver.GetString(-322478464); break;
                case SetOnOffItemType.ShowPlanAll:
                    str = StringResolver.GetString(-322478429); break;
                case SetOnOffItemType.ShowPlanText:
                    str = StringResolver.GetString(-322478386); break;
                case SetOnOffItemType.ShowPlanXml:
                    str = StringResolver.GetString(-322478342); break;
                case SetOnOffItemType.XactAbort:
                    str = StringResolver.GetString(-322548968); break;
                default:
                    throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), item.GetItemType(), null);
            }

            Out(str);
        }

        /// <summary>
        /// Writes the keyword for each compound or plain assignment operator, with no surrounding
        /// spaces. This method serves both SET local-variable assignments and update set items, so
        /// adding an operator here affects both. Unknown values throw.
        /// </summary>
        private void PrintAssignmentOperator(AssignmentOperatorType operatorType)
        {
            switch (operatorType)
            {
                case AssignmentOperatorType.Assignment:
                    Keyword(StringResolver.GetString(-322508523));
                    break;
                case AssignmentOperatorType.AdditionAssignment:
                    Keyword(StringResolver.GetString(-322478359));
                    break;
                case AssignmentOperatorType.SubtractionAssignment:
                    Keyword(StringResolver.GetString(-322478564));
                    break;
                case AssignmentOperatorType.MultiplicationAssignment:
                    Keyword(StringResolver.GetString(-322478573));
                    break;
                case AssignmentOperatorType.DivisionAssignment:
                    Keyword(StringResolver.GetString(-322478586));
                    break;
                case AssignmentOperatorType.ModuloAssignment:
                    Keyword(StringResolver.GetString(-322478531));
                    break;
                case AssignmentOperatorType.AndAssignment:
                    Keyword(StringResolver.GetString(-322478544));
                    break;
                case AssignmentOperatorType.XorAssignment:
                    Keyword(StringResolver.GetString(-322478553));
                    break;
                case AssignmentOperatorType.OrAssignment:
                    Keyword(StringResolver.GetString(-322478502));
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes one keyword and then the statement's Action identifier.
        /// </summary>
        private void PrintProcedureOption(TableActionStatement statement)
        {
            KeywordSpace(StringResolver.GetString(-322478511));
            WriteIdentifier(statement.Action);
        }

        /// <summary>
        /// Parts are written in a fixed order: keyword, optional principal with Eq, optional column
        /// reference from Options, the argument list when it has entries, the branch chosen by
        /// GetExecuteAsWhat, and finally an optional destination clause.
        /// </summary>
        private void PrintExecuteStatement(ExecuteAsStatement statement)
        {
            KeywordSpace(StringResolver.GetString(-322478521));
            if (statement.Principal is not null)
            {
                WriteIdentifier(statement.Principal);
                Eq();
            }

            if (statement.Options is not null)
            {
                WriteColumnReference(statement.Options);
            }

            OwnedList<FlaggedPairNode4> itemList = statement.Arguments;
            // The list is checked for null before Any, so an absent list and an empty list both
            // skip the indented block. The indent raised here is lowered straight after the list.
            if (itemList is not null && itemList.Any)
            {
                IncreaseIndent();
                Space();
                PrintCommaSeparatedList(statement.Arguments, PrintExecuteAsPrincipal);
                DecreaseIndent();
            }

            // The Caller branch puts a space before its keyword instead of after it. User and
            // Login write their keyword inside WriteIndentStart/WriteTrimmedIndentEnd. Expression
            // wraps the list between PrintOpenParenthesis and PrintCloseParenthesis, and Invalid
            // writes nothing.
            switch (statement.GetExecuteAsWhat())
            {
                case ExecuteAsWhat.Caller:
                    KeywordSpaceBefore(StringResolver.GetString(-322478470));
                    break;

                case ExecuteAsWhat.User:
                    WriteIndentStart();
                    KeywordSpace(StringResolver.GetString(-322478486));
                    PrintCommaSeparatedList(statement.Arguments, PrintExecuteAsPrincipal);
                    WriteTrimmedIndentEnd();
                    break;

                case ExecuteAsWhat.Login:
                    WriteIndentStart();
                    KeywordSpace(StringResolver.GetString(-322481765));
                    PrintCommaSeparatedList(statement.Arguments, PrintExecuteAsPrincipal);
                    WriteTrimmedIndentEnd();
                    break;

                case ExecuteAsWhat.Expression:
                    PrintOpenParenthesis();
                    PrintCommaSeparatedList(statement.Arguments, PrintExecuteAsPrincipal);
                    PrintCloseParenthesis();
                    break;

                case ExecuteAsWhat.Invalid:
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }

            // The destination is written inside its own indent start/trimmed end pair, after the
            // keyword.
            if (statement.Destination != null)
            {
                WriteIndentStart();
                KeywordSpace(StringResolver.GetString(-322481783));
                WriteIdentifier(statement.Destination);
                WriteTrimmedIndentEnd();
            }
        }

        /// <summary>
        /// Prints one argument as an optional "name Eq" prefix from Right, followed by the Left
        /// expression. When the first flag is set, a keyword with a leading space is appended. If
        /// both sides are null, only the flag keyword can appear.
        /// </summary>
        private void PrintExecuteAsPrincipal(FlaggedPairNode4 parameter)
        {
            if (parameter.Right is not null)
            {
                WriteIdentifier(parameter.Right);
                Eq();
            }

            if (parameter.Left is not null)
            {
                WriteExpression(parameter.Left);
            }

            if (parameter.GetFirstFlag())
            {
                KeywordSpaceBefore(StringResolver.GetString(-322479758));
            }
        }

        /// <summary>
        /// Writes the target, a space, and the constraint clause from Source, then "Eq value" when
        /// Value is present. Up to three flag keywords follow, always in the order original,
        /// ignored, clustered, each preceded by a space. The ignored keyword shares its resolved id
        /// with the flag keyword in PrintExecuteAsPrincipal.
        /// </summary>
        private void PrintVariableAssignment(OptionFlagsNode node)
        {
            WriteIdentifier(node.Target);
            Space();
            WriteConstraintClause(node.Source);
            if (node.Value is not null)
            {
                Eq();
                WriteExpression(node.Value);
            }

            if (node.GetIsOriginal())
            {
                Space();
                Keyword(StringResolver.GetString(-322481730));
            }

            if (node.GetIsIgnored())
            {
                Space();
                Keyword(StringResolver.GetString(-322479758));
            }

            if (node.GetIsClustered())
            {
                Space();
                Keyword(StringResolver.GetString(-322481744));
            }
        }

        /// <summary>
        /// Calls TrimToPosition. The loops in this file call it after writing a separator behind
        /// every item, so output written after the last remembered position is removed.
        /// </summary>
        private void PrintTrimToRememberedPosition()
        {
            TrimToPosition();
        }

        /// <summary>
        /// Removes trailing whitespace, records the position, and only then writes the resolved
        /// text. Because the position is taken before the text, a later
        /// PrintTrimToRememberedPosition deletes exactly this text plus anything after it. For
        /// example, after three CTE columns only the text written after the third one is removed.
        /// </summary>
        private void PrintOpeningParenthesis()
        {
            TrimWhiteSpace();
            RememberPosition();
            Out(StringResolver.GetString(-322508515));
        }

        /// <summary>
        /// Same pattern as PrintOpeningParenthesis, but the removable text is a single space.
        /// </summary>
        private void PrintSpaceAfterTrim()
        {
            TrimWhiteSpace();
            RememberPosition();
            Space();
        }

        /// <summary>
        /// Writes the removable separator text. If the output then ends with the string
        /// BuilderEndsWithNewLine tests for, only tabs for the current Level are appended;
        /// otherwise NewLine is called instead.
        /// </summary>
        private void PrintIndentedLine()
        {
            PrintOpeningParenthesis();
            if (BuilderEndsWithNewLine())
            {
                PrintIndentation();
                return;
            }

            NewLine();
        }

        private void PrintIndentation()
        {
            PrintIndentation(Builder);
        }

        /// <summary>
        /// Appends one tab per indentation level. Level 3 gives three tabs, and Level 0 or a
        /// negative Level (possible through SetIndentLevel) appends nothing.
        /// </summary>
        private void PrintIndentation(StringBuilder builder)
        {
            for (var i = 0; i < Level; ++i)
            {
                builder.Append('\t');
            }
        }

        private bool BuilderEndsWithNewLine()
        {
            return BuilderEndsWith(StringResolver.GetString(-322508300));
        }

        /// <summary>
        /// Compares s against the tail of Builder, walking backwards from the last character. With
        /// a builder of length 5 and s of length 2, Builder[3] and Builder[4] are compared with
        /// s[0] and s[1]. A builder shorter than s returns false, and an empty s always returns
        /// true because the loop never runs.
        /// </summary>
        private bool BuilderEndsWith(string s)
        {
            if (Builder.Length < s.Length)
            {
                return false;
            }

            for (int i = s.Length - 1; i >= 0; --i)
            {
                if (Builder[Builder.Length - s.Length + i] != s[i])
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Records the position just before writing s, so a later trim to the remembered position
        /// can cut the output back to exactly where s began.
        /// </summary>
        private void PrintRememberedText(string s)
        {
            RememberPosition();
            Out(s);
        }

        private void PrintKeywordAndSpace()
        {
            KeywordSpace(StringResolver.GetString(-322481757));
        }

        /// <summary>
        /// Optional parts are written in a fixed order. The WITH clause comes before the keyword,
        /// and the top clause is followed by a new line. Then comes either a rowset function (from
        /// Top) or a plain column reference (from Filter), with an optional on-clause. The set
        /// keyword is the same resolved id that opens PrintSetStatement.
        /// </summary>
        private void PrintUpdateStatement(UpdateStatement2 statement)
        {
            if (statement.Sources is not null)
            {
                PrintWithClause(statement.Sources);
            }

            KeywordSpace(StringResolver.GetString(-322447140));
            if (statement.With is not null)
            {
                PrintTopClause(statement.With);
                NewLine();
            }

            // Exactly one target is written: the rowset function when Top is set, otherwise the
            // Filter column reference.
            if (statement.Top is not null)
            {
                PrintRowsetFunction(statement.Top);
            }
            else
            {
                WriteColumnReference(statement.Filter);
            }

            Space();
            if (statement.Output is not null)
            {
                WriteOnClause(statement.Output);
                Space();
            }

            KeywordSpace(StringResolver.GetString(-322478693));
            // Set items go one level deeper, starting on a fresh line. The indent is lowered
            // before the trailing clauses, so each of those starts on a new line at the outer
            // level.
            IncreaseIndent();
            NewLine();
            PrintCommaSeparatedList(statement.Hints, PrintUpdateSetItem);
            DecreaseIndent();
            if (statement.OrderBy is not null)
            {
                NewLine();
                WriteKeyClauses(statement.OrderBy);
            }

            if (statement.Return is not null)
            {
                NewLine();
                PrintOrderByClause(statement.Return);
            }

            if (statement.Values is not null)
            {
                NewLine();
                PrintOutputClause(statement.Values);
            }

            if (statement.QueryOption is not null)
            {
                NewLine();
                WriteOptionClause(statement.QueryOption);
            }

            if (statement.Assignments is not null)
            {
                NewLine();
                PrintForClause(statement.Assignments);
            }
        }

        /// <summary>
        /// Dispatches on the rowset function kind, and each printer reads a different property of
        /// the node: DataType, Argument or Mode. Any other kind throws before anything is written.
        /// </summary>
        private void PrintRowsetFunction(RowsetFunctionNode function)
        {
            switch (function.GetRowsetFunctionType())
            {
                case RowsetFunctionLimitedType.OpenRowset:
                    PrintOpenRowsetFunction(function.DataType);
                    break;
                case RowsetFunctionLimitedType.OpenQuery:
                    PrintOpenQueryFunction(function.Argument);
                    break;
                case RowsetFunctionLimitedType.OpenDataSource:
                    PrintOpenDataSourceFunction(function.Mode);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes the keyword and two literals (Left and Right) inside the parenthesis helpers,
        /// then a separator and the Operator column reference after the closing text.
        /// </summary>
        private void PrintOpenDataSourceFunction(ComparisonNode function)
        {
            Keyword(StringResolver.GetString(-322443333));
            PrintOpenParenthesis();
            WriteDateLiteral(function.Left);
            CommaSpace();
            WriteDateLiteral(function.Right);
            PrintCloseParenthesis();
            WriteSeparator();
            WriteColumnReference(function.Operator);
        }

        /// <summary>
        /// Writes the keyword, then the Source column reference and the Destination literal,
        /// separated by CommaSpace inside the parenthesis helpers.
        /// </summary>
        private void PrintOpenQueryFunction(PairedClauseNode function)
        {
            Keyword(StringResolver.GetString(-322551157));
            PrintOpenParenthesis();
            WriteColumnReference(function.Source);
            CommaSpace();
            WriteDateLiteral(function.Destination);
            PrintCloseParenthesis();
        }

        /// <summary>
        /// Always writes SecondPart and ThirdPart. FourthPart and FirstPart are written only
        /// together, each behind the same resolved separator, and only when FourthPart is non-null.
        /// A node with FirstPart but no FourthPart therefore prints just the two leading parts.
        /// </summary>
        private void PrintOpenRowsetFunction(ScriptBlockNode function)
        {
            Keyword(StringResolver.GetString(-322443356));
            PrintOpenParenthesis();
            WriteDateLiteral(function.SecondPart);
            CommaSpace();
            WriteDateLiteral(function.ThirdPart);
            if (function.FourthPart != null)
            {
                Out(StringResolver.GetString(-322508482));
                WriteDateLiteral(function.FourthPart);
                Out(StringResolver.GetString(-322508482));
                WriteDateLiteral(function.FirstPart);
            }

            PrintCloseParenthesis();
        }

        /// <summary>
        /// Writes the column reference from Value first, then either a method-call form through
        /// WriteSelectClause or an assignment operator followed by the expression. Any other item
        /// type throws after the column is already written.
        /// </summary>
        private void PrintUpdateSetItem(UpdateSetItemNode item)
        {
            WriteColumnReference(item.Value);
            switch (item.GetUpdateSetItemType())
            {
                case UpdateSetItemType.MethodCall:
                    WriteSelectClause(item.Target);
                    break;
                case UpdateSetItemType.Operator:
                    PrintAssignmentOperator(item.GetAssignmentOperatorType());
                    WriteExpression(item.Expression);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes a keyword and the condition inside the parenthesis helpers. An enabled flag adds
        /// one keyword and a forced flag adds two. The method always ends with a space, and
        /// PrintUpdateStatement follows it with NewLine.
        /// </summary>
        private void PrintTopClause(ToggleOptionNode clause)
        {
            KeywordSpace(StringResolver.GetString(-322481704));
            PrintOpenParenthesis();
            WriteExpression(clause.Condition);
            PrintCloseParenthesis();
            if (clause.GetEnabled())
            {
                Space();
                Keyword(StringResolver.GetString(-322467462));
            }

            if (clause.GetForced())
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467341));
                Keyword(StringResolver.GetString(-322481714));
            }

            Space();
        }

        /// <summary>
        /// After the keyword, the body starts on a new line one level deeper. When Extra is set, a
        /// keyword is written (plus a second one if GetIsExpression is true) before the Extra
        /// identifier; otherwise the Expression is written. The indent is lowered without a new
        /// line, so text after this clause stays on the same line until the caller breaks it.
        /// </summary>
        private void PrintOutputClause(WhereClause2 clause)
        {
            KeywordSpace(StringResolver.GetString(-322481723));
            IncreaseIndent();
            NewLine();
            if (clause.Extra is not null)
            {
                KeywordSpace(StringResolver.GetString(-322481671));
                if (clause.GetIsExpression())
                {
                    KeywordSpace(StringResolver.GetString(-322476362));
                }

                WriteIdentifier(clause.Extra);
            }
            else
            {
                WriteExpression(clause.Expression);
            }

            DecreaseIndent();
        }

        /// <summary>
        /// Writes the optional WITH clause and the main subquery, then each set-operation block on
        /// its own lines, then an optional option clause. Inside a block, the statement list and
        /// the trailer list are each written with a separator after every entry and then trimmed
        /// back to the remembered position.
        /// </summary>
        private void PrintPivotClause(SelectStatement statement)
        {
            if (statement.WithClause is not null)
            {
                PrintWithClause(statement.WithClause);
            }

            WriteSubquery(statement.SelectClause);
            if (statement.SetOperations.Any)
            {
                NewLine();
                foreach (StatementBlock7 block in statement.SetOperations)
                {
                    KeywordSpace(StringResolver.GetString(-322481690));
                    if (block.Statements.Any)
                    {
                        foreach (QueryOptionsNode option in block.Statements)
                        {
                            WriteSelectClause(option);
                            ListCommaSpace();
                        }

                        PrintTrimToRememberedPosition();
                    }

                    // Trailers are preceded by a space and their own keyword. A block with no
                    // statements but some trailers still writes its leading keyword first.
                    if (block.Trailers.Any)
                    {
                        Space();
                        KeywordSpace(StringResolver.GetString(-322481896));
                        foreach (SqlExpression expression in block.Trailers)
                        {
                            WriteExpression(expression);
                            ListCommaSpace();
                        }

                        PrintTrimToRememberedPosition();
                    }

                    NewLine();
                }
            }

            if (statement.QueryOption is not null)
            {
                NewLine();
                WriteOptionClause(statement.QueryOption);
            }
        }

        /// <summary>
        /// Writes a keyword and then branches on the clause type. Browse needs one more keyword,
        /// XML adds a mode and directives, and JSON adds a mode and directive nodes. Unknown clause
        /// types and unknown XML or JSON modes throw.
        /// </summary>
        private void PrintForClause(ForClauseNode clause)
        {
            KeywordSpace(StringResolver.GetString(-322467031));
            switch (clause.GetForClauseType())
            {
                case ForClauseType.Browse:
                    Keyword(StringResolver.GetString(-322481903));
                    break;

                case ForClauseType.Xml:
                    KeywordSpace(StringResolver.GetString(-322534370));
                    switch (clause.GetForClauseXml())
                    {
                        case ForClauseXmlType.Auto:
                            Keyword(StringResolver.GetString(-322481918));
                            break;
                        // Path and Raw accept an optional Source literal, printed after a space
                        // and wrapped in the parenthesis helpers. Auto and Explicit never print
                        // Source.
                        case ForClauseXmlType.Path:
                            Keyword(StringResolver.GetString(-322481863));
                            if (clause.Source is not null)
                            {
                                Space();
                                PrintOpenParenthesis();
                                WriteDateLiteral(clause.Source);
                                PrintCloseParenthesis();
                            }

                            break;
                        case ForClauseXmlType.Explicit:
                            Keyword(StringResolver.GetString(-322481876));
                            break;
                        case ForClauseXmlType.Raw:
                            Keyword(StringResolver.GetString(-322481825));
                            if (clause.Source is not null)
                            {
                                Space();
                                PrintOpenParenthesis();
                                WriteDateLiteral(clause.Source);
                                PrintCloseParenthesis();
                            }

                            break;
                        default:
                            throw new ArgumentOutOfRangeException();
                    }

                    // Every directive, the first included, is preceded by CommaSpace, so the list
                    // follows the mode directly as ", directive". Root and XmlSchema read their
                    // optional arguments from Filter and Condition respectively, with no space
                    // before the opening text.
                    foreach (ForXmlDirective xmlDirective in clause.XmlDirectives)
                    {
                        CommaSpace();
                        switch (xmlDirective)
                        {
                            case ForXmlDirective.Base64:
                                Keyword(StringResolver.GetString(-322481835));
                                break;
                            case ForXmlDirective.Type:
                                Keyword(StringResolver.GetString(-322481855));
                                break;
                            case ForXmlDirective.Root:
                                Keyword(StringResolver.GetString(-322481804));
                                if (clause.Filter is not null)
                                {
                                    PrintOpenParenthesis();
                                    WriteDateLiteral(clause.Filter);
                                    PrintCloseParenthesis();
                                }

                                break;
                            case ForXmlDirective.XmlData:
                                Keyword(StringResolver.GetString(-322481813));
                                break;
                            case ForXmlDirective.XmlSchema:
                                Keyword(StringResolver.GetString(-322482019));
                                if (clause.Condition is not null)
                                {
                                    PrintOpenParenthesis();
                                    WriteDateLiteral(clause.Condition);
                                    PrintCloseParenthesis();
                                }

                                break;
                            case ForXmlDirective.Elements:
                                Keyword(StringResolver.GetString(-322482035));
                                // Only Absent and XsInil add a modifier keyword. There is no
                                // default case, so other values print the Elements keyword alone.
                                switch (clause.GetForClauseElements())
                                {
                                    case ForClauseElementsModifierType.Absent:
                                        Space();
                                        Keyword(StringResolver.GetString(-322481999));
                                        break;
                                    case ForClauseElementsModifierType.XsInil:
                                        Space();
                                        Keyword(StringResolver.GetString(-322481988));
                                        break;
                                }

                                break;
                            default:
                                throw new ArgumentOutOfRangeException();
                        }
                    }

                    break;
                case ForClauseType.Json:
                    KeywordSpace(StringResolver.GetString(-322482014));
                    // The JSON Auto and Path modes use the same resolved ids as the XML modes, and
                    // Path takes its optional literal from Source in the same way.
                    switch (clause.GetForClauseJson())
                    {
                        case ForClauseJsonType.Auto:
                            Keyword(StringResolver.GetString(-322481918));
                            break;
                        case ForClauseJsonType.Path:
                            Keyword(StringResolver.GetString(-322481863));
                            if (clause.Source is not null)
                            {
                                Space();
                                PrintOpenParenthesis();
                                WriteDateLiteral(clause.Source);
                                PrintCloseParenthesis();
                            }

                            break;
                        default:
                            throw new ArgumentOutOfRangeException();
                    }

                    // The separator and the list are written only when Items is non-empty, so an
                    // empty list leaves the mode as the last text.
                    if (clause.Items.Count != 0)
                    {
                        CommaSpace();
                        PrintCommaSeparatedList(clause.Items, PrintJsonDirective);
                    }

                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Root shares its resolved id with the XML Root directive and takes an optional literal
        /// from DirectiveValue. The other two directives are single keywords, and unknown types
        /// throw.
        /// </summary>
        private void PrintJsonDirective(JsonDirectiveNode directive)
        {
            switch (directive.GetDirectiveType())
            {
                case JsonDirectiveType.Root:
                    Keyword(StringResolver.GetString(-322481804));
                    if (directive.DirectiveValue is not null)
                    {
                        PrintOpenParenthesis();
                        WriteDateLiteral(directive.DirectiveValue);
                        PrintCloseParenthesis();
                    }

                    break;

                case JsonDirectiveType.IncludeNullValues:
                    Keyword(StringResolver.GetString(-322481959));

                    break;

                case JsonDirectiveType.WithoutArrayWrapper:
                    Keyword(StringResolver.GetString(-322481921));

                    break;

                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Opens the clause and moves everything after it one level deeper on a new line. The
        /// optional Head is written first, with its columns between indent markers. Named entries
        /// follow, each as "name (columns) keyword" plus its subquery. Level is restored and a new
        /// line ends the clause.
        /// </summary>
        private void PrintWithClause(ListNode withClause)
        {
            KeywordSpace(StringResolver.GetString(-322467341));
            IncreaseIndent();
            NewLine();
            if (withClause.Head is not null)
            {
                KeywordSpace(StringResolver.GetString(-322481949));
                PrintOpenParenthesis();
                WriteIndentStart();
                if (withClause.Head.Columns.Any)
                {
                    // After each column, PrintIndentedLine writes a removable separator and then
                    // either indentation or a new line. The trim after the loop removes the last
                    // separator, so three columns yield two separators.
                    foreach (FlaggedPairNode3 item in withClause.Head.Columns)
                    {
                        PrintCommonTableExpressionColumn(item);
                        PrintIndentedLine();
                    }

                    PrintTrimToRememberedPosition();
                }

                WriteIndentEnd();
                PrintCloseParenthesis();
            }

            if (withClause.Items.Any)
            {
                // A Comma and a new line separate the Head from the first entry; without a Head,
                // entries start directly.
                if (withClause.Head is not null)
                {
                    Comma();
                    NewLine();
                }

                foreach (KeyValueNode entry in withClause.Items)
                {
                    WriteIdentifier(entry.Key);
                    OwnedList<SimpleName> itemList = entry.Extras;
                    // The column-name list is written only when Extras is non-null and has
                    // entries. Each name is followed by a separator, and the trim then drops
                    // whatever follows the last remembered position before the closing text.
                    if (itemList is not null && itemList.Any)
                    {
                        Space();
                        PrintOpenParenthesis();
                        foreach (SimpleName name in entry.Extras)
                        {
                            WriteIdentifier(name);
                            ListCommaSpace();
                        }

                        PrintTrimToRememberedPosition();
                        PrintCloseParenthesis();
                    }

                    Space();
                    KeywordSpace(StringResolver.GetString(-322467819));
                    NewLine();
                    PrintOpenParenthesis();
                    WriteSubquery(entry.Value);
                    PrintCloseParenthesis();
                    // Writes a removable separator after every entry's closing text. The trim
                    // after the loop cuts back to the position recorded for the last entry, so no
                    // separator follows the final entry.
                    PrintOpeningParenthesis();
                    NewLine();
                }

                PrintTrimToRememberedPosition();
            }

            DecreaseIndent();
            NewLine();
        }

        /// <summary>
        /// A negated column is written as a keyword followed by its Left literal, and Right is
        /// ignored. Otherwise it is written as "Left keyword Right", with a space on each side of
        /// the keyword. The keyword shares its resolved id with the one between an entry name and
        /// its subquery in PrintWithClause.
        /// </summary>
        private void PrintCommonTableExpressionColumn(FlaggedPairNode3 column)
        {
            if (column.IsNegated())
            {
                KeywordSpace(StringResolver.GetString(-322476199));
                WriteDateLiteral(column.Left);
                return;
            }

            WriteDateLiteral(column.Left);
            KeywordSpaceBoth(StringResolver.GetString(-322467819));
            WriteIdentifier(column.Right);
        }

        private void PrintCloseParenthesis()
        {
            Out(StringResolver.GetString(-322502800));
        }

        private void PrintOpenParenthesis()
        {
            Out(StringResolver.GetString(-322502792));
        }

        /// <summary>
        /// Removes every trailing ',' character, not just one: "a,,," becomes "a". It stops on an
        /// empty builder instead of reading past the start.
        /// </summary>
        private void PrintTrimTrailingCommas()
        {
            while (Builder.Length > 0 && Builder[^1] == ',')
            {
                Builder.Length--;
            }
        }

        /// <summary>
        /// Same loop as PrintTrimTrailingCommas, but for ';' characters; an empty builder is left
        /// unchanged.
        /// </summary>
        private void PrintTrimTrailingSemicolons()
        {
            while (Builder.Length > 0 && Builder[^1] == ';')
            {
                Builder.Length--;
            }
        }

        /// <summary>
        /// Breaks the line when the last character is ',' and writes a space otherwise, including
        /// when the builder is empty.
        /// </summary>
        private void PrintCommaOrSpace()
        {
            if (Builder.Length > 0 && Builder[^1] == ',')
            {
                NewLine();
            }
            else
            {
                Space();
            }
        }

        /// <summary>
        /// When compact is true, the keyword and items stay on the current line and Level is
        /// unchanged. When it is false, the clause starts on a new line and its items sit one level
        /// deeper until the end. Each item may carry an extra keyword, and the trailing separator
        /// is trimmed after the loop.
        /// </summary>
        private void PrintOrderByClause(SetClauseNode2 clause, bool compact)
        {
            if (!compact)
            {
                NewLine();
            }

            KeywordSpace(StringResolver.GetString(-322482161));
            if (!compact)
            {
                IncreaseIndent();
                NewLine();
            }

            foreach (OptionalClause2 item in clause.Assignments)
            {
                WriteExpression(item.Clause);
                if (item.GetEnabled())
                {
                    Space();
                    Keyword(StringResolver.GetString(-322466815));
                }

                ListCommaSpace();
            }

            PrintTrimToRememberedPosition();
            // When From is present, Left is written between two resolved strings. Right, if
            // present, is appended between two further strings, so Right never appears without
            // Left.
            OperandPairNode22 range = clause.From;
            if (range != null)
            {
                Out(StringResolver.GetString(-322568663));
                WriteExpression(range.Left);
                Out(StringResolver.GetString(-322482125));
                if (range.Right != null)
                {
                    Out(StringResolver.GetString(-322568616));
                    WriteExpression(range.Right);
                    Out(StringResolver.GetString(-322482092));
                }
            }

            // Lowers the indent only on the non-compact path, matching the IncreaseIndent above.
            if (!compact)
            {
                DecreaseIndent();
            }
        }

        #endregion

        #region Common methods

        /// <summary>
        /// Every IncreaseIndent in this file has a matching DecreaseIndent in the same method, so
        /// Level returns to its starting value once a construct is finished.
        /// </summary>
        private void IncreaseIndent()
        {
            Level++;
        }

        /// <summary>
        /// Refuses to go below zero: calling this at Level 0 throws instead of decrementing. An
        /// unbalanced decrease is therefore reported rather than producing negative indentation.
        /// </summary>
        private void DecreaseIndent()
        {
            if (Level <= 0)
            {
                throw new Exception(StringResolver.GetString(-322482107));
            }

            Level--;
        }

        /// <summary>
        /// Sets Level directly without the range check that DecreaseIndent applies.
        /// </summary>
        private void SetIndentLevel(int level)
        {
            Level = level;
        }

        #endregion

        /// <summary>
        /// Public entry point for a single expression. The explicit cast throws
        /// InvalidCastException when the argument is an IExpression that is not a SqlExpression.
        /// </summary>
        public override void PrintExpression(IExpression expression)
        {
            WriteExpression((SqlExpression)expression);
        }
    }
}
