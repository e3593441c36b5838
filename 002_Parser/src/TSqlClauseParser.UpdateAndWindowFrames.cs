/*
 * Parses a set of T-SQL constructs by recursive descent, with every method reading tokens through
 * the shared lookahead state it inherits: LookAheadToken, Token, Advance and TryConsumeToken. Each
 * method builds its node from the lookahead token's range before consuming anything, fills fields
 * as tokens are consumed, and on success sets EndOffset from the last consumed token. On any
 * mismatch it returns false, leaves the partly filled node in its out parameter, and does not
 * restore the tokens already consumed. Larger parsers call smaller ones in grammar order: the
 * UPDATE parser calls the SET-item and WHERE parsers, and the window-frame parsers call one
 * another for their bounds. Lookup tables indexed by token id choose a branch before any token is
 * consumed; a non-zero entry marks the token kind as a member.
 */
using System.Collections.Generic;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.Base;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Reads one trigger option. ENCRYPTION, SCHEMABINDING and NATIVE_COMPILATION are single
    /// keywords that only set the option type. EXECUTE or EXEC leads to a full EXECUTE AS clause.
    /// Any other token fails without consuming anything.
    /// </summary>
    private bool ParseTriggerOption(out TriggerOptions option)
    {
        // The node starts at the option's first token, so its range covers the keyword or the
        // whole EXECUTE AS clause.
        option = new TriggerOptions(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Encryption:
            {
                Advance();
                option.SetTriggerOptionType(TriggerOptionType.Encryption);
                break;
            }
            case TokenId.Schemabinding:
            {
                Advance();
                option.SetTriggerOptionType(TriggerOptionType.SchemaBinding);
                break;
            }
            case TokenId.Native_Compilation:
            {
                Advance();
                option.SetTriggerOptionType(TriggerOptionType.NativeCompilation);
                break;
            }
            default:
            {
                var tokenId = GetLookAheadTokenKind();
                // The EXECUTE or EXEC token is still the lookahead here, so ParseExecuteAsClause
                // receives the complete clause text. Its node is stored as Body and is the only
                // part of the option that carries data.
                if (tokenId == TokenId.Execute
                    || tokenId == TokenId.Exec)
                {
                    if (!ParseExecuteAsClause(out var execAsClause))
                    {
                        return false;
                    }
                    option.Body = execAsClause;
                    option.SetTriggerOptionType(TriggerOptionType.ExecuteAs);
                }
                else
                {
                    return false;
                }

                break;
            }
        }
        // Token is the last consumed token at this point, so the option ends where its keyword or
        // clause ends.
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses TRIM( [LEADING|TRAILING|BOTH] expr [FROM expr] ). The function keyword is consumed
    /// unchecked, so the caller must already have matched it. The trim type defaults to Both when
    /// no specifier is written.
    /// </summary>
    private bool ParseTrimFunction(out TrimExpressionNode trimFunction)
    {
        var token = LookAheadToken;
        trimFunction = new TrimExpressionNode(token.TextRange);
        SqlExpression characters = null;

        // Advance skips the function name without looking at its kind; only the opening
        // parenthesis after it is checked.
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        // Setting Both first means TRIM(col) and TRIM(BOTH col) produce the same node.
        trimFunction.SetTrimType(TrimType.Both);
        SqlExpression valueExpression;
        // A token flagged in TrimSpecifierTokens that is not LEADING, TRAILING or BOTH reaches the
        // default branch and fails. An unflagged token skips the switch and is parsed as the first
        // expression.
        if (TrimSpecifierTokens[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Leading:
                    Advance();
                    trimFunction.SetTrimType(TrimType.Leading);
                    break;
                case TokenId.Trailing:
                    Advance();
                    trimFunction.SetTrimType(TrimType.Trailing);
                    break;
                case TokenId.Both:
                    Advance();
                    trimFunction.SetTrimType(TrimType.Both);
                    break;
                default:
                    return false;
            }
        }
        
        // The first expression goes into TrimSource provisionally. Whether it really is the source
        // is only known once the parser sees whether FROM follows.
        if (!ParseOrExpression(out valueExpression))
        {
            return false;
        }
        trimFunction.TrimSource = valueExpression;

        // With FROM present, the first expression was the character set. For TRIM(LEADING 'x' FROM
        // col), 'x' is first parsed into TrimSource, then moved to TrimCharacters, and col becomes
        // TrimSource. Without FROM, TRIM(LEADING col) keeps col as the source and leaves
        // TrimCharacters unset.
        if (GetLookAheadTokenKind() == TokenId.From)
        {
            Advance();
            if (!ParseOrExpression(out characters))
            {
                return false;
            }
            trimFunction.TrimCharacters = trimFunction.TrimSource;
            trimFunction.TrimSource = characters;
        }

        // The closing parenthesis is required even after a successful FROM part, so TRIM('x' FROM
        // col must fail here.
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        trimFunction.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseTruncateItem(out TruncateItemNode truncateTableIndexItem)
    {
        truncateTableIndexItem = new TruncateItemNode(LookAheadToken.TextRange);
        // AheadTwoIs looks at the token after the lookahead. In 2 TO 5 that token is TO, so the
        // item is handed to ParseBetweenPredicate as a Range; in 3, 4 it is a comma, so the
        // expression branch runs.
        if (AheadTwoIs(TokenId.To))
        {
            if (!ParseBetweenPredicate(out TwoOperandNode2 valueRange))
            {
                return false;
            }
            truncateTableIndexItem.Target = valueRange;
            truncateTableIndexItem.SetItemType(TruncateItemType.Range);
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] 
                 != 0
                 || AheadIsIdentifier()
                 || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart()
                 || AheadIsStatementKeyword()
                 || AheadIsRankingFunctionCall())
        {
            // The expression branch is guarded by the same set of expression-start tests the WHERE
            // parser uses. Any token they reject fails before anything is consumed.
            if (!ParseOrExpression(out var partitionNumberExpression))
            {
                return false;
            }
            truncateTableIndexItem.Operand = partitionNumberExpression;
            truncateTableIndexItem.SetItemType(TruncateItemType.PartitionNumberExpression);
        }
        else
        {
            return false;
        }

        truncateTableIndexItem.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses keyword ( expr AS datatype ). The value goes to Head and the type to Body. The
    /// leading keyword is consumed without a kind check, so the caller decides which function this
    /// is.
    /// </summary>
    private bool ParseCastCall(out HeadBodyNode tryCastFunction)
    {
        tryCastFunction = new HeadBodyNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        SqlExpression value;
        // The whole value is parsed with ParseOrExpression before AS is required. AS therefore
        // cannot appear inside the value unless that parser consumes it.
        if (!ParseOrExpression(out value))
        {
            return false;
        }
        tryCastFunction.Head = value;
        if (!TryConsumeToken(TokenId.As))
        {
            return false;
        }
        DataTypeReference dataType;
        if (!ParseDataType(out dataType))
        {
            return false;
        }
        tryCastFunction.Body = dataType;
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        tryCastFunction.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseTwoOrThreeArgumentCall(out TryConvertFunction tryConvertFunction)
    {
        tryConvertFunction = new TryConvertFunction(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        DataTypeReference dataType;
        if (!ParseDataType(out dataType))
        {
            return false;
        }
        tryConvertFunction.Source = dataType;
        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }
        SqlExpression value;
        if (!ParseOrExpression(out value))
        {
            return false;
        }
        tryConvertFunction.Left = value;
        // The third argument is taken only when a comma follows the second. A trailing comma with
        // nothing after it fails inside ParseOrExpression.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            SqlExpression style;
            if (!ParseOrExpression(out style))
            {
                return false;
            }
            tryConvertFunction.Right = style;
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        tryConvertFunction.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses keyword ( expr AS datatype [USING string] ). It stores the value in Source, the type
    /// in JoinedTable, and the optional string in JoinCondition of the JoinClause node.
    /// </summary>
    private bool ParseConvertCall(out JoinClause convertCall)
    {
        convertCall = new JoinClause(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        SqlExpression value;
        if (!ParseOrExpression(out value))
        {
            return false;
        }
        convertCall.Source = value;
        if (!TryConsumeToken(TokenId.As))
        {
            return false;
        }
        DataTypeReference dataType;
        if (!ParseDataType(out dataType))
        {
            return false;
        }
        convertCall.JoinedTable = dataType;
        if (GetLookAheadTokenKind() == TokenId.Using)
        {
            Advance();
            QuotedStringLiteral culture;
            // After USING only a quoted string operand is accepted. A variable or identifier in
            // that position makes ParseStringOperand fail, and the whole call fails with it.
            if (!ParseStringOperand(out culture))
            {
                return false;
            }
            convertCall.JoinCondition = culture;
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        convertCall.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a source through ParseQueryOptions, then an optional alias with an optional single
    /// column alias in parentheses. The source goes to Target, the alias to First and the column
    /// alias to Second.
    /// </summary>
    private bool ParseAliasedTableSource(out TripleOperandNode tableSource)
    {
        tableSource = new TripleOperandNode(LookAheadToken.TextRange);
        QueryOptionsNode source;
        if (!ParseQueryOptions(out source))
        {
            return false;
        }
        tableSource.Target = source;
        // AheadIsAliasName decides whether an alias follows at all. The AS keyword is optional and
        // skipped when present, so both src AS a and src a set First to a.
        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }
            SimpleName alias;
            if (!ParseObjectNameToken(out alias))
            {
                return false;
            }
            tableSource.First = alias;
            // Only one column alias fits inside the parentheses. A comma after it fails, because a
            // close parenthesis is required next.
            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();
                SimpleName columnAlias;
                if (!ParseObjectNameToken(out columnAlias))
                {
                    return false;
                }
                tableSource.Second = columnAlias;
                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
            }
        }
        tableSource.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips a leading keyword, parses a block with ParseBlock into Second, then requires an alias
    /// name into Third. AS between them is optional, but the name itself is not.
    /// </summary>
    private bool ParseNamedAlias(out UnpivotClause2 namedAlias)
    {
        namedAlias = new UnpivotClause2(LookAheadToken.TextRange);
        Advance();
        BlockNode block;
        if (!ParseBlock(out block))
        {
            return false;
        }
        namedAlias.Second = block;
        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
        }
        SimpleName alias;
        if (!ParseObjectNameToken(out alias))
        {
            return false;
        }
        namedAlias.Third = alias;
        namedAlias.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses keyword ( column-reference ). Exactly one possibly dotted name is accepted between
    /// the parentheses and stored in Inner7.
    /// </summary>
    private bool ParseParenthesizedRowset(out WrappedNode5 rowset)
    {
        rowset = new WrappedNode5(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        FullyQualifiedNameNode name;
        if (!ParseColumnReference(out name))
        {
            return false;
        }
        rowset.Inner7 = name;
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        rowset.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one item of an UPDATE SET list. It is either an expression-led method call, or a
    /// column reference followed by = or a compound assignment operator and a value.
    /// </summary>
    private bool ParseUpdateSetItem(out UpdateSetItemNode updateSetItem)
    {
        var token = LookAheadToken;
        updateSetItem = new UpdateSetItemNode(token.TextRange);
        FullyQualifiedNameNode columnRef = null;
        // AheadIsExpressionStart is tested before the column-reference tables. Any token it
        // accepts is always parsed as a method call through ParseQueryOptions and is never treated
        // as an assignment target.
        if (AheadIsExpressionStart())
        {
            QueryOptionsNode methodCall;
            if (!ParseQueryOptions(out methodCall))
            {
                return false;
            }
            updateSetItem.Target = methodCall;
            updateSetItem.SetUpdateSetItemType(UpdateSetItemType.MethodCall);
        }
        else if (ColumnReferenceStartTokens[(int)LookAheadToken.Id] != 0
                 || AheadIsIdentifier())
        {
            if (!ParseColumnReference(out columnRef))
            {
                return false;
            }
            // Each compound operator maps to its own AssignmentOperatorType. For col += 1 the type
            // becomes AdditionAssignment. A column with no operator after it, as in SET col, fails
            // here.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Equality:
                {
                    Advance();
                    updateSetItem.SetAssignmentOperatorType(AssignmentOperatorType.Assignment);
                    break;
                }
                case TokenId.AdditionAssignment:
                {
                    Advance();
                    updateSetItem.SetAssignmentOperatorType(AssignmentOperatorType.AdditionAssignment);
                    break;
                }
                case TokenId.SubtractionAssignment:
                {
                    Advance();
                    updateSetItem.SetAssignmentOperatorType(AssignmentOperatorType.SubtractionAssignment);
                    break;
                }
                case TokenId.MultiplicationAssignment:
                {
                    Advance();
                    updateSetItem.SetAssignmentOperatorType(AssignmentOperatorType.MultiplicationAssignment);
                    break;
                }
                case TokenId.DivisionAssignment:
                {
                    Advance();
                    updateSetItem.SetAssignmentOperatorType(AssignmentOperatorType.DivisionAssignment);
                    break;
                }
                case TokenId.ModuloAssignment:
                {
                    Advance();
                    updateSetItem.SetAssignmentOperatorType(AssignmentOperatorType.ModuloAssignment);
                    break;
                }
                case TokenId.AndAssignment:
                {
                    Advance();
                    updateSetItem.SetAssignmentOperatorType(AssignmentOperatorType.AndAssignment);
                    break;
                }
                case TokenId.XorAssignment:
                {
                    Advance();
                    updateSetItem.SetAssignmentOperatorType(AssignmentOperatorType.XorAssignment);
                    break;
                }
                case TokenId.OrAssignment:
                {
                    Advance();
                    updateSetItem.SetAssignmentOperatorType(AssignmentOperatorType.OrAssignment);
                    break;
                }
                default:
                {
                    return false;
                }
            }
            SqlExpression valueExpression;
            // ParseExpressionOrDefault is used so that SET col = DEFAULT is accepted as well as an
            // ordinary expression.
            if (!ParseExpressionOrDefault(out valueExpression))
            {
                return false;
            }
            updateSetItem.Expression = valueExpression;
            updateSetItem.SetUpdateSetItemType(UpdateSetItemType.Operator);
            // The column is stored only after the value parses. On failure, Value stays null even
            // though the column reference was consumed.
            updateSetItem.Value = columnRef;
        }
        else
        {
            return false;
        }
        updateSetItem.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses UPDATE [TOP(...)] target [WITH hints] SET items [FOR] [OUTPUT] [FROM] [WHERE]
    /// [OPTION]. The optional clauses after SET are each checked once in that fixed order.
    /// </summary>
    private bool ParseUpdateStatement(out UpdateStatement2 updateStatement)
    {
        updateStatement = new UpdateStatement2(LookAheadToken.TextRange);
        Advance();
        // TOP is optional and must come before the target. ParseParenthesizedTopClause is entered
        // with TOP still as the lookahead.
        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            ToggleOptionNode topRowFilter;
            if (!ParseParenthesizedTopClause(out topRowFilter))
            {
                return false;
            }
            updateStatement.With = topRowFilter;
        }
        // The target is a rowset function when the token is flagged in RowsetFunctionStartTokens,
        // and a column-style name otherwise. The rowset test runs first, so a token in both tables
        // is parsed as a rowset function.
        if (RowsetFunctionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            RowsetFunctionNode rowsetFunction;
            if (!ParseRowsetFunction(out rowsetFunction))
            {
                return false;
            }
            updateStatement.Top = rowsetFunction;
        }
        else if (ColumnReferenceStartTokens[(int)LookAheadToken.Id] != 0
                 || AheadIsIdentifier())
        {
            FullyQualifiedNameNode updateTarget;
            if (!ParseColumnReference(out updateTarget))
            {
                return false;
            }
            updateStatement.Filter = updateTarget;
        }
        else
        {
            return false;
        }
        // The table-hint list is entered with WITH still as the lookahead and is allowed only
        // between the target and SET.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            ElementListNode tableHintLimited;
            if (!ParseTableHintList(out tableHintLimited))
            {
                return false;
            }
            updateStatement.Output = tableHintLimited;
        }
        // SET and at least one item are required. UPDATE t WHERE x = 1 fails here because WHERE is
        // not SET.
        if (!TryConsumeToken(TokenId.Set))
        {
            return false;
        }
        UpdateSetItemNode updateSetItem;
        if (!ParseUpdateSetItem(out updateSetItem))
        {
            return false;
        }
        updateStatement.Hints.Add(updateSetItem);
        // Items are separated by commas, and each must parse. A trailing comma before FROM fails,
        // because FROM does not start a SET item.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseUpdateSetItem(out updateSetItem))
            {
                return false;
            }
            updateStatement.Hints.Add(updateSetItem);
        }
        // Because each trailing clause is tested once in order, a script with WHERE before FROM
        // stops after WHERE and returns true. The FROM token is then left as lookahead for the
        // caller.
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            ForClauseNode forClause;
            if (!ParseForClause(out forClause))
            {
                return false;
            }
            updateStatement.Assignments = forClause;
        }
        if (GetLookAheadTokenKind() == TokenId.Output)
        {
            MultiListNode outputClause;
            // The OUTPUT clause is read by ParseFetchStatement, with OUTPUT still as the lookahead
            // token.
            if (!ParseFetchStatement(out outputClause))
            {
                return false;
            }
            updateStatement.OrderBy = outputClause;
        }
        if (GetLookAheadTokenKind() == TokenId.From)
        {
            TableSourceList fromClause;
            // The FROM token is still the lookahead when ParseItemList is called.
            if (!ParseItemList(out fromClause))
            {
                return false;
            }
            updateStatement.Return = fromClause;
        }
        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            WhereClause2 whereClause;
            // ParseWhereClause consumes the WHERE keyword itself with its leading Advance, so no
            // token is skipped here.
            if (!ParseWhereClause(out whereClause))
            {
                return false;
            }
            updateStatement.Values = whereClause;
        }
        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            OptionClause optionClause;
            if (!ParseOptionClause(out optionClause))
            {
                return false;
            }
            updateStatement.QueryOption = optionClause;
        }
        updateStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses UPDATE STATISTICS table [name | (name, ...)] [WITH option ...]. The first keyword is
    /// consumed unchecked, and STATISTICS must follow it.
    /// </summary>
    private bool ParseTableSourceWithHints(out ContainerStatement updateStatistics)
    {
        updateStatistics = new ContainerStatement(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Statistics))
        {
            return false;
        }
        FullyQualifiedNameNode tableName;
        if (!ParseColumnReference(out tableName))
        {
            return false;
        }
        updateStatistics.TargetName = tableName;
        // The statistics names are optional. A bare identifier gives one name; an opening
        // parenthesis gives a comma-separated list with at least one entry. Both forms add to
        // Parameters.
        if (GetLookAheadTokenKind() == TokenId.OpenParen || AheadIsIdentifier())
        {
            SimpleName statisticsName;
            // The identifier test runs first, so the parenthesised branch is reached only when the
            // lookahead is an opening parenthesis.
            if (AheadIsIdentifier())
            {
                if (!ParseObjectNameToken(out statisticsName))
                {
                    return false;
                }
                updateStatistics.Parameters.Add(statisticsName);
            }
            else if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();
                if (!ParseObjectNameToken(out statisticsName))
                {
                    return false;
                }
                updateStatistics.Parameters.Add(statisticsName);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseObjectNameToken(out statisticsName))
                    {
                        return false;
                    }
                    updateStatistics.Parameters.Add(statisticsName);
                }
                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }
        // WITH must be followed by at least one option, so a bare WITH with nothing after it
        // fails.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            StatisticsNode statisticsOption;
            if (!ParseStatisticsItem(out statisticsOption))
            {
                return false;
            }
            updateStatistics.Arguments.Add(statisticsOption);
            // The loop runs as long as the lookahead token is flagged in
            // StatisticsOptionStartTokens. A leading comma is skipped when present, so the table
            // alone decides when the option list ends.
            while (StatisticsOptionStartTokens[(int)LookAheadToken.Id] != 0)
            {
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                }
                if (!ParseStatisticsItem(out statisticsOption))
                {
                    return false;
                }
                updateStatistics.Arguments.Add(statisticsOption);
            }
        }
        updateStatistics.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips a leading keyword, then requires a single object name, stored as Action. Nothing after
    /// the name is read.
    /// </summary>
    private bool ParseKeywordStatement(out TableActionStatement useStatement)
    {
        useStatement = new TableActionStatement(LookAheadToken.TextRange);
        Advance();
        SimpleName identifier;
        if (!ParseObjectNameToken(out identifier))
        {
            return false;
        }
        useStatement.Action = identifier;
        useStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses string-identifier . name ( expressions ) with an optional alias and an optional
    /// parenthesised list of column aliases. The two names go to Primary and Secondary, the
    /// arguments to ColumnItems, and the column aliases to ConstraintItems.
    /// </summary>
    private bool ParseSynonymDefinition(out ColumnSetNode definition)
    {
        definition = new ColumnSetNode(LookAheadToken.TextRange);
        SimpleName schemaName;
        if (!ParseStringIdentifier(out schemaName))
        {
            return false;
        }
        definition.Primary = schemaName;
        if (!TryConsumeToken(TokenId.Dot))
        {
            return false;
        }
        SimpleName objectName;
        if (!ParseObjectNameToken(out objectName))
        {
            return false;
        }
        definition.Secondary = objectName;
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        List<SqlExpression> arguments;
        // ParseExpressionList supplies the arguments, and they are appended in order. Whether
        // empty parentheses are accepted depends on that method.
        if (!ParseExpressionList(out arguments))
        {
            return false;
        }
        definition.ColumnItems.AddRange(arguments);
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        // An alias is attempted when AS or any identifier follows. After AS the name is required,
        // so schema.fn(1) AS with nothing after it fails.
        if (GetLookAheadTokenKind() == TokenId.As || AheadIsIdentifier())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }
            SimpleName alias;
            if (!ParseObjectNameToken(out alias))
            {
                return false;
            }
            definition.Tertiary = alias;
            // The column alias list needs at least one name. Further names are separated by commas
            // and closed by a required parenthesis.
            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();
                SimpleName columnAlias;
                if (!ParseObjectNameToken(out columnAlias))
                {
                    return false;
                }
                definition.ConstraintItems.Add(columnAlias);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseObjectNameToken(out columnAlias))
                    {
                        return false;
                    }
                    definition.ConstraintItems.Add(columnAlias);
                }
                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
            }
        }
        definition.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a string-identifier name into LeftOperand, with an optional alias into RightOperand.
    /// The alias is read only when AheadIsAliasName accepts the next token, and AS before it is
    /// optional.
    /// </summary>
    private bool ParseAliasedName(out BinaryOperandNode aliasedName)
    {
        aliasedName = new BinaryOperandNode(LookAheadToken.TextRange);
        SimpleName name;
        if (!ParseStringIdentifier(out name))
        {
            return false;
        }
        aliasedName.LeftOperand = name;
        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }
            SimpleName alias;
            if (!ParseObjectNameToken(out alias))
            {
                return false;
            }
            aliasedName.RightOperand = alias;
        }
        aliasedName.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts exactly one of ENCRYPTION, SCHEMABINDING or VIEW_METADATA as a view attribute. Any
    /// other token fails without being consumed.
    /// </summary>
    private bool ParseViewAttribute(out ViewAttributeNode viewAttribute)
    {
        viewAttribute = new ViewAttributeNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Encryption:
            {
                Advance();
                viewAttribute.SetAttributeType(ViewAttributeType.Encryption);
                break;
            }
            case TokenId.Schemabinding:
            {
                Advance();
                viewAttribute.SetAttributeType(ViewAttributeType.SchemaBinding);
                break;
            }
            case TokenId.View_Metadata:
            {
                Advance();
                viewAttribute.SetAttributeType(ViewAttributeType.ViewMetadata);
                break;
            }
            default:
            {
                return false;
            }
        }
        viewAttribute.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an optional WITH attribute list. When WITH is absent, nothing is consumed and the
    /// method still returns true with no entries. EndOffset then comes from whatever token was
    /// consumed before this call.
    /// </summary>
    private bool ParseViewAttributeList(out ExpressionList viewOptions)
    {
        viewOptions = new ExpressionList(LookAheadToken.TextRange);
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            ViewAttributeNode viewAttribute;
            if (!ParseViewAttribute(out viewAttribute))
            {
                return false;
            }
            viewOptions.Entries.Add(viewAttribute);
            // Attributes are comma-separated, and each must be one of the three accepted keywords.
            // WITH ENCRYPTION, FOO fails on FOO.
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseViewAttribute(out viewAttribute))
                {
                    return false;
                }
                viewOptions.Entries.Add(viewAttribute);
            }
        }
        viewOptions.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses WAITFOR in one of three forms: DELAY expr, TIME expr, or ( GET... | RECEIVE... ) [,
    /// TIMEOUT expr]. The form is recorded through SetWaitForType.
    /// </summary>
    private bool ParseWaitForStatement(out WaitForStatement waitForOption)
    {
        waitForOption = new WaitForStatement(LookAheadToken.TextRange);
        Advance();
        var tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            // The DELAY expression is stored in Target and the TIME expression in Condition, so a
            // consumer must check the wait type before reading either field.
            case TokenId.Delay:
            {
                Advance();
                waitForOption.SetWaitForType(WaitForType.Delay);
                SqlExpression valueExpression3;
                if (!ParseOrExpression(out valueExpression3))
                {
                    return false;
                }
                waitForOption.Target = valueExpression3;
                break;
            }
            case TokenId.Time:
            {
                Advance();
                waitForOption.SetWaitForType(WaitForType.Time);
                SqlExpression valueExpression2;
                if (!ParseOrExpression(out valueExpression2))
                {
                    return false;
                }
                waitForOption.Condition = valueExpression2;
                break;
            }
            // Inside the parentheses, GET or RECEIVE is still the lookahead when the inner parser
            // is called, so that parser sees its own leading keyword. Any other token after the
            // parenthesis fails.
            case TokenId.OpenParen:
            {
                Advance();
                tokenId = GetLookAheadTokenKind();
                switch (tokenId)
                {
                    case TokenId.Get:
                    {
                        TwoPartStatement2 getConversationGroupStatement;
                        if (!ParseGetConversationGroupStatement(out getConversationGroupStatement))
                        {
                            return false;
                        }
                        waitForOption.Delay = getConversationGroupStatement;
                        waitForOption.SetWaitForType(WaitForType.GetConversationGroup);
                        break;
                    }
                    case TokenId.Receive:
                    {
                        ForStatement receiveStatement;
                        if (!ParseBulkInsert(out receiveStatement))
                        {
                            return false;
                        }
                        waitForOption.Timeout = receiveStatement;
                        waitForOption.SetWaitForType(WaitForType.Receive);
                        break;
                    }
                    default:
                    {
                        return false;
                    }
                }
                // The closing parenthesis is required before the optional timeout, as in WAITFOR
                // (RECEIVE ...), TIMEOUT 500.
                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
                // The timeout is taken only after a comma, and then TIMEOUT is required. For ,
                // TIMEOUT 500 the expression 500 is stored in Body.
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Timeout))
                    {
                        return false;
                    }
                    SqlExpression valueExpression;
                    if (!ParseOrExpression(out valueExpression))
                    {
                        return false;
                    }
                    waitForOption.Body = valueExpression;
                }
                break;
            }
            default:
            {
                return false;
            }
        }
        waitForOption.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses WHERE CURRENT OF [GLOBAL] cursor, or WHERE followed by a search condition. The WHERE
    /// keyword is consumed by the leading Advance.
    /// </summary>
    private bool ParseWhereClause(out WhereClause2 whereClause)
    {
        whereClause = new WhereClause2(LookAheadToken.TextRange);
        Advance();
        // CURRENT is tested before the expression-start checks, so WHERE CURRENT always takes the
        // cursor form and then requires OF.
        if (GetLookAheadTokenKind() == TokenId.Current)
        {
            Advance();
            whereClause.SetWhereType(WhereType.CurrentOfCursor);
            if (!TryConsumeToken(TokenId.Of))
            {
                return false;
            }
            // GLOBAL is optional. When present it sets the flag through SetIsExpression(true)
            // before the cursor name is read into Extra.
            if (GetLookAheadTokenKind() == TokenId.Global)
            {
                Advance();
                whereClause.SetIsExpression(true);
            }
            SimpleName cursorName;
            if (!ParseObjectNameToken(out cursorName))
            {
                return false;
            }
            whereClause.Extra = cursorName;
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] 
                 != 0
                 || AheadIsIdentifier()
                 || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart()
                 || AheadIsStatementKeyword()
                 || AheadIsRankingFunctionCall())
        {
            // Any other accepted start token is parsed as one full OR-level expression, so WHERE a
            // = 1 AND b = 2 becomes a single condition node.
            SqlExpression searchCondition;
            if (!ParseOrExpression(out searchCondition))
            {
                return false;
            }
            whereClause.Expression = searchCondition;
            whereClause.SetWhereType(WhereType.Expression);
        }
        else
        {
            return false;
        }
        whereClause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses WHILE condition statement. Exactly one statement is read as the body through
    /// ParseStatement, so several statements must arrive as one statement such as a block.
    /// </summary>
    private bool ParseWhileStatement(out ConditionalStatement7 whileStatement)
    {
        whileStatement = new ConditionalStatement7(LookAheadToken.TextRange);
        Advance();
        SqlExpression searchCondition;
        if (!ParseOrExpression(out searchCondition))
        {
            return false;
        }
        whileStatement.Condition = searchCondition;
        Statement conditionBody;
        if (!ParseStatement(out conditionBody))
        {
            return false;
        }
        whileStatement.ThenStatement = conditionBody;
        whileStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips a leading keyword, then reads one or more comma-separated column definitions into
    /// Entries. A keyword with no definition after it fails.
    /// </summary>
    private bool ParseDeclareList(out EntryListNode2 declareList)
    {
        declareList = new EntryListNode2(LookAheadToken.TextRange);
        Advance();
        ColumnDefinitionNode columnDefinition;
        if (!ParseColumnDefinition(out columnDefinition))
        {
            return false;
        }
        declareList.Entries.Add(columnDefinition);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseColumnDefinition(out columnDefinition))
            {
                return false;
            }
            declareList.Entries.Add(columnDefinition);
        }
        declareList.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses BETWEEN bound AND bound. Both bounds use ParseWindowFrameBound, so any bound form is
    /// accepted on either side, for example BETWEEN 2 PRECEDING AND CURRENT ROW.
    /// </summary>
    private bool ParseWindowFrameBetween(out TwoOperandNode windowFrameBetween)
    {
        windowFrameBetween = new TwoOperandNode(LookAheadToken.TextRange);
        Advance();
        WindowFrameBound lowerBound;
        if (!ParseWindowFrameBound(out lowerBound))
        {
            return false;
        }
        windowFrameBetween.First = lowerBound;
        if (!TryConsumeToken(TokenId.And))
        {
            return false;
        }
        WindowFrameBound upperBound;
        if (!ParseWindowFrameBound(out upperBound))
        {
            return false;
        }
        windowFrameBetween.Second = upperBound;
        windowFrameBetween.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one frame bound: n PRECEDING, n FOLLOWING, CURRENT ROW, UNBOUNDED PRECEDING or
    /// UNBOUNDED FOLLOWING. The chosen form is recorded as the bound type.
    /// </summary>
    private bool ParseWindowFrameBound(out WindowFrameBound windowFrameBound)
    {
        var token = LookAheadToken;
        windowFrameBound = new WindowFrameBound(token.TextRange);
        NumericLiteral integerLiteral;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.IntegerLiteral:
            {
                // The integer literal is read through ParseIdentifierToken into Offset. For 5
                // FOLLOWING, Offset is 5 and the type is ValueFollowing; a 5 with no direction
                // keyword after it fails.
                if (!ParseIdentifierToken(out integerLiteral))
                {
                    return false;
                }
                windowFrameBound.Offset = integerLiteral;
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Following:
                    {
                        Advance();
                        windowFrameBound.SetBoundType(WindowFrameBoundType.ValueFollowing);
                        break;
                    }
                    case TokenId.Preceding:
                    {
                        Advance();
                        windowFrameBound.SetBoundType(WindowFrameBoundType.ValuePreceding);
                        break;
                    }
                    default:
                    {
                        return false;
                    }
                }
                break;
            }
            case TokenId.Current:
            {
                Advance();
                if (!TryConsumeToken(TokenId.Row))
                {
                    return false;
                }
                windowFrameBound.SetBoundType(WindowFrameBoundType.CurrentRow);
                break;
            }
            default:
            {
                // The default branch handles only UNBOUNDED. The word after it must be FOLLOWING
                // or PRECEDING, so UNBOUNDED alone fails.
                if (GetLookAheadTokenKind() == TokenId.Unbounded)
                {
                    Advance();
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Following:
                        {
                            Advance();
                            windowFrameBound.SetBoundType(WindowFrameBoundType.UnboundedFollowing);
                            break;
                        }
                        case TokenId.Preceding:
                        {
                            Advance();
                            windowFrameBound.SetBoundType(WindowFrameBoundType.UnboundedPreceding);
                            break;
                        }
                        default:
                        {
                            return false;
                        }
                    }
                }
                else
                {
                    return false;
                }
                break;
            }
        }
        windowFrameBound.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a frame extent, either a single start bound or a BETWEEN range. The single form goes
    /// to Start and the range to End, so which field is set depends on the extent type.
    /// </summary>
    private bool ParseWindowFrameExtent(out WindowFrameExtent windowFrame)
    {
        windowFrame = new WindowFrameExtent(LookAheadToken.TextRange);
        // PrecedingFrameBoundStartTokens is checked before BETWEEN, so any token flagged there
        // takes the single-bound path.
        if (PrecedingFrameBoundStartTokens[(int)LookAheadToken.Id] != 0)
        {
            WindowFrameBoundNode windowFramePreceding;
            if (!ParsePrecedingFrameBound(out windowFramePreceding))
            {
                return false;
            }
            windowFrame.Start = windowFramePreceding;
            windowFrame.SetExtentType(WindowFrameExtentType.Preceding);
        }
        else if (GetLookAheadTokenKind() == TokenId.Between)
        {
            TwoOperandNode windowFrameBetween;
            if (!ParseWindowFrameBetween(out windowFrameBetween))
            {
                return false;
            }
            windowFrame.End = windowFrameBetween;
            windowFrame.SetExtentType(WindowFrameExtentType.Between);
        }
        else
        {
            return false;
        }
        windowFrame.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses the single-bound form, which allows only n PRECEDING, CURRENT ROW or UNBOUNDED
    /// PRECEDING. FOLLOWING is not accepted here, unlike in ParseWindowFrameBound.
    /// </summary>
    private bool ParsePrecedingFrameBound(out WindowFrameBoundNode windowFramePreceding)
    {
        var token = LookAheadToken;
        windowFramePreceding = new WindowFrameBoundNode(token.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.IntegerLiteral:
            {
                NumericLiteral integerLiteral;
                if (!ParseIdentifierToken(out integerLiteral))
                {
                    return false;
                }
                windowFramePreceding.Bound = integerLiteral;
                // The literal must be followed by PRECEDING, so 3 FOLLOWING fails after the 3 has
                // been consumed.
                if (!TryConsumeToken(TokenId.Preceding))
                {
                    return false;
                }
                windowFramePreceding.SetWindowFrameType(WindowFramePrecedingType.Value);
                break;
            }
            case TokenId.Current:
            {
                Advance();
                if (!TryConsumeToken(TokenId.Row))
                {
                    return false;
                }
                windowFramePreceding.SetWindowFrameType(WindowFramePrecedingType.CurrentRow);
                break;
            }
            case TokenId.Unbounded:
            {
                Advance();
                if (!TryConsumeToken(TokenId.Preceding))
                {
                    return false;
                }
                windowFramePreceding.SetWindowFrameType(WindowFramePrecedingType.Unbounded);
                break;
            }
            default:
            {
                return false;
            }
        }
        windowFramePreceding.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips a leading keyword, then reads an optional first option followed by comma-separated
    /// key-value items. XMLNAMESPACES is accepted only as the first option, and it is stored in
    /// Head.
    /// </summary>
    private bool ParseSelectOptions(out ListNode selectOptions)
    {
        selectOptions = new ListNode(LookAheadToken.TextRange);
        Advance();
        KeyValueNode item;
        // When the lookahead is neither flagged in SelectOptionStartTokens nor an identifier, no
        // first item is read. The method then returns true with an empty list unless a comma
        // follows.
        if (SelectOptionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            var tokenId = GetLookAheadTokenKind();
            // A flagged token that is not XMLNAMESPACES, a local or temp variable, or an
            // identifier reaches the else branch and fails.
            if (tokenId == TokenId.Xmlnamespaces)
            {
                ColumnListNode3 xmlNamespaces;
                if (!ParseXmlNamespaces(out xmlNamespaces))
                {
                    return false;
                }
                selectOptions.Head = xmlNamespaces;
            }
            else if (tokenId == TokenId.LocalVar
                     || tokenId == TokenId.TempVar
                     || AheadIsIdentifier())
            {
                if (!ParseKeyValueItem(out item))
                {
                    return false;
                }
                selectOptions.Items.Add(item);
            }
            else
            {
                return false;
            }
        }
        // Every item after a comma goes through ParseKeyValueItem, so XMLNAMESPACES in a later
        // position fails.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseKeyValueItem(out item))
            {
                return false;
            }
            selectOptions.Items.Add(item);
        }
        selectOptions.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one availability-group or replica option. Most options are written as NAME = value;
    /// BASIC, DISTRIBUTED and CONTAINED are bare keywords.
    /// </summary>
    private bool ParseAvailabilityReplicaOption(out AlwaysOnOption dtcSupportOption)
    {
        dtcSupportOption = new AlwaysOnOption(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Automated_Backup_Preference:
            {
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // AUTOMATED_BACKUP_PREFERENCE accepts exactly one of PRIMARY, SECONDARY_ONLY,
                // SECONDARY or NONE after the equals sign; any other value fails.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Primary:
                    {
                        Advance();
                        break;
                    }
                    case TokenId.Secondary_Only:
                    {
                        Advance();
                        break;
                    }
                    case TokenId.Secondary:
                    {
                        Advance();
                        break;
                    }
                    case TokenId.None:
                    {
                        Advance();
                        break;
                    }
                    default:
                    {
                        return false;
                    }
                }
                break;
            }
            case TokenId.Failure_Condition_Level:
            {
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // FAILURE_CONDITION_LEVEL, HEALTH_CHECK_TIMEOUT and
                // REQUIRED_SYNCHRONIZED_SECONDARIES_TO_COMMIT all read their value with
                // ParseIdentifierToken, each into its own property.
                if (!ParseIdentifierToken(out NumericLiteral failureConditionLevel))
                {
                    return false;
                }
                dtcSupportOption.FailureConditionLevel = failureConditionLevel;
                break;
            }
            case TokenId.Health_Check_Timeout:
            {
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseIdentifierToken(out NumericLiteral healthCheckTimeout))
                {
                    return false;
                }
                dtcSupportOption.HealthCheckTimeout = healthCheckTimeout;
                break;
            }
            case TokenId.Db_Failover:
            {
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // DB_FAILOVER takes its value from ParseOnOffOption, which is stored in
                // DbFailover.
                if (!ParseOnOffOption(out var dbFailover))
                {
                    return false;
                }
                dtcSupportOption.DbFailover = dbFailover;
                break;
            }
            case TokenId.Dtc_Support:
            {
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // DTC_SUPPORT accepts only NONE or PER_DB after the equals sign.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.None:
                    {
                        Advance();
                        break;
                    }
                    case TokenId.Per_Db:
                    {
                        Advance();
                        break;
                    }
                    default:
                    {
                        return false;
                    }
                }
                break;
            }

            case TokenId.Basic:
            {
                Advance();
                break;
            }
            case TokenId.Distributed:
            {
                Advance();
                break;
            }
            case TokenId.Contained:
            {
                Advance();
                // CONTAINED may be followed by REUSE_SYSTEM_DATABASES. When that keyword is
                // absent, CONTAINED alone still succeeds.
                if (GetLookAheadTokenKind() == TokenId.Reuse_System_Databases)
                {
                    Advance();
                }
                break;
            }
            case TokenId.Required_Synchronized_Secondaries_To_Commit:
            {
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseIdentifierToken(out NumericLiteral requiredSynchronizedSecondaries))
                {
                    return false;
                }
                dtcSupportOption.RequiredSynchronizedSecondaries = requiredSynchronizedSecondaries;
                break;
            }
            case TokenId.Cluster_Type:
            {
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // CLUSTER_TYPE accepts any single token flagged in ClusterTypeValueTokens; an
                // unflagged value fails after the equals sign has been consumed.
                if (ClusterTypeValueTokens[(int)LookAheadToken.Id] != 0)
                {
                    Advance();
                }
                else
                {
                    return false;
                }
                break;
            }
            default:
            {
                return false;
            }
        }
        dtcSupportOption.EndOffset = Token.EndOffset;
        return true;
    }
}
