/*
 * Turns statement nodes into formatted SQL by appending keywords, identifiers, punctuation and
 * nested expressions to a shared output builder, in the order the dialect needs. Column
 * definitions go through the type-argument, storage-clause and column-constraint printers. SET,
 * EXECUTE, UPDATE, rowset-function and set-operation printers each switch on a kind enum and hand
 * off to shared helpers such as PrintOnOffOption, PrintAssignmentOperator and
 * PrintCommaSeparatedList. Keyword text comes from StringResolver by numeric id rather than being
 * written inline. A remembered builder position is shared state: it is recorded before a separator
 * is written, so that TrimToRememberedPosition can cut off the last separator after a loop.
 */
using System;
using System.Linq;
using System.Text;
using Parser.Base;
using Parser.TSQL.Base;

// ReSharper disable CommentTypo
// ReSharper disable AccessToDisposedClosure
#pragma warning disable CS0693

namespace Parser.TSQL.FabricWarehouse
{
    public partial class StringOutput : BaseStringOutput
    {
        /// <summary>
        /// Writes the type name as a keyword, then up to two literal arguments in parentheses. For
        /// a node with FirstChild 10 and SecondChild 2 the output is the name, an open parenthesis,
        /// 10, a comma, 2 and a close parenthesis. With no FirstChild only the bare name is
        /// written.
        /// </summary>
        internal void PrintTypeArguments(DataTypeReference rootNode)
        {
            Keyword(rootNode.GetTypeName());
            // SecondChild is read only inside this branch. A node that has a SecondChild but no
            // FirstChild prints no parentheses and no arguments.
            if (rootNode.FirstChild != null)
            {
                OpenParenthesis();
                FormatStringLiteral(rootNode.FirstChild);
                if (rootNode.SecondChild != null)
                {
                    Comma();
                    FormatStringLiteral(rootNode.SecondChild);
                }
                CloseParenthesis();
            }
        }

        /// <summary>
        /// Writes, in this fixed order, an optional name after its keyword, a keyword with spaces
        /// on both sides when the node is flagged, and the option list. Each part is optional, so
        /// the method can write nothing at all.
        /// </summary>
        private void PrintStorageClause(FlaggedNode rootNode)
        {
            if (rootNode.Name != null)
            {
                KeywordSpace(StringResolver.GetString(-322480042));
                FormatTableReference(rootNode.Name);
            }

            if (rootNode.IsFlagged())
            {
                KeywordSpaceBoth(StringResolver.GetString(-322480054));
            }

            // An empty option collection skips the list call entirely, so no list delimiters
            // appear for a clause without options.
            if (rootNode.Options.Count > 0)
            {
                this.PrintCommaSeparatedList(rootNode.Options, PrintIndexColumn, true);
            }
        }

        /// <summary>
        /// Writes the optional index name after its keyword, then picks which column collection to
        /// list from the index type. Key-column types list KeyColumns through PrintIndexColumn.
        /// Columnstore types list IncludeColumns as plain identifiers.
        /// </summary>
        private void PrintIndexColumns(TableIndexDefinition rootNode)
        {
            if (rootNode.IdentifierName != null)
            {
                KeywordSpace(StringResolver.GetString(-322480042));
                FormatTableReference(rootNode.IdentifierName);
                // The trailing space separates the name from the column list that follows. It is
                // written even when the index type then writes no list.
                Space();
            }

            // There is no default branch, so an index type not named here writes nothing after the
            // name and raises no error.
            switch (rootNode.GetIndexType())
            {
                case IndexType.Clustered:
                case IndexType.NonClustered:
                case IndexType.Spatial:
                case IndexType.Standard:
                case IndexType.Unique:
                    this.PrintCommaSeparatedList(rootNode.KeyColumns, PrintIndexColumn, true);
                    break;
                case IndexType.Columnstore:
                case IndexType.NonClusteredColumnstore:
                    this.PrintCommaSeparatedList(rootNode.IncludeColumns, PrintIdentifier, true);
                    break;
                case IndexType.ClusteredColumnstore:
                // These two types deliberately write no column list. Only the optional name above
                // reaches the output.
                case IndexType.NonClusteredHash:
                    break;
            }
        }

        /// <summary>
        /// Each option writes its keyword, an equals sign and its value. The value comes from one
        /// fixed property of the node, and this switch alone sets that pairing. For example,
        /// PadIndex reads Compression and AllowRowLocks reads Partition. When adding an option, the
        /// property it reads must match the one the parser fills.
        /// </summary>
        private void PrintIndexOption(IndexDefinition rootNode)
        {
            switch (rootNode.GetOptionType())
            {
                case IndexOptionType.PadIndex:
                    Keyword(StringResolver.GetString(-322480006));
                    Eq();
                    PrintOnOffOption(rootNode.Compression);
                    break;
                case IndexOptionType.IgnoreDupKey:
                    Keyword(StringResolver.GetString(-322480022));
                    Eq();
                    PrintOnOffOption(rootNode.Filegroup);
                    break;
                case IndexOptionType.AllowRowLocks:
                    Keyword(StringResolver.GetString(-322479209));
                    Eq();
                    PrintOnOffOption(rootNode.Partition);
                    break;
                case IndexOptionType.AllowPageLocks:
                    Keyword(StringResolver.GetString(-322479231));
                    Eq();
                    PrintOnOffOption(rootNode.PrimaryKey);
                    break;
                case IndexOptionType.SortInTempDB:
                    Keyword(StringResolver.GetString(-322479192));
                    Eq();
                    PrintOnOffOption(rootNode.Sort);
                    break;
                case IndexOptionType.StatisticsNoRecompute:
                    Keyword(StringResolver.GetString(-322479147));
                    Eq();
                    PrintOnOffOption(rootNode.Padding);
                    break;
                case IndexOptionType.StatisticsIncremental:
                    Keyword(StringResolver.GetString(-322479114));
                    Eq();
                    PrintOnOffOption(rootNode.Fillfactor);
                    break;
                // Unlike the on/off options around it, this value is a general expression taken
                // from the Table property.
                case IndexOptionType.CompressionDelay:
                    Keyword(StringResolver.GetString(-322479333));
                    Eq();
                    FormatExpression(rootNode.Table);
                    break;
                // Writes the compression type, then a partition list only when Columns has items.
                // The list is introduced by the same keyword id that XmlCompression uses below.
                case IndexOptionType.DataCompression:
                    Keyword(StringResolver.GetString(-322479357));
                    Eq();
                    PrintDataCompressionType(rootNode.GetCompressionType());
                    // Any is tested so that an option without partitions ends right after the
                    // compression type, with no dangling keyword.
                    if (rootNode.Columns.Any)
                    {
                        KeywordSpace(StringResolver.GetString(-322479318));
                        this.PrintCommaSeparatedList(rootNode.Columns, PrintCompressionPartition, true);
                    }

                    break;
                case IndexOptionType.OptimizeForSequentialKey:
                    Keyword(StringResolver.GetString(-322479274));
                    Eq();
                    PrintOnOffOption(rootNode.Filestream);
                    break;
                // Mirrors the DataCompression layout, but the value is an on/off item from
                // IgnoreDup and the partitions come from IncludeColumns.
                case IndexOptionType.XmlCompression:
                    Keyword(StringResolver.GetString(-322479243));
                    Eq();
                    PrintOnOffOption(rootNode.IgnoreDup);
                    if (rootNode.IncludeColumns.Any)
                    {
                        KeywordSpace(StringResolver.GetString(-322479318));
                        this.PrintCommaSeparatedList(rootNode.IncludeColumns, PrintCompressionPartition, true);
                    }

                    break;
                // Any option type not handled above throws, rather than leaving a keyword with no
                // value in the output.
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Prints a partition entry as its First expression, optionally followed by a comma, a
        /// space and its Second expression. With First 1 and Second 3 the output is the text for 1,
        /// then the separator, then the text for 3. A null Second returns after First.
        /// </summary>
        private void PrintCompressionPartition(PairNode11 rootNode)
        {
            FormatExpression(rootNode.First);
            if (rootNode.Second == null)
            {
                return;
            }

            CommaSpace();
            FormatExpression(rootNode.Second);
        }

        /// <summary>
        /// Maps the compression enum to its resolved text and writes it with Out, not Keyword.
        /// Values outside the five listed cases throw, and the exception carries the value that
        /// failed.
        /// </summary>
        private void PrintDataCompressionType(DataCompressionType headerType)
        {
            string value;
            switch (headerType)
            {
                case DataCompressionType.ColumnstoreArchive:
                    value = StringResolver.GetString(-322479443);
                    break;
                case DataCompressionType.Columnstore:
                    value = StringResolver.GetString(-322479425);
                    break;
                case DataCompressionType.Page:
                    value = StringResolver.GetString(-322479480);
                    break;
                case DataCompressionType.Row:
                    value = StringResolver.GetString(-322479470);
                    break;
                case DataCompressionType.None:
                    value = StringResolver.GetString(-322479457);
                    break;
                default:
                    throw new ArgumentOutOfRangeException(StringResolver.GetString(-322568454), headerType, null);
            }

            Out(value);
        }

        /// <summary>
        /// Writes one column definition in a fixed order: name, type or collation form, computed
        /// clause, extra clause, row-end keyword, storage clause, not-null keyword, then constraint
        /// options. isInTable controls which constraint kinds are kept in the option loop.
        /// </summary>
        private void PrintColumnDefinition(ColumnDefinitionNode2 rootNode, bool isInTable)
        {
            PrintIdentifierWithSpace(rootNode.Name);
            // When DataType is null, a keyword and the Collation expression are written in place
            // of the type.
            if (rootNode.DataType != null)
            {
                PrintTypeArguments(rootNode.DataType);
            }
            else
            {
                KeywordSpace(StringResolver.GetString(-322467819));
                FormatExpression(rootNode.Collation);
            }

            // The computed part is written as an identifier after its keyword, with a space before
            // it to separate it from the type.
            if (rootNode.ComputedExpression != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479418));
                PrintIdentifier(rootNode.ComputedExpression);
            }

            // The extra clause always writes its keyword. Parentheses appear only when Seed is
            // set, and Increment is read only inside them. Seed 1 with Increment 1 gives the
            // keyword, then "(1, 1)". A null Seed gives the keyword alone, even if Increment is
            // set.
            if (rootNode.Extra != null)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322443997));
                if (rootNode.Extra.LowerBound != null)
                {
                    OpenParenthesis();
                    FormatExpression(rootNode.Extra.LowerBound);
                    if (rootNode.Extra.UpperBound != null)
                    {
                        CommaSpace();
                        FormatExpression(rootNode.Extra.UpperBound);
                    }

                    CloseParenthesis();
                }
            }

            if (rootNode.GetIsRowEnd())
            {
                Space();
                Keyword(StringResolver.GetString(-322479368));
            }

            if (rootNode.Constraints != null)
            {
                Space();
                PrintStorageClause(rootNode.Constraints);
            }

            // Only NotNull produces output here. Any other nullability value adds nothing at this
            // point.
            if (rootNode.GetNullability() == NullabilityType.NotNull)
            {
                Space();
                Keyword(StringResolver.GetString(-322479383));
            }

            // The property pattern matches only when Options is non-null and Count is above zero,
            // so a column without options skips the indented block entirely.
            switch (rootNode)
            {
                case { Options : { Count: > 0 } }:
                    // any records whether at least one constraint was written. The trim below
                    // runs only in that case.
                    OpenIndentedBlock();
                    bool any = false;
                    foreach (ColumnConstraintNode constraint in rootNode.Options)
                    {
                        // Outside a table definition, check, foreign-key, primary-key and unique
                        // constraints are all skipped.
                        if (!isInTable && constraint.GetConstraintType() switch
                        {
                            ColumnConstraintType.Check => true,
                            ColumnConstraintType.ForeignKey => true,
                            ColumnConstraintType.PrimaryKey => true,
                            ColumnConstraintType.UniqueKey => true,
                            _ => false
                        })
                        {
                            continue;
                        }

                        // Check and foreign-key constraints are skipped in every context.
                        // PrintColumnConstraint throws for those two types, so this filter must
                        // stay in front of the call. With options [Default, Check, PrimaryKey], a
                        // column in a table prints Default and PrimaryKey, while one outside a
                        // table prints only Default.
                        if (constraint.GetConstraintType() is ColumnConstraintType.Check or ColumnConstraintType.ForeignKey)
                        {
                            continue;
                        }

                        PrintColumnConstraint(constraint);
                        // MarkSpaceSeparator trims whitespace, records the position and then adds
                        // a space. The trim after the loop cuts back to the position recorded for
                        // the last constraint, which removes only that final space.
                        MarkSpaceSeparator();
                        any = true;
                    }

                    if (any)
                    {
                        TrimToRememberedPosition();
                    }

                    IndentOut();

                    break;
            }
        }

        /// <summary>
        /// Writes an optional constraint name after its keyword, then the constraint body.
        /// TrimWhiteSpace followed by Space makes every part start after exactly one space,
        /// whatever the builder ended with before. Default, PrimaryKey, UniqueKey and Nullability
        /// are handled. Any other type throws, with a message built from three resolved strings
        /// around the type name.
        /// </summary>
        internal virtual void PrintColumnConstraint(ColumnConstraintNode definitionNode)
        {
            if (definitionNode.Expression != null)
            {
                TrimWhiteSpace();
                Space();
                KeywordSpace(StringResolver.GetString(-322476261));
                FormatTableReference(definitionNode.Expression);
            }

            TrimWhiteSpace();
            Space();
            // Nullability writes nothing beyond the leading space, because not-null is written by
            // PrintColumnDefinition itself.
            switch (definitionNode.GetConstraintType())
            {
                case ColumnConstraintType.Default:
                    PrintDefaultConstraint(definitionNode.Reference);
                    break;
                case ColumnConstraintType.PrimaryKey:
                    KeywordSpace(StringResolver.GetString(-322476280));
                    KeywordSpace(StringResolver.GetString(-322568300));
                    break;
                case ColumnConstraintType.UniqueKey:
                    KeywordSpace(StringResolver.GetString(-322476234));
                    KeywordSpace(StringResolver.GetString(-322568300));
                    break;
                case ColumnConstraintType.Nullability:
                    break;
                default:
                    throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), ($"{StringResolver.GetString(-322568463)}{definitionNode.GetConstraintType()}{StringResolver.GetString(-322568686)}"));
            }
        }

        /// <summary>
        /// Writes the default keyword and its expression. When the not-for-replication flag is set,
        /// two more keywords follow.
        /// </summary>
        private void PrintDefaultConstraint(NotForReplicationClause rootNode)
        {
            KeywordSpace(StringResolver.GetString(-322476199));
            FormatExpression(rootNode.Option);
            if (rootNode.GetIsNotForReplication())
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467341));
                KeywordSpace(StringResolver.GetString(-322466935));
            }
        }

        /// <summary>
        /// Writes an optional local column list after two keywords, then the referenced table and
        /// its optional columns. The update action and then the delete action follow, each only
        /// when it is not Undefined, and the update action always comes first.
        /// </summary>
        private void PrintForeignKeyReferences(ForeignKeyConstraint rootNode)
        {
            // A constraint with no local columns starts directly at the referencing keyword. The
            // trailing space here is written only when the list was.
            if (rootNode.Columns.Any)
            {
                KeywordSpace(StringResolver.GetString(-322479592));
                KeywordSpace(StringResolver.GetString(-322479606));
                this.PrintCommaSeparatedList(rootNode.Columns, PrintIdentifier, true);
                Space();
            }

            KeywordSpace(StringResolver.GetString(-322471491));
            FormatTableReferenceWithSpace(rootNode.ReferencedTable);
            if (rootNode.ReferencedColumns.Any)
            {
                this.PrintCommaSeparatedList(rootNode.ReferencedColumns, PrintIdentifier, true);
            }

            if (rootNode.GetUpdateAction() != ForeignKeyAction.Undefined)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479616));
                PrintForeignKeyAction(rootNode.GetUpdateAction());
            }

            if (rootNode.GetDeleteAction() != ForeignKeyAction.Undefined)
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322479568));
                PrintForeignKeyAction(rootNode.GetDeleteAction());
            }
        }

        /// <summary>
        /// Maps a referential action to its keyword. Undefined is not handled and would throw,
        /// which is why both callers above test for it first.
        /// </summary>
        private void PrintForeignKeyAction(ForeignKeyAction beh)
        {
            switch (beh)
            {
                case ForeignKeyAction.NoAction:
                    Keyword(StringResolver.GetString(-322479584));
                    break;
                case ForeignKeyAction.Cascade:
                    Keyword(StringResolver.GetString(-322466708));
                    break;
                case ForeignKeyAction.SetDefault:
                    Keyword(StringResolver.GetString(-322479549));
                    break;
                case ForeignKeyAction.SetNull:
                    Keyword(StringResolver.GetString(-322479536));
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes the check keyword, an optional extra keyword when flagged, and then the operand
        /// expression in parentheses.
        /// </summary>
        private void PrintCheckConstraint(FlaggedChildNode rootNode)
        {
            KeywordSpace(StringResolver.GetString(-322466654));
            if (rootNode.IsFlagged())
            {
                KeywordSpace(StringResolver.GetString(-322479503));
            }

            OpenParenthesis();
            FormatExpression(rootNode.Operand);
            CloseParenthesis();
        }

        /// <summary>
        /// Every SET form starts with the same keyword id that PrintUpdateStatement uses for its
        /// assignment list. The kind then decides which node properties are read and printed.
        /// </summary>
        private void PrintSetStatement(WrappedNode3 rootNode)
        {
            KeywordSpace(StringResolver.GetString(-322478693));
            switch (rootNode.GetSetKind())
            {
                // Prints the listed option names, then after a space one more option from
                // VariableDesignator. PrintOnOffOption writes only option names.
                case SetType.OnOffItems:
                    this.PrintCommaSeparatedList(rootNode.Items, PrintOnOffOption, false);
                    Space();
                    PrintOnOffOption(rootNode.VariableDesignator);
                    break;
                // Writes a keyword, the Body expression and the Target option, then a trailing
                // space. A space separates Body and Target.
                case SetType.IdentityInsert:
                    KeywordSpace(StringResolver.GetString(-322478703));
                    FormatExpression(rootNode.Body);
                    Space();
                    PrintOnOffOption(rootNode.Target);
                    Space();
                    break;
                // Prints a variable, an assignment operator, and then either cursor options from
                // SecondOperand or the expression in AnsiNullsOption. SecondOperand takes
                // precedence when both are set.
                case SetType.LocalVarOperation:
                    PrintIdentifier(rootNode.LanguageLiteral);
                    PrintAssignmentOperator(rootNode.GetAssignmentKind());
                    if (rootNode.SecondOperand != null)
                    {
                        PrintCursorOptions(rootNode.SecondOperand);
                    }
                    else
                    {
                        FormatExpression(rootNode.AnsiNullsOption);
                    }

                    break;
                // Property assignment writes variable, a dot, the property name, an equals sign
                // and the value. The mutator case below replaces the equals sign and value with an
                // argument list built from Options.
                case SetType.LocalVarPropertyAssignment:
                    PrintIdentifier(rootNode.LanguageLiteral);
                    PrintDot();
                    PrintIdentifier(rootNode.Literal);
                    Eq();
                    FormatExpression(rootNode.AnsiNullsOption);
                    break;
                case SetType.LocalVarMutatorMethod:
                    PrintIdentifier(rootNode.LanguageLiteral);
                    PrintDot();
                    PrintIdentifier(rootNode.Literal);
                    this.PrintCommaSeparatedList(rootNode.Options, FormatExpression, true);
                    break;
                case SetType.TransactionIsolationLevel:
                    KeywordSpace(StringResolver.GetString(-322478661));
                    // Each isolation level maps to one keyword, and any other value throws.
                    switch (rootNode.GetIsolationLevel())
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
                    FormatExpression(rootNode.FormatOnlyOption);
                    break;
                case SetType.DateFormat:
                    KeywordSpace(StringResolver.GetString(-322478795));
                    // The switch expression picks one of six resolved strings. An unknown date
                    // format throws before anything after the leading keyword is written.
                    string output = rootNode.GetDateFormat() switch
                    {
                        DateFormatType.Dmy => StringResolver.GetString(-322478814),
                        DateFormatType.Dym => StringResolver.GetString(-322478760),
                        DateFormatType.Mdy => StringResolver.GetString(-322478770),
                        DateFormatType.Myd => StringResolver.GetString(-322478780),
                        DateFormatType.Ydm => StringResolver.GetString(-322478726),
                        DateFormatType.Ymd => StringResolver.GetString(-322478736),
                        _ => throw new ArgumentOutOfRangeException(StringResolver.GetString(-322440471), rootNode.GetDateFormat(), null),
                    };
                    Out(output);
                    break;
                case SetType.DateFirst:
                    KeywordSpace(StringResolver.GetString(-322478746));
                    FormatExpression(rootNode.QuotedIdentifierOption);
                    break;
                case SetType.ContextInfo:
                    KeywordSpace(StringResolver.GetString(-322444405));
                    FormatExpression(rootNode.ArithAbortOption);
                    break;
                case SetType.Language:
                    KeywordSpace(StringResolver.GetString(-322467633));
                    FormatExpression(rootNode.RowcountOption);
                    break;
                case SetType.LockTimeout:
                    KeywordSpace(StringResolver.GetString(-322478954));
                    FormatExpression(rootNode.NoCountOption);
                    break;
                // The four statistics kinds write only their keyword. No on/off value is printed
                // for them in this method.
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
                case SetType.DeadlockPriority:
                    KeywordSpace(StringResolver.GetString(-322478867));
                    // This switch has no default, so a priority outside Low, Normal and High
                    // leaves just the leading keyword and raises no error.
                    switch (rootNode.GetDeadlockPriority())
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
        /// Writes only the resolved name of one SET option, through Out. The switch expression
        /// throws for an unknown item before anything is written.
        /// </summary>
        private void PrintOnOffOption(SetOnOffOption rootNode)
        {
            string value = rootNode.GetItemType() switch
            {
                SetOnOffItemType.AnsiNulls => StringResolver.GetString(-322478996),
                SetOnOffItemType.AnsiNullDefaultOff => StringResolver.GetString(-322479009),
                SetOnOffItemType.AnsiNullDefaultOn => StringResolver.GetString(-322479036),
                SetOnOffItemType.AnsiDefaults => StringResolver.GetString(-322479053),
                SetOnOffItemType.AnsiPadding => StringResolver.GetString(-322478179),
                SetOnOffItemType.AnsiWarnings => StringResolver.GetString(-322478200),
                SetOnOffItemType.ArithAbort => StringResolver.GetString(-322478156),
                SetOnOffItemType.ArithIgnore => StringResolver.GetString(-322478171),
                SetOnOffItemType.ConcatNullYieldsNull => StringResolver.GetString(-322478125),
                SetOnOffItemType.CursorCloseOnCommit => StringResolver.GetString(-322478091),
                SetOnOffItemType.FmtOnly => StringResolver.GetString(-322478314),
                SetOnOffItemType.ForcePlan => StringResolver.GetString(-322478328),
                SetOnOffItemType.ImplicitTransactions => StringResolver.GetString(-322478280),
                SetOnOffItemType.NoCount => StringResolver.GetString(-322478244),
                SetOnOffItemType.NoExec => StringResolver.GetString(-322478258),
                SetOnOffItemType.NumericRoundAbort => StringResolver.GetString(-322478269),
                SetOnOffItemType.ParseOnly => StringResolver.GetString(-322478232),
                SetOnOffItemType.QuotedIdentifier => StringResolver.GetString(-322478440),
                SetOnOffItemType.RemoteProcTransactions => StringResolver.GetString(-322478464),
                SetOnOffItemType.ShowPlanAll => StringResolver.GetString(-322478429),
                SetOnOffItemType.ShowPlanText => StringResolver.GetString(-322478386),
                SetOnOffItemType.ShowPlanXml => StringResolver.GetString(-322478342),
                SetOnOffItemType.XactAbort => StringResolver.GetString(-322548968),
                _ => throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), rootNode.GetItemType(), null),
            };
            Out(value);
        }

        /// <summary>
        /// Maps each assignment operator to its resolved keyword. Both the SET statement and the
        /// UPDATE set items use it, so a new operator only needs adding here. Unknown values throw.
        /// </summary>
        private void PrintAssignmentOperator(AssignmentOperatorType beh)
        {
            switch (beh)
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
        /// Writes a keyword followed by the Action identifier.
        /// </summary>
        private void PrintMessageStatement(TableActionStatement rootNode)
        {
            KeywordSpace(StringResolver.GetString(-322478511));
            PrintIdentifier(rootNode.Action);
        }

        /// <summary>
        /// Writes the statement keyword, an optional Principal with an equals sign, the Options
        /// reference and any arguments. It then writes a mode-specific tail chosen by
        /// ExecuteAsWhat, and finally an optional Destination clause.
        /// </summary>
        private void PrintExecuteStatement(ExecuteAsStatement rootNode)
        {
            KeywordSpace(StringResolver.GetString(-322478521));
            if (rootNode.Principal != null)
            {
                PrintIdentifier(rootNode.Principal);
                Eq();
            }

            if (rootNode.Options != null)
            {
                FormatTableReference(rootNode.Options);
            }

            // The pattern is false for a null Arguments as well as an empty one. The indent level
            // is raised only around the list and lowered again straight after.
            if (rootNode.Arguments is { Any: true })
            {
                IndentIn();
                Space();
                this.PrintCommaSeparatedList(rootNode.Arguments, PrintExecuteArgument, false);
                IndentOut();
            }

            switch (rootNode.GetExecuteAsWhat())
            {
                // Caller writes a single keyword with a space before it.
                case ExecuteAsWhat.Caller:
                    KeywordSpaceBefore(StringResolver.GetString(-322478470));
                    break;
                case ExecuteAsWhat.User:
                    // User and Login each open an indented block, write their keyword, list the
                    // same Arguments collection again, and then remove the last tab with
                    // TrimLastTab.
                    OpenIndentedBlock();
                    KeywordSpace(StringResolver.GetString(-322478486));
                    this.PrintCommaSeparatedList(rootNode.Arguments, PrintExecuteArgument, false);
                    TrimLastTab();
                    break;
                case ExecuteAsWhat.Login:
                    OpenIndentedBlock();
                    KeywordSpace(StringResolver.GetString(-322481765));
                    this.PrintCommaSeparatedList(rootNode.Arguments, PrintExecuteArgument, false);
                    TrimLastTab();
                    break;
                // Expression writes the Arguments list inside parentheses instead of after a
                // keyword.
                case ExecuteAsWhat.Expression:
                    OpenParenthesis();
                    this.PrintCommaSeparatedList(rootNode.Arguments, PrintExecuteArgument, false);
                    CloseParenthesis();
                    break;
                // Invalid adds nothing. Only a value outside the enum throws.
                case ExecuteAsWhat.Invalid:
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }

            if (rootNode.Destination != null)
            {
                // Destination is written on its own indented block after its keyword, and
                // TrimLastTab removes the last tab afterwards.
                OpenIndentedBlock();
                KeywordSpace(StringResolver.GetString(-322481783));
                PrintIdentifier(rootNode.Destination);
                TrimLastTab();
            }
        }

        private void PrintExecuteArgument(FlaggedPairNode4 param)
        {
            if (param.Right != null)
            {
                PrintIdentifier(param.Right);
                Eq();
            }

            if (param.Left != null)
            {
                FormatExpression(param.Left);
            }

            if (param.GetFirstFlag())
            {
                KeywordSpaceBefore(StringResolver.GetString(-322479758));
            }
        }

        /// <summary>
        /// Writes the target identifier, a space and the type, then an optional equals sign and
        /// value. Up to three flag keywords follow in the fixed order original, ignored, clustered,
        /// each after a space. The ignored keyword uses the same id as the flag in
        /// PrintExecuteArgument.
        /// </summary>
        private void PrintColumnAlteration(OptionFlagsNode rootNode)
        {
            PrintIdentifier(rootNode.Target);
            Space();
            PrintTypeArguments(rootNode.Source);
            if (rootNode.Value != null)
            {
                Eq();
                FormatExpression(rootNode.Value);
            }

            if (rootNode.GetIsOriginal())
            {
                Space();
                Keyword(StringResolver.GetString(-322481730));
            }

            if (rootNode.GetIsIgnored())
            {
                Space();
                Keyword(StringResolver.GetString(-322479758));
            }

            if (rootNode.GetIsClustered())
            {
                Space();
                Keyword(StringResolver.GetString(-322481744));
            }
        }

        /// <summary>
        /// Cuts the builder back through TrimToPosition. Callers pair it with a RememberPosition
        /// call made before the separator they want removed.
        /// </summary>
        private void TrimToRememberedPosition()
        {
            TrimToPosition();
        }

        /// <summary>
        /// Trims whitespace, records the position and then writes a resolved string. A later
        /// TrimToRememberedPosition therefore removes that string along with anything written after
        /// it.
        /// </summary>
        private void BeginMarkedSection()
        {
            TrimWhiteSpace();
            RememberPosition();
            Out(StringResolver.GetString(-322508515));
        }

        private void MarkSpaceSeparator()
        {
            TrimWhiteSpace();
            RememberPosition();
            Space();
        }

        /// <summary>
        /// Starts a marked section, then checks whether the builder now ends with the marker text.
        /// If it does, only indentation tabs are appended; otherwise a full NewLine is written.
        /// </summary>
        private void PrintLineBreakWithIndent()
        {
            BeginMarkedSection();
            if (BuilderEndsWithMarker())
            {
                AppendIndent();
            }
            else
            {
                NewLine();
            }
        }

        private void AppendIndent()
        {
            AppendIndent(Builder);
        }

        /// <summary>
        /// Appends one tab per indent Level. At Level 2 it writes two tabs, and at Level 0 it
        /// writes nothing.
        /// </summary>
        private void AppendIndent(StringBuilder output)
        {
            for (int i = 0; i < Level; i++)
            {
                output.Append('\t');
            }
        }

        private bool BuilderEndsWithMarker()
        {
            return BuilderEndsWith(StringResolver.GetString(-322508300));
        }

        /// <summary>
        /// Compares the last searchString.Length characters of the builder with searchString,
        /// working backwards. For a builder of length 3 and a search of length 2, i = 1 compares
        /// Builder[2] with searchString[1], then i = 0 compares Builder[1] with searchString[0]. A
        /// builder shorter than the search string returns false before any indexing, which keeps
        /// the index from going below zero.
        /// </summary>
        private bool BuilderEndsWith(string searchString)
        {
            if (Builder.Length < searchString.Length)
            {
                return false;
            }

            for (int i = searchString.Length - 1; i >= 0; i--)
            {
                if (Builder[Builder.Length - searchString.Length + i] != searchString[i])
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Records the position before writing, so that a later trim to that position removes
        /// exactly this text and anything after it.
        /// </summary>
        private void MarkAndWrite(string text)
        {
            RememberPosition();
            Out(text);
        }

        private void PrintKeywordSpaceOnly()
        {
            KeywordSpace(StringResolver.GetString(-322481757));
        }

        /// <summary>
        /// Writes an UPDATE in a fixed clause order: optional Sources clause, statement keyword,
        /// optional hint clause, target, optional Output columns, the assignment list, and then
        /// optional trailing clauses. Each trailing clause starts on a new line, and their order in
        /// this method is their order in the output.
        /// </summary>
        private void PrintUpdateStatement(UpdateStatement2 rootNode)
        {
            if (rootNode.Sources != null)
            {
                FormatQueryClause(rootNode.Sources);
            }

            KeywordSpace(StringResolver.GetString(-322447140));
            if (rootNode.With != null)
            {
                // PrintTableHintClause ends with a space, and the NewLine then puts the target on
                // the next line.
                PrintTableHintClause(rootNode.With);
                NewLine();
            }

            // Top takes precedence. Filter is printed as the target only when Top is null, and it
            // is not checked for null here.
            if (rootNode.Top != null)
            {
                PrintRowsetFunction(rootNode.Top);
            }
            else
            {
                FormatTableReference(rootNode.Filter);
            }

            Space();
            if (rootNode.Output != null)
            {
                PrintIncludeColumns(rootNode.Output);
                Space();
            }

            KeywordSpace(StringResolver.GetString(-322478693));
            // IndentIn comes before NewLine so the set items start one level deeper. IndentOut
            // comes after the list so the trailing clauses return to statement level.
            IndentIn();
            NewLine();

            this.PrintCommaSeparatedList(rootNode.Hints, PrintUpdateSetItem, false);

            IndentOut();
            // OrderBy is printed by PrintTableHints, Return by WriteTableSourceList, Values by
            // PrintIntoClause, QueryOption by WriteOptionClause and Assignments by
            // FormatForClause. The helper that runs is chosen by the property, not by its name.
            if (rootNode.OrderBy != null)
            {
                NewLine();
                PrintTableHints(rootNode.OrderBy);
            }

            if (rootNode.Return != null)
            {
                NewLine();
                WriteTableSourceList(rootNode.Return);
            }

            if (rootNode.Values != null)
            {
                NewLine();
                PrintIntoClause(rootNode.Values);
            }

            if (rootNode.QueryOption != null)
            {
                NewLine();
                WriteOptionClause(rootNode.QueryOption);
            }

            if (rootNode.Assignments != null)
            {
                NewLine();
                FormatForClause(rootNode.Assignments);
            }
        }

        /// <summary>
        /// Sends the node to one of three printers by rowset function type. Each branch reads a
        /// different property of the node: DataType, Argument or Mode. Other types throw.
        /// </summary>
        private void PrintRowsetFunction(RowsetFunctionNode rootNode)
        {
            switch (rootNode.GetRowsetFunctionType())
            {
                case RowsetFunctionLimitedType.OpenRowset:
                    PrintOpenRowset(rootNode.DataType);
                    break;
                case RowsetFunctionLimitedType.OpenQuery:
                    PrintOpenQuery(rootNode.Argument);
                    break;
                case RowsetFunctionLimitedType.OpenDataSource:
                    PrintOpenDataSource(rootNode.Mode);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes the function keyword, Left and Right as literals in parentheses, then a dot and
        /// the Operator reference. The result is the call followed by a dotted object reference.
        /// </summary>
        private void PrintOpenDataSource(ComparisonNode rootNode)
        {
            Keyword(StringResolver.GetString(-322443333));
            OpenParenthesis();
            FormatIdentifierLiteral(rootNode.Left);
            CommaSpace();
            FormatIdentifierLiteral(rootNode.Right);
            CloseParenthesis();
            PrintDot();
            FormatTableReference(rootNode.Operator);
        }

        /// <summary>
        /// Writes the function keyword with the Source reference and the Destination literal,
        /// separated by a comma, inside parentheses.
        /// </summary>
        private void PrintOpenQuery(PairedClauseNode rootNode)
        {
            Keyword(StringResolver.GetString(-322551157));
            OpenParenthesis();
            FormatTableReference(rootNode.Source);
            CommaSpace();
            FormatIdentifierLiteral(rootNode.Destination);
            CloseParenthesis();
        }

        /// <summary>
        /// Writes the function keyword, then SecondPart and ThirdPart as comma-separated literals
        /// in parentheses.
        /// </summary>
        private void PrintOpenRowset(ScriptBlockNode rootNode)
        {
            Keyword(StringResolver.GetString(-322443356));
            OpenParenthesis();
            FormatIdentifierLiteral(rootNode.SecondPart);
            CommaSpace();
            FormatIdentifierLiteral(rootNode.ThirdPart);

            // FourthPart and FirstPart are written only as a pair when FourthPart is set, each
            // preceded by the same resolved separator. FirstPart is never printed without
            // FourthPart.
            if (rootNode.FourthPart != null)
            {
                Out(StringResolver.GetString(-322508482));
                FormatIdentifierLiteral(rootNode.FourthPart);
                Out(StringResolver.GetString(-322508482));
                FormatIdentifierLiteral(rootNode.FirstPart);
            }

            CloseParenthesis();
        }

        /// <summary>
        /// Writes the target from Value, then either a method-call form through
        /// WriteCaseExpression, or an assignment operator followed by the Expression value. Other
        /// item types throw.
        /// </summary>
        private void PrintUpdateSetItem(UpdateSetItemNode param)
        {
            FormatTableReference(param.Value);
            switch (param.GetUpdateSetItemType())
            {
                case UpdateSetItemType.MethodCall:
                    WriteCaseExpression(param.Target);
                    break;
                case UpdateSetItemType.Operator:
                    PrintAssignmentOperator(param.GetAssignmentOperatorType());
                    FormatExpression(param.Expression);
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Writes a keyword, the Condition in parentheses and then optional keywords for the
        /// enabled and forced flags. Forced adds two keywords, the first sharing its id with the
        /// not-for-replication wording in PrintDefaultConstraint. The method always ends with a
        /// space.
        /// </summary>
        private void PrintTableHintClause(ToggleOptionNode rootNode)
        {
            KeywordSpace(StringResolver.GetString(-322481704));
            OpenParenthesis();
            FormatExpression(rootNode.Condition);
            CloseParenthesis();
            if (rootNode.GetEnabled())
            {
                Space();
                Keyword(StringResolver.GetString(-322467462));
            }

            if (rootNode.GetForced())
            {
                Space();
                KeywordSpace(StringResolver.GetString(-322467341));
                Keyword(StringResolver.GetString(-322481714));
            }

            Space();
        }

        /// <summary>
        /// Writes the clause keyword, then the body on a new, indented line. The body is either
        /// Extra after a keyword (plus a second keyword when GetIsExpression is true) or, when
        /// Extra is null, the Expression. IndentOut restores the level only after the body.
        /// </summary>
        private void PrintIntoClause(WhereClause2 rootNode)
        {
            KeywordSpace(StringResolver.GetString(-322481723));
            IndentIn();
            NewLine();
            if (rootNode.Extra != null)
            {
                KeywordSpace(StringResolver.GetString(-322481671));
                if (rootNode.GetIsExpression())
                {
                    KeywordSpace(StringResolver.GetString(-322476362));
                }

                PrintIdentifier(rootNode.Extra);
            }
            else
            {
                FormatExpression(rootNode.Expression);
            }

            IndentOut();
        }

        /// <summary>
        /// Writes the optional WithClause and the first query specification. Each entry of
        /// SetOperations is then written as a block with its keyword, its Statements list and an
        /// optional Trailers list after another keyword, and the optional QueryOption clause comes
        /// last.
        /// </summary>
        private void PrintMergeStatement(SelectStatement rootNode)
        {
            if (rootNode.WithClause != null)
            {
                FormatQueryClause(rootNode.WithClause);
            }

            FormatQuerySpecification(rootNode.SelectClause);
            if (rootNode.SetOperations.Any)
            {
                NewLine();
                foreach (StatementBlock7 when in rootNode.SetOperations)
                {
                    KeywordSpace(StringResolver.GetString(-322481690));
                    if (when.Statements.Any)
                    {
                        foreach (QueryOptionsNode deleteParameter in when.Statements)
                        {
                            // Every statement is followed by ListCommaSpace, including the last.
                            // TrimToRememberedPosition after the loop cuts the builder back to the
                            // last remembered position.
                            WriteCaseExpression(deleteParameter);
                            ListCommaSpace();
                        }
                        TrimToRememberedPosition();
                    }

                    // Trailers get their leading space and keyword only when the collection has
                    // items, so an empty list leaves no stray keyword.
                    if (when.Trailers.Any)
                    {
                        Space();
                        KeywordSpace(StringResolver.GetString(-322481896));
                        foreach (SqlExpression constant in when.Trailers)
                        {
                            FormatExpression(constant);
                            ListCommaSpace();
                        }

                        TrimToRememberedPosition();
                    }

                    // Every block ends with a new line, so the next block or the option clause
                    // starts on its own line.
                    NewLine();
                }
            }

            // The option clause is written last, after all set-operation blocks, on a new line.
            if (rootNode.QueryOption != null)
            {
                NewLine();
                WriteOptionClause(rootNode.QueryOption);
            }
        }
    }
}
