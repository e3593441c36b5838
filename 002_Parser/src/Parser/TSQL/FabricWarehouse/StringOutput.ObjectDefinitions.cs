/*
 * Writes parsed warehouse-dialect statement nodes back out as SQL text by appending to the output
 * buffer and indent level that this partial class shares with BaseStringOutput. Each private
 * printer takes one node type and emits its keywords in a fixed order. Keyword text is fetched
 * from StringResolver by numeric id. Identifiers, expressions and table references go through
 * shared helpers such as PrintIdentifier, FormatExpression and PrintCommaSeparatedList. Layout
 * comes from pairing IndentIn with IndentOut and from trimming trailing separators after lists.
 * Any enum value without a case throws, and the text already written for that statement stays in
 * the buffer.
 */
using System;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse;

public partial class StringOutput :
    BaseStringOutput
{
    /// <summary>
    /// Writes the target of a trigger: a table reference for object triggers, or a single fixed
    /// keyword for the two scope cases. Any other TriggerOnType throws before anything is written.
    /// </summary>
    private void PrintTriggerOn(TriggerOnType onType, FullyQualifiedNameNode objectTriggeredOn)
    {
        switch (onType)
        {
            case TriggerOnType.Object:
                FormatTableReference(objectTriggeredOn);
                break;
            case TriggerOnType.Database:
                Keyword(StringResolver.GetString(-322466830));
                break;
            case TriggerOnType.AllServer:
                Keyword(StringResolver.GetString(-322466843));
                break;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322569048), onType, null);
        }
    }

    /// <summary>
    /// Writes the separator placed between the parts of a multi-part name in the procedure and
    /// function printers below.
    /// </summary>
    private void PrintDot()
    {
        Out(StringResolver.GetString(-322504098));
    }

    /// <summary>
    /// Writes a keyword call with one to three arguments, followed by its window specification. A
    /// null expTwo does not stop expThree from being written. For example, arguments (a, null, c)
    /// produce the keyword with (a, c), because each present argument adds its own comma-space. The
    /// closing parenthesis is always followed by a space, and then the window specification.
    /// </summary>
    private void PrintKeywordWithTypedArguments(string keyword, SqlExpression expOne, SqlExpression? expTwo, SqlExpression? expThree, FourPartNode windowSpecification)
    {
        Keyword(keyword);
        OpenParenthesis();
        FormatExpression(expOne);

        if (expTwo is not null)
        {
            CommaSpace();
            FormatExpression(expTwo);
        }

        if (expThree is not null)
        {
            CommaSpace();
            FormatExpression(expThree);
        }

        CloseParenthesis();
        Space();
        FormatWindowSpecification(windowSpecification);
    }

    /// <summary>
    /// Single-argument form of the printer above, with the same parenthesis, space and window
    /// layout.
    /// </summary>
    private void PrintKeywordWithTypedArgument(string keyword, SqlExpression expOne, FourPartNode windowSpecification)
    {
        Keyword(keyword);
        OpenParenthesis();
        FormatExpression(expOne);
        CloseParenthesis();
        Space();
        FormatWindowSpecification(windowSpecification);
    }

    /// <summary>
    /// Writes the alter-table statement head, then one of two item lists chosen by GetAlterType.
    /// </summary>
    private void PrintAlterTable(AlterTableStatement3 alterTableStatement)
    {
        KeywordSpace(StringResolver.GetString(-322476115));
        FormatTableReference(alterTableStatement.TableName);
        Space();
        var alterTableType = alterTableStatement.GetAlterType();
        switch (alterTableType)
        {
            // Add and Constraint share one path: a keyword and then the constraint items, each
            // written by PrintAlterTableAddItem.
            case AlterTableType.Add:
            case AlterTableType.Constraint:
                KeywordSpace(StringResolver.GetString(-322476059));
                PrintCommaSeparatedList(alterTableStatement.ConstraintItems, PrintAlterTableAddItem, false);
                break;
            // Drop prints PartitionItems through PrintAlterTableDropItem with no extra keyword of
            // its own; each item writes its own leading keyword.
            case AlterTableType.Drop:
                PrintCommaSeparatedList(alterTableStatement.PartitionItems, PrintAlterTableDropItem, false);
                break;
            // Any other alter type stops output here with the table name already written; the
            // message puts the enum value between two resolved strings.
            default:
                throw new TranspilationNotImplementedException($"{StringResolver.GetString(-322568993)}{alterTableStatement.GetAlterType()}{StringResolver.GetString(-322569014)}", null);
        }
    }

    /// <summary>
    /// Writes one drop item. The columns case writes a keyword, an optional existence-check keyword
    /// and a comma list of names. The constraint case writes its keyword and the same optional
    /// check.
    /// </summary>
    private void PrintAlterTableDropItem(AlterTableDropStatement dropItem)
    {
        switch (dropItem.GetDropItemType())
        {
            case AlterTableDropItemType.DropColumn:
                KeywordSpace(StringResolver.GetString(-322569123));
                if (dropItem.GetIfExists())
                {
                    KeywordSpace(StringResolver.GetString(-322464176));
                }
                PrintCommaSeparatedList(dropItem.DropItems, FormatTableReference, false);
                break;
            case AlterTableDropItemType.DropConstraint:
                KeywordSpace(StringResolver.GetString(-322569141));
                if (dropItem.GetIfExists())
                {
                    KeywordSpace(StringResolver.GetString(-322464176));
                }
                // The constraint name is written only when Action is set, so a missing name leaves
                // just the keywords.
                if (dropItem.Action is { } dropConstraint)
                {
                    PrintIdentifier(dropConstraint);
                }
                break;
            default:
                throw new NotImplementedException($"{StringResolver.GetString(-322569099)}{dropItem.GetDropItemType()}{StringResolver.GetString(-322502800)}");
        }
    }

    /// <summary>
    /// Writes one added item: either a column (name, space, type arguments) or a table constraint.
    /// A column item whose Options is null writes nothing at all.
    /// </summary>
    private void PrintAlterTableAddItem(ConstraintNode2 tableItem)
    {
        switch (tableItem.GetTableItemType())
        {
            case TableItemType.ColumnDefinition:
                if (tableItem.Options is { } columnDefinition)
                {
                    PrintIdentifier(columnDefinition.NameNode);
                    Space();
                    PrintTypeArguments(columnDefinition.SchemaNode);
                }
                break;
            case TableItemType.Constraint:
                // The optional constraint-name prefix comes first and ends with a space, so the
                // type keywords below follow directly.
                if (tableItem.Definition?.ColumnRef is { } tableConstraintIdentifier)
                {
                    KeywordSpace(StringResolver.GetString(-322476261));
                    PrintIdentifier(tableConstraintIdentifier);
                    Space();
                }
                // When ConstraintType() returns null, no type-specific text is written. An enum
                // value with no case here is skipped silently rather than throwing.
                if (tableItem.Definition?.GetConstraintType() is { } tableConstraintType)
                {
                    switch (tableConstraintType)
                    {
                        case AlterTableConstraintType.PrimaryKey:
                            {
                                KeywordSpace(StringResolver.GetString(-322476280));
                                KeywordSpace(StringResolver.GetString(-322476213));
                                var primaryKeyColumns = tableItem.Definition?.IndexOptions;
                                // The column list and its parentheses are written only when the
                                // list has at least one entry. A null or empty list leaves just
                                // the two keywords.
                                if (primaryKeyColumns is { Count: > 0})
                                {
                                    OpenParenthesis();
                                    PrintCommaSeparatedList(primaryKeyColumns, PrintIndexColumn, false);
                                    CloseParenthesis();
                                }
                            }
                            break;

                        case AlterTableConstraintType.Unique:
                            {
                                KeywordSpace(StringResolver.GetString(-322476234));
                                KeywordSpace(StringResolver.GetString(-322476213));
                                var uniqueKeyColumns = tableItem.Definition?.IndexOptions;
                                if (uniqueKeyColumns is { Count: > 0})
                                {
                                    OpenParenthesis();
                                    PrintCommaSeparatedList(uniqueKeyColumns, PrintIndexColumn, false);
                                    CloseParenthesis();
                                }
                            }
                            break;

                        // Foreign key layout is: keyword, optional child column list, space,
                        // reference keyword, optional referenced table, then optional parent
                        // column list. Each list is written only when it is non-empty.
                        case AlterTableConstraintType.ForeignKey:
                            {
                                KeywordSpace(StringResolver.GetString(-322476245));
                                var childColumns = tableItem.Definition?.ColumnList;
                                if (childColumns is not null)
                                {
                                    if (childColumns.Count > 0)
                                    {
                                        OpenParenthesis();
                                        PrintCommaSeparatedList(childColumns, PrintIdentifier, false);
                                        CloseParenthesis();
                                    }
                                }

                                Space();
                                KeywordSpace(StringResolver.GetString(-322471491));
                                if (tableItem.Definition?.ReferencedTable is { } referencingTable)
                                {
                                    FormatTableReference(referencingTable);
                                }

                                {
                                    var parentColumns = tableItem.Definition?.ReferencedColumns;
                                    if (parentColumns is { Count: > 0})
                                    {
                                        OpenParenthesis();
                                        PrintCommaSeparatedList(parentColumns, PrintIdentifier, false);
                                        CloseParenthesis();
                                    }
                                }
                            }
                            break;

                        // The check case always writes both parentheses, so a null CheckExpression
                        // gives an empty pair.
                        case AlterTableConstraintType.Check:
                            KeywordSpace(StringResolver.GetString(-322466654));
                            OpenParenthesis();
                            if (tableItem.Definition?.CheckExpression is { } checkExpression)
                            {
                                FormatExpression(checkExpression);
                            }
                            CloseParenthesis();
                            break;
                    }
                }

                // This trailing keyword is written for every constraint item, including those
                // whose type produced no text, with a space placed before it.
                KeywordSpaceBefore(StringResolver.GetString(-322568300));
                break;
            default:
                throw new NotImplementedException($"{StringResolver.GetString(-322568317)}{tableItem.GetTableItemType()}{StringResolver.GetString(-322502800)}");
        }
    }

    /// <summary>
    /// Writes two keywords and the copy target. The source clause starts on its own line and
    /// appears only when CopySourceNode is set.
    /// </summary>
    private void PrintAddFile(CopyIntoStatement copyIntoStatement)
    {
        KeywordSpace(StringResolver.GetString(-322467290));
        KeywordSpace(StringResolver.GetString(-322466830));
        FormatTableReference(copyIntoStatement.CopyTargetNode);
        if (copyIntoStatement.CopySourceNode is not null)
        {
            NewLine();
            KeywordSpace(StringResolver.GetString(-322479418));
            PrintIdentifier(copyIntoStatement.CopySourceNode);
        }
    }

    /// <summary>
    /// Writes a keyword and, only when an expression is present, a space and the expression. With
    /// no expression, no trailing space is left behind.
    /// </summary>
    private void PrintOptionalExpressionClause(SingleExpressionStatement singleExpressionStatement)
    {
        Keyword(StringResolver.GetString(-322476170));
        if (singleExpressionStatement.Expression is { } expression)
        {
            Space();
            FormatExpression(expression);
        }
    }

    /// <summary>
    /// Ignores its node and writes one fixed keyword. The parameter only selects this overload for
    /// the node type.
    /// </summary>
    private void PrintSimpleKeywordA(PlainStatement plainStatement)
    {
        Keyword(StringResolver.GetString(-322476181));
    }

    /// <summary>
    /// Same as PrintSimpleKeywordA for another node type, with a different fixed keyword.
    /// </summary>
    private void PrintSimpleKeywordB(PlainStatement2 plainStatement)
    {
        Keyword(StringResolver.GetString(-322476390));
    }

    /// <summary>
    /// Writes a keyword and the condition, then hands the body to PrintStatementBlock, which
    /// chooses the block or single-statement layout.
    /// </summary>
    private void PrintKeywordExpressionStatement(ConditionalStatement7 conditionalStatement)
    {
        KeywordSpace(StringResolver.GetString(-322476402));
        FormatExpression(conditionalStatement.Condition);
        PrintStatementBlock(conditionalStatement.ThenStatement);
    }

    /// <summary>
    /// The second keyword appears only when IsEnabled() is true. The identifier is skipped entirely
    /// when Body is null.
    /// </summary>
    private void PrintKeywordIdentifierClause(FlaggedStatement2 flaggedStatement)
    {
        KeywordSpace(StringResolver.GetString(-322476414));
        if (flaggedStatement.IsEnabled())
        {
            KeywordSpace(StringResolver.GetString(-322476362));
        }
        if (flaggedStatement.Body is not null)
        {
            PrintIdentifier(flaggedStatement.Body);
        }
    }

    /// <summary>
    /// Writes a keyword, an extra keyword when GetNegated() is true, and then whichever of Left and
    /// Right are non-null, in that order.
    /// </summary>
    private void PrintKeywordIdentifierPairClause(ComparisonStatement comparisonStatement)
    {
        KeywordSpace(StringResolver.GetString(-322476373));
        if (comparisonStatement.GetNegated())
        {
            KeywordSpace(StringResolver.GetString(-322476362));
        }
        if (comparisonStatement.Left is not null)
        {
            PrintIdentifier(comparisonStatement.Left);
        }
        if (comparisonStatement.Right is not null)
        {
            PrintIdentifier(comparisonStatement.Right);
        }
    }

    /// <summary>
    /// Writes a fetch statement in this order: keyword, optional mode, optional flag keyword,
    /// cursor, offset, then any target variables.
    /// </summary>
    private void PrintFetch(FetchStatement fetchStatement)
    {
        KeywordSpace(StringResolver.GetString(-322476328));

        // The mode and its following keyword are written only when the mode is specified. With
        // Unspecified mode, the cursor name follows the first keyword directly.
        if (fetchStatement.GetFetchMode() != FetchMode.Unspecified)
        {
            var fetchMode = fetchStatement.GetFetchMode();
            switch (fetchMode)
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
                // Absolute and Relative also write the position expression from VariableNode after
                // their keyword. The other modes write the keyword alone.
                case FetchMode.Absolute:
                    KeywordSpace(StringResolver.GetString(-322476514));
                    FormatExpression(fetchStatement.VariableNode);
                    break;
                case FetchMode.Relative:
                    KeywordSpace(StringResolver.GetString(-322476527));
                    FormatExpression(fetchStatement.VariableNode);
                    break;
                default:
                    throw new TranspilationNotImplementedException($"{StringResolver.GetString(-322568282)}{fetchStatement.GetFetchMode()}{StringResolver.GetString(-322568235)}", null);
            }
            // KeywordSpaceBoth puts spaces on both sides, which separates this keyword from the
            // mode text written just before it.
            KeywordSpaceBoth(StringResolver.GetString(-322466470));
        }
        if (fetchStatement.GetIsAbsolute())
        {
            KeywordSpace(StringResolver.GetString(-322476362));
        }
        if (fetchStatement.CursorExpression is not null)
        {
            PrintIdentifier(fetchStatement.CursorExpression);
        }
        if (fetchStatement.OffsetExpression is not null)
        {
            PrintIdentifier(fetchStatement.OffsetExpression);
        }
        // Target variables go in an indented block, one per line. The position is marked after
        // each variable so that TrimToRememberedPosition can cut the newline following the last
        // one before IndentOut.
        if (fetchStatement.Variables.Any)
        {
            NewLine();
            Keyword(StringResolver.GetString(-322467810));
            OpenIndentedBlock();
            foreach (var variable in fetchStatement.Variables)
            {
                PrintIdentifier(variable);
                BeginMarkedSection();
                NewLine();
            }
            TrimToRememberedPosition();
            IndentOut();
        }
    }

    /// <summary>
    /// Same shape as PrintKeywordIdentifierClause: a negation keyword when GetNegated() is true,
    /// then the body identifier if present.
    /// </summary>
    private void PrintKeywordIdentifierOptionalClause(NegatableStatement negatableStatement)
    {
        KeywordSpace(StringResolver.GetString(-322476544));
        if (negatableStatement.GetNegated())
        {
            KeywordSpace(StringResolver.GetString(-322476362));
        }
        if (negatableStatement.Body is not null)
        {
            PrintIdentifier(negatableStatement.Body);
        }
    }

    /// <summary>
    /// Writes two keywords and the body name. A null Body still writes PrintIdentifier's
    /// placeholder text.
    /// </summary>
    private void PrintKeywordNamedClause(FlaggedStatement3 flaggedStatement)
    {
        KeywordSpace(StringResolver.GetString(-322476489));
        KeywordSpace(StringResolver.GetString(-322464871));
        PrintIdentifier(flaggedStatement.Body);
    }

    /// <summary>
    /// Writes a keyword followed by the statement list, each item formatted as an expression and
    /// separated by commas.
    /// </summary>
    private void PrintKeywordExpressionList(StatementList statementList)
    {
        KeywordSpace(StringResolver.GetString(-322476502));
        PrintCommaSeparatedList(statementList.Statements, FormatExpression, false);
    }

    /// <summary>
    /// Writes keyword, condition, space and then-branch. The else keyword and branch are added only
    /// when ElseStatement is set. Both PrintStatementBlock paths end on a new line, so the else
    /// keyword starts a fresh line.
    /// </summary>
    private void PrintSetVariable(IfElseStatement ifElseStatement)
    {
        KeywordSpace(StringResolver.GetString(-322476450));
        FormatExpression(ifElseStatement.Condition);
        Space();
        PrintStatementBlock(ifElseStatement.ThenStatement);
        if (ifElseStatement.ElseStatement is null)
        {
            return;
        }

        Keyword(StringResolver.GetString(-322476457));
        PrintStatementBlock(ifElseStatement.ElseStatement);
    }

    /// <summary>
    /// Lays out a branch body. A begin/end block goes on its own lines. Any other statement goes on
    /// an indented line of its own. In both cases trailing whitespace and one trailing semicolon
    /// are trimmed, so the branch does not end with the statement's own terminator.
    /// </summary>
    private void PrintStatementBlock(Statement statement)
    {
        if ((object)statement is StatementBlock3 block)
        {
            NewLine();
            PrintBeginEndBlock(block);
            TrimWhiteSpace();
            TrimTrailingSemicolon();
            NewLine();
            return;
        }

        OpenIndentedBlock();
        PrintStatement(statement);
        TrimWhiteSpace();
        TrimTrailingSemicolon();
        CloseIndentedBlock();
    }

    /// <summary>
    /// Writes the opening keyword, each inner statement in an indented block and the closing
    /// keyword. TrimWhiteSpace removes whatever the last statement left after itself, so the
    /// closing keyword follows one clean newline at the outer indent.
    /// </summary>
    private void PrintBeginEndBlock(StatementBlock3 block)
    {
        Keyword(StringResolver.GetString(-322466479));
        OpenIndentedBlock();
        foreach (var statement in block.Statements)
        {
            PrintStatement(statement);
        }
        TrimWhiteSpace();
        CloseIndentedBlock();
        Keyword(StringResolver.GetString(-322466437));
    }

    /// <summary>
    /// Writes the routine head: name, parameters one per line inside parentheses, the return
    /// clause, optional options list and the body keyword on its own line. Exactly one body
    /// follows, checked in order: a three-part external name, then a begin/end block, then a
    /// keyword with an indented query. The first non-null one wins, and if none is set no body is
    /// written.
    /// </summary>
    private void PrintCreateProcedure(CreateFunctionStatement createFunctionStatement)
    {
        KeywordSpace(StringResolver.GetString(-322468794));
        FormatTableReference(createFunctionStatement.FunctionName);
        OpenParenthesis();
        OpenIndentedBlock();
        PrintCommaNewLineSeparatedList(createFunctionStatement.Parameters, PrintColumnAlteration, false);
        CloseIndentedBlock();
        CloseParenthesis();
        NewLine();
        KeywordSpace(StringResolver.GetString(-322476470));
        if (createFunctionStatement.ExecuteAs is not null)
        {
            PrintIdentifier(createFunctionStatement.ExecuteAs);
            Space();
        }
        PrintTypeArguments(createFunctionStatement.ReturnType);
        if (createFunctionStatement.ReturnColumns.Any)
        {
            NewLine();
            KeywordSpace(StringResolver.GetString(-322467341));
            PrintCommaSeparatedList(createFunctionStatement.ReturnColumns, PrintFunctionOption, false);
        }
        NewLine();
        Keyword(StringResolver.GetString(-322467819));
        NewLine();
        // In the external-name form, WithOptions and AsClause are written even when null.
        // PrintIdentifier then emits its placeholder, so the dotted name always has three parts.
        if (createFunctionStatement.SetOptions is not null)
        {
            KeywordSpace(StringResolver.GetString(-322471075));
            KeywordSpace(StringResolver.GetString(-322471092));
            PrintIdentifier(createFunctionStatement.SetOptions);
            PrintDot();
            PrintIdentifier(createFunctionStatement.WithOptions);
            PrintDot();
            PrintIdentifier(createFunctionStatement.AsClause);
            return;
        }
        if (createFunctionStatement.FunctionOptions is not null)
        {
            PrintBeginEndBlock(createFunctionStatement.FunctionOptions);
            return;
        }
        if (createFunctionStatement.Declaration is not null)
        {
            Keyword(StringResolver.GetString(-322476170));
            OpenIndentedBlock();
            PrintMergeStatement(createFunctionStatement.Declaration);
            CloseIndentedBlock();
        }
    }

    /// <summary>
    /// Mirrors PrintCreateProcedure for CreateFunctionStatement2. It uses the same head layout and
    /// the same three body forms, checked in the same order.
    /// </summary>
    private void PrintAlterProcedure(CreateFunctionStatement2 alterStatement)
    {
        KeywordSpace(StringResolver.GetString(-322476420));
        FormatTableReference(alterStatement.ReturnType);
        OpenParenthesis();
        OpenIndentedBlock();
        PrintCommaNewLineSeparatedList(alterStatement.Parameters, PrintColumnAlteration, false);
        CloseIndentedBlock();
        CloseParenthesis();
        NewLine();
        KeywordSpace(StringResolver.GetString(-322476470));
        if (alterStatement.Owner is not null)
        {
            PrintIdentifier(alterStatement.Owner);
            Space();
        }
        PrintTypeArguments(alterStatement.ReturnDataType);
        if (alterStatement.ReturnColumns.Any)
        {
            NewLine();
            KeywordSpace(StringResolver.GetString(-322467341));
            PrintCommaSeparatedList(alterStatement.ReturnColumns, PrintFunctionOption, false);
        }
        NewLine();
        Keyword(StringResolver.GetString(-322467819));
        NewLine();
        // Name, BodyOptions and Scope2 are tested in that order. The first one set decides the
        // body, and the rest are ignored.
        if (alterStatement.Name is not null)
        {
            KeywordSpace(StringResolver.GetString(-322471075));
            KeywordSpace(StringResolver.GetString(-322471092));
            PrintIdentifier(alterStatement.Name);
            PrintDot();
            PrintIdentifier(alterStatement.Schema);
            PrintDot();
            PrintIdentifier(alterStatement.Options);
            return;
        }
        if (alterStatement.BodyOptions is not null)
        {
            PrintBeginEndBlock(alterStatement.BodyOptions);
            return;
        }
        if (alterStatement.Scope2 is not null)
        {
            Keyword(StringResolver.GetString(-322476170));
            OpenIndentedBlock();
            PrintMergeStatement(alterStatement.Scope2);
            CloseIndentedBlock();
        }
    }

    /// <summary>
    /// Writes a name with an optional string-literal suffix, an optional parameter block, an
    /// optional options clause and then the body keyword on its own line. The body is either a
    /// three-part external name, with early return, or every statement in Statements in order.
    /// </summary>
    private void PrintCreateView(CreateProcedureStatement createStatement)
    {
        KeywordSpace(StringResolver.GetString(-322467946));
        FormatTableReference(createStatement.ProcedureName);
        if (createStatement.Parameters is not null)
        {
            Out(StringResolver.GetString(-322463873));
            FormatStringLiteral(createStatement.Parameters);
        }
        // The parenthesised block appears only when there is at least one parameter, so a
        // parameterless definition has no empty parentheses.
        if (createStatement.ProcedureParameters.Any)
        {
            OpenParenthesis();
            OpenIndentedBlock();
            PrintCommaNewLineSeparatedList(createStatement.ProcedureParameters, PrintColumnAlteration, false);
            CloseIndentedBlock();
            CloseParenthesis();
        }
        if (createStatement.Options is not null)
        {
            NewLine();
            PrintWithClause(createStatement.Options);
        }
        NewLine();
        Keyword(StringResolver.GetString(-322467819));
        NewLine();
        if (createStatement.WithClause is not null)
        {
            KeywordSpace(StringResolver.GetString(-322471075));
            KeywordSpace(StringResolver.GetString(-322471092));
            PrintIdentifier(createStatement.WithClause);
            PrintDot();
            PrintIdentifier(createStatement.ReplicationClause);
            PrintDot();
            PrintIdentifier(createStatement.ExecuteClause);
            return;
        }
        foreach (var statement in createStatement.Statements)
        {
            PrintStatement(statement);
        }
    }

    /// <summary>
    /// Writes one keyword followed by the comma-separated procedure options.
    /// </summary>
    private void PrintWithClause(OptionListNode2 optionList)
    {
        KeywordSpace(StringResolver.GetString(-322467341));
        PrintCommaSeparatedList(optionList.Items, PrintProcedureOption, false);
    }

    /// <summary>
    /// Same layout as PrintCreateView for CompoundStatement8. A non-null First selects the
    /// three-part external body, otherwise every statement is written in order.
    /// </summary>
    private void PrintCreateFunction(CompoundStatement8 createStatement)
    {
        KeywordSpace(StringResolver.GetString(-322476439));
        FormatTableReference(createStatement.Header);
        if (createStatement.Condition is not null)
        {
            Out(StringResolver.GetString(-322463873));
            FormatStringLiteral(createStatement.Condition);
        }
        if (createStatement.Clauses.Any)
        {
            OpenParenthesis();
            OpenIndentedBlock();
            PrintCommaNewLineSeparatedList(createStatement.Clauses, PrintColumnAlteration, false);
            CloseIndentedBlock();
            CloseParenthesis();
        }
        if (createStatement.Body is not null)
        {
            NewLine();
            PrintWithClause(createStatement.Body);
        }
        NewLine();
        Keyword(StringResolver.GetString(-322467819));
        NewLine();
        if (createStatement.First is not null)
        {
            KeywordSpace(StringResolver.GetString(-322471075));
            KeywordSpace(StringResolver.GetString(-322471092));
            PrintIdentifier(createStatement.First);
            PrintDot();
            PrintIdentifier(createStatement.Second);
            PrintDot();
            PrintIdentifier(createStatement.Third);
            return;
        }
        foreach (var statement in createStatement.Statements)
        {
            PrintStatement(statement);
        }
    }

    /// <summary>
    /// Writes one procedure option as a keyword. Execute-as delegates to PrintExecuteAs, and an
    /// unknown option type throws.
    /// </summary>
    private void PrintProcedureOption(ProcedureOptionNode procedureOption)
    {
        switch (procedureOption.GetProcedureOption())
        {
            case ProcedureOptionType.ExecuteAs:
                PrintExecuteAs(procedureOption.Options);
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
    /// Writes one function option. Encryption and SchemaBinding use the same resolved strings as
    /// the procedure and trigger option printers.
    /// </summary>
    private void PrintFunctionOption(FunctionOptionsNode functionOption)
    {
        switch (functionOption.GetOption())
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
                PrintExecuteAs(functionOption.Options);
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
    /// Writes one trigger option in the same way as the two option printers above. Its execute-as
    /// clause comes from Body.
    /// </summary>
    private void PrintTriggerOption(TriggerOptions triggerOption)
    {
        switch (triggerOption.GetTriggerOptionType())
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
                PrintExecuteAs(triggerOption.Body);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Writes a keyword and a space, then either a fixed principal keyword or, for LiteralName, the
    /// Principal as an identifier literal. The leading keyword is already written when an unknown
    /// type throws.
    /// </summary>
    private void PrintExecuteAs(ExecuteAsClause executeAsClause)
    {
        KeywordSpace(StringResolver.GetString(-322479822));
        switch (executeAsClause.GetExecuteAsType())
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
                FormatIdentifierLiteral(executeAsClause.Principal);
                break;
            default:
                throw new ArgumentOutOfRangeException(StringResolver.GetString(-322568215));
        }
    }

    /// <summary>
    /// Writes the create-table head and then one of three shapes chosen by GetTableType. addGo is
    /// only passed through to PrintColumnDefinition.
    /// </summary>
    private void PrintCreateTable(CreateTableStatement3 createTableStatement, bool addGo)
    {
        KeywordSpace(StringResolver.GetString(-322467290));
        KeywordSpace(StringResolver.GetString(-322534166));
        FormatTableReferenceWithSpace(createTableStatement.TableName);
        switch (createTableStatement.GetTableType())
        {
            // Standard tables always get parentheses, even with no columns. Each part prints as a
            // column definition when DefaultValue is set, otherwise as index columns when Name is
            // set. A line break follows every part, and the one after the last part is trimmed.
            case CreateTableType.Standard:
                OpenParenthesis();
                OpenIndentedBlock();
                if (createTableStatement.Columns.Any)
                {
                    foreach (var tableDefinitionPart in createTableStatement.Columns)
                    {
                        if (tableDefinitionPart.DefaultValue is not null)
                        {
                            PrintColumnDefinition(tableDefinitionPart.DefaultValue, addGo);
                        }
                        else if (tableDefinitionPart.Name is not null)
                        {
                            PrintIndexColumns(tableDefinitionPart.Name);
                        }
                        PrintLineBreakWithIndent();
                    }
                    TrimToRememberedPosition();
                }
                CloseIndentedBlock();
                CloseParenthesis();
                // The partition and distribution clauses share the same leading keyword. The
                // distribution clause also writes ClusteredIndex in parentheses.
                if (createTableStatement.PartitionOption is not null)
                {
                    NewLine();
                    KeywordSpace(StringResolver.GetString(-322467334));
                    PrintIdentifier(createTableStatement.PartitionOption);
                }
                if (createTableStatement.Distribution is not null)
                {
                    NewLine();
                    KeywordSpace(StringResolver.GetString(-322467334));
                    PrintIdentifier(createTableStatement.Distribution);
                    OpenParenthesis();
                    PrintIdentifier(createTableStatement.ClusteredIndex);
                    CloseParenthesis();
                }
                if (createTableStatement.Location is not null)
                {
                    NewLine();
                    KeywordSpace(StringResolver.GetString(-322568420));
                    PrintIdentifier(createTableStatement.Location);
                }
                // The table options block comes last in the standard shape, each clause on its own
                // line.
                if (createTableStatement.IdentityOption is not null)
                {
                    NewLine();
                    PrintTableOptions(createTableStatement.IdentityOption);
                }
                break;
            // The select shape writes optional table options, then the body keyword and the query,
            // each starting on a new line.
            case CreateTableType.Select:
                NewLine();
                if (createTableStatement.IdentityOption is not null)
                {
                    PrintTableOptions(createTableStatement.IdentityOption);
                    NewLine();
                }
                Keyword(StringResolver.GetString(-322467819));
                NewLine();
                PrintMergeStatement(createTableStatement.Options);
                break;
            // The clone shape writes a keyword and the source table after a line break, and no
            // column list.
            case CreateTableType.Clone:
                NewLine();
                KeywordSpace(StringResolver.GetString(-322568437));
                FormatTableReference(createTableStatement.SchemaName);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Writes a keyword and then the options inside parentheses. Each parenthesis sits on its own
    /// line around an indented comma list.
    /// </summary>
    private void PrintTableOptions(ItemListNode5 tableOptions)
    {
        Keyword(StringResolver.GetString(-322467341));
        OpenParenthesis();
        OpenIndentedBlock();
        PrintCommaSeparatedList(tableOptions.Items, PrintTableOption, false);
        CloseIndentedBlock();
        CloseParenthesis();
    }

    /// <summary>
    /// Dispatches on the option type to the clustering, distribution and partition printers.
    /// </summary>
    private void PrintTableOption(WarehouseTableOptions tableOption)
    {
        switch (tableOption.GetTableOptionType())
        {
            case TableOptionType.Clustering:
                PrintClusteringOption(tableOption.Storage);
                break;

            case TableOptionType.Distribution:
                PrintDistributionOption(tableOption.Partition);
                break;

            case TableOptionType.Partition:
                PrintPartitionOption(tableOption.Distribution);
                break;

            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Writes one clustering choice. Two of the five kinds are bare keywords. The others add a list
    /// of index columns or plain column names.
    /// </summary>
    private void PrintClusteringOption(ClusteringOptionsNode clusteringOption)
    {
        switch (clusteringOption.GetClusteringType())
        {
            case ClusteringTableOptionType.ClusteredIndex:
                Keyword(StringResolver.GetString(-322568391));
                PrintCommaSeparatedList(clusteringOption.Options, PrintIndexColumn, true);
                break;

            case ClusteringTableOptionType.ColumnsIndexOrder:
                Keyword(StringResolver.GetString(-322568413));
                PrintCommaSeparatedList(clusteringOption.Columns, PrintIdentifier, true);
                break;
            case ClusteringTableOptionType.ColumnstoreIndex:
                Keyword(StringResolver.GetString(-322568379));
                break;
            case ClusteringTableOptionType.Heap:
                Keyword(StringResolver.GetString(-322568339));
                break;

            case ClusteringTableOptionType.ClusterBy:
                Keyword(StringResolver.GetString(-322568352));
                PrintCommaSeparatedList(clusteringOption.Columns, PrintIdentifier, true);
                break;
            default:
                throw new ArgumentOutOfRangeException();
        }
    }

    /// <summary>
    /// Writes a keyword, an equals sign and one distribution kind. Only the hash kind adds a target
    /// column in parentheses.
    /// </summary>
    private void PrintDistributionOption(DistributionNode2 distributionOption)
    {
        Keyword(StringResolver.GetString(-322568559));
        Eq();

        switch (distributionOption.GetDistributionType())
        {
            case DistributionTableOptionType.Hash:
                Keyword(StringResolver.GetString(-322483817));
                OpenParenthesis();
                PrintIdentifier(distributionOption.DistributionTarget);
                CloseParenthesis();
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
    /// Writes the partition clause: keyword, then a new line with an open parenthesis, the boundary
    /// column, a keyword with spaces on both sides and the range side. It then writes a new line
    /// with the values list, and a final line holding the close parenthesis. Any range type other
    /// than Left or Right throws with the clause half written.
    /// </summary>
    private void PrintPartitionOption(PartitionRangeNode2 partitionOption)
    {
        Keyword(StringResolver.GetString(-322481475));
        NewLine();
        OpenParenthesis();
        PrintIdentifier(partitionOption.Boundary);
        KeywordSpaceBoth(StringResolver.GetString(-322481347));

        switch (partitionOption.GetRangeType())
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
        PrintCommaSeparatedList(partitionOption.Values, FormatExpression, true);
        NewLine();
        CloseParenthesis();
    }

    /// <summary>
    /// Raises the indent before the line break so that the new line starts at the deeper level.
    /// </summary>
    private void OpenIndentedBlock()
    {
        IndentIn();
        NewLine();
    }

    /// <summary>
    /// Lowers the indent before the line break so that the next line returns to the outer level.
    /// </summary>
    private void CloseIndentedBlock()
    {
        IndentOut();
        NewLine();
    }

    /// <summary>
    /// Lowers the indent and drops a single trailing tab if the output ends with one. It reads the
    /// last character, so the buffer must not be empty when it is called.
    /// </summary>
    private void TrimLastTab()
    {
        IndentOut();
        var builder = Builder;
        if (builder[^1] == '\t')
        {
            Builder.Length -= 1;
        }
    }

    /// <summary>
    /// Writes an InsertStatement node: an optional query prefix, a keyword, optional hints and an
    /// indented section for the target. Next come the optional column list, hints and value rows,
    /// then the optional query, execute source and output keywords. The indent is lowered without a
    /// newline, so the for-clause and option-clause lines that follow start at the outer level.
    /// </summary>
    private void PrintCreateIndex(InsertStatement insertStatement)
    {
        if (insertStatement.Target is not null)
        {
            FormatQueryClause(insertStatement.Target);
        }
        KeywordSpace(StringResolver.GetString(-322466924));
        if (insertStatement.Source is not null)
        {
            PrintTableHintClause(insertStatement.Source);
        }
        IndentIn();
        NewLine();
        KeywordSpace(StringResolver.GetString(-322467810));
        FormatTableReferenceWithSpace(insertStatement.TableName);
        if (insertStatement.Return is not null)
        {
            PrintIncludeColumns(insertStatement.Return);
        }
        if (insertStatement.Columns.Any)
        {
            PrintCommaSeparatedList(insertStatement.Columns, FormatTableReference, true);
        }
        if (insertStatement.Select is not null)
        {
            NewLine();
            PrintTableHints(insertStatement.Select);
        }
        NewLine();
        // Each row is followed by a line break, and the break after the last row is trimmed back.
        if (insertStatement.Values.Any)
        {
            KeywordSpace(StringResolver.GetString(-322466935));
            foreach (var row in insertStatement.Values)
            {
                FormatValuesRow(row);
                PrintLineBreakWithIndent();
            }
            TrimToRememberedPosition();
        }
        if (insertStatement.Top is not null)
        {
            PrintMergeStatement(insertStatement.Top);
        }
        if (insertStatement.Where is not null)
        {
            PrintExecuteStatement(insertStatement.Where);
        }
        if (insertStatement.GetHasOutput())
        {
            KeywordSpace(StringResolver.GetString(-322476199));
            Keyword(StringResolver.GetString(-322466935));
        }
        IndentOut();
        if (insertStatement.Output is not null)
        {
            NewLine();
            FormatForClause(insertStatement.Output);
        }
        if (insertStatement.OptionClause is not null)
        {
            NewLine();
            WriteOptionClause(insertStatement.OptionClause);
        }
    }

    /// <summary>
    /// Writes a keyword and the elements, each through PrintTableHintLimited.
    /// </summary>
    private void PrintIncludeColumns(ElementListNode elementList)
    {
        KeywordSpace(StringResolver.GetString(-322467341));
        PrintCommaSeparatedList(elementList.Items, PrintTableHintLimited, true);
    }

    /// <summary>
    /// Formats every child of the node as an expression in one comma-separated list.
    /// </summary>
    private void PrintExpressionList(ItemListNode3 itemList)
    {
        PrintCommaSeparatedList(itemList.GetChildren(), FormatExpression, true);
    }

    /// <summary>
    /// Writes a name. A null node or null Name writes a fixed placeholder instead of throwing.
    /// BracketedIdentifier2 names are wrapped in two resolved delimiter strings, and other names
    /// are written unchanged.
    /// </summary>
    private void PrintIdentifier(SimpleName name)
    {
        if (name is null || name.Name is null)
        {
            Out(StringResolver.GetString(-322568485));
            return;
        }

        Out(name is BracketedIdentifier2
            ? StringResolver.GetString(-322562363) + name.Name + StringResolver.GetString(-322562307)
            : name.Name);
    }

    private void PrintIdentifierWithSpace(SimpleName name)
    {
        PrintIdentifier(name);
        Space();
    }

    /// <summary>
    /// Writes a DeleteStatement node: an optional query prefix, a keyword, optional hints, then a
    /// second keyword and the source. The source is a rowset function when OutputClause is set,
    /// otherwise FromClause as a table reference. Each later clause is optional and starts on its
    /// own line, in a fixed order.
    /// </summary>
    private void PrintCreateStatistics(DeleteStatement deleteStatement)
    {
        if (deleteStatement.Target is not null)
        {
            FormatQueryClause(deleteStatement.Target);
        }
        KeywordSpace(StringResolver.GetString(-322466860));
        if (deleteStatement.WithClause is not null)
        {
            PrintTableHintClause(deleteStatement.WithClause);
            Space();
        }
        KeywordSpace(StringResolver.GetString(-322466470));
        if (deleteStatement.OutputClause is not null)
        {
            PrintRowsetFunction(deleteStatement.OutputClause);
        }
        else
        {
            FormatTableReferenceWithSpace(deleteStatement.FromClause);
        }
        if (deleteStatement.WhereClause is not null)
        {
            NewLine();
            PrintIncludeColumns(deleteStatement.WhereClause);
        }
        if (deleteStatement.WhereCurrentOf is not null)
        {
            NewLine();
            PrintTableHints(deleteStatement.WhereCurrentOf);
        }
        if (deleteStatement.OutputIntoClause is not null)
        {
            NewLine();
            WriteTableSourceList(deleteStatement.OutputIntoClause);
        }
        if (deleteStatement.ReturningClause is not null)
        {
            NewLine();
            PrintIntoClause(deleteStatement.ReturningClause);
        }
        if (deleteStatement.TableHints is not null)
        {
            NewLine();
            FormatForClause(deleteStatement.TableHints);
        }
        if (deleteStatement.QueryOptions is not null)
        {
            NewLine();
            WriteOptionClause(deleteStatement.QueryOptions);
        }
    }

    /// <summary>
    /// Writes up to two sections. When Lead, Tail or SecondItems is present, it writes the
    /// FirstItems list and a second keyword, then Lead, or Tail if there is no Lead, plus
    /// SecondItems. Otherwise, FirstItems is written under its keyword whenever the list is
    /// non-empty.
    /// </summary>
    private void PrintTableHints(MultiListNode multiList)
    {
        var hasSource = multiList.Lead is not null || multiList.Tail is not null || multiList.SecondItems.Any;
        if (hasSource)
        {
            Keyword(StringResolver.GetString(-322479758));
            OpenIndentedBlock();
            PrintCommaSeparatedList(multiList.FirstItems, FormatColumnDefinition, false);
            CloseIndentedBlock();
            Keyword(StringResolver.GetString(-322467810));
            OpenIndentedBlock();
            if (multiList.Lead is not null)
            {
                PrintIdentifier(multiList.Lead);
            }
            else if (multiList.Tail is not null)
            {
                FormatTableReference(multiList.Tail);
            }
            if (multiList.SecondItems.Any)
            {
                Space();
                PrintCommaSeparatedList(multiList.SecondItems, PrintIdentifier, true);
            }
            TrimLastTab();
        }
        if (!hasSource && multiList.FirstItems.Any)
        {
            Keyword(StringResolver.GetString(-322479758));
            OpenIndentedBlock();
            PrintCommaSeparatedList(multiList.FirstItems, FormatColumnDefinition, false);
            TrimLastTab();
        }
    }

    /// <summary>
    /// Writes a keyword, then either a single named cursor with its options, or a comma-separated
    /// list of typed variables. With no Target and an empty Declarations list, only the keyword is
    /// written.
    /// </summary>
    private void PrintCursorDeclaration(DeclareVariableStatement declareStatement)
    {
        KeywordSpace(StringResolver.GetString(-322479769));
        if (declareStatement.Target is not null)
        {
            PrintIdentifierWithSpace(declareStatement.Target);
            PrintCursorOptions(declareStatement.Value);
            return;
        }

        if (declareStatement.Declarations.Count <= 0)
        {
            return;
        }

        // Every declaration is followed by a list separator, and TrimToRememberedPosition cuts the
        // separator left after the last one.
        foreach (var declaration in declareStatement.Declarations)
        {
            PrintCursorVariable(declaration);
            ListCommaSpace();
        }
        TrimToRememberedPosition();
    }

    /// <summary>
    /// Writes cursor flags in a fixed order: optional scope keyword, a fixed keyword, optional
    /// insensitive keyword, and a keyword written when GetGlobal() is false. Then come the cursor
    /// type, update mode and forward-only flag, and finally the query and an optional column list.
    /// </summary>
    private void PrintCursorOptions(StatementBlock6 cursorOptions)
    {
        if (cursorOptions.GetLocal())
        {
            KeywordSpace(StringResolver.GetString(-322479975));
        }
        KeywordSpace(StringResolver.GetString(-322554283));
        if (cursorOptions.GetInsensitive())
        {
            KeywordSpace(StringResolver.GetString(-322479993));
        }
        if (!cursorOptions.GetGlobal())
        {
            KeywordSpace(StringResolver.GetString(-322479941));
        }

        switch (cursorOptions.GetCursorType())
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

            // Default cursor type and Unknown update mode write nothing. Other unlisted values
            // throw with part of the declaration already written.
            case CursorType.Default:
                break;

            default:
                throw new ArgumentOutOfRangeException();
        }

        switch (cursorOptions.GetUpdateMode())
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

        if (cursorOptions.GetForwardOnly())
        {
            KeywordSpace(StringResolver.GetString(-322480065));
        }

        // The query is indented under its keyword. IndentOut has no newline here, so the optional
        // column list appears on the next line at the outer level.
        Keyword(StringResolver.GetString(-322467031));
        OpenIndentedBlock();
        PrintMergeStatement(cursorOptions.Name);
        IndentOut();
        if (cursorOptions.GetScrollable())
        {
            NewLine();
            KeywordSpace(StringResolver.GetString(-322480086));
            PrintCommaSeparatedList(cursorOptions.Items, PrintIdentifier, false);
        }
    }

    /// <summary>
    /// Writes a variable name, a space and its type. An initializer is added after a keyword only
    /// when Value is set.
    /// </summary>
    private void PrintCursorVariable(DeclaredTypeNode declaredVariable)
    {
        PrintIdentifierWithSpace(declaredVariable.Identifier);
        PrintTypeArguments(declaredVariable.DataType);
        if (declaredVariable.Value is not null)
        {
            Space();
            KeywordSpace(StringResolver.GetString(-322463881));
            FormatExpression(declaredVariable.Value);
        }
    }
}
