/*
 * Parses T-SQL clauses one shape at a time by recursive descent. Each method builds its node from
 * the current lookahead token's text range. It then consumes tokens with Advance and
 * TryConsumeToken, hands nested pieces to sibling parse methods, and returns false at the first
 * token it cannot accept. The out node is assigned before any check, so callers get a non-null,
 * possibly half-filled node even when parsing fails. On success the node's EndOffset is copied
 * from Token after the last piece is consumed, and the per-token-id ...Tokens tables decide which
 * branch to enter before anything is consumed.
 */
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Accepts exactly one trigger option and records its kind. Any other lookahead fails without
    /// consuming a token.
    /// </summary>
    private bool ParseTriggerOption(out TriggerOptions pElement)
    {
        pElement = new TriggerOptions(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Encryption:
                Advance();
                pElement.SetTriggerOptionType(TriggerOptionType.Encryption);
                break;
            case TokenId.Schemabinding:
                Advance();
                pElement.SetTriggerOptionType(TriggerOptionType.SchemaBinding);
                break;
            case TokenId.Native_Compilation:
                Advance();
                pElement.SetTriggerOptionType(TriggerOptionType.NativeCompilation);
                break;
            // ParseExecuteAsClause is entered with EXEC or EXECUTE still as the lookahead, which
            // is why this branch does not Advance first, unlike the keyword-only cases above.
            case TokenId.Exec:
            case TokenId.Execute:
                if (!ParseExecuteAsClause(out var executeAsClause))
                {
                    return false;
                }

                pElement.Body = executeAsClause!;
                pElement.SetTriggerOptionType(TriggerOptionType.ExecuteAs);
                break;
            default: return false;
        }

        // This runs only after a case has consumed its tokens, so the span covers the option
        // keyword and any EXECUTE AS clause.
        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses the TRIM shape: keyword ( [LEADING | TRAILING | BOTH] expression [FROM expression] ).
    /// The first token is skipped without checking its kind, so the caller must already have
    /// matched it.
    /// </summary>
    private bool ParseTrimFunction(out TrimExpressionNode pElement)
    {
        var first = LookAheadToken;
        pElement = new TrimExpressionNode(first.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        // BOTH is set up front as the default, so TRIM(x) and TRIM(BOTH x) produce the same trim
        // type.
        pElement.SetTrimType(TrimType.Both);
        SqlExpression? charsToTrim = null;

        // The specifier switch is entered only when TrimSpecifierTokens flags the lookahead. A
        // flagged token other than the three listed fails the whole call.
        if (TrimSpecifierTokens[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Leading:
                    Advance();
                    pElement.SetTrimType(TrimType.Leading);
                    break;
                case TokenId.Trailing:
                    Advance();
                    pElement.SetTrimType(TrimType.Trailing);
                    break;
                case TokenId.Both:
                    Advance();
                    pElement.SetTrimType(TrimType.Both);
                    break;
                default: return false;
            }
        }

        // Without FROM, this single expression is the string being trimmed and TrimCharacters
        // stays unset.
        if (!ParseOrExpression(out var expression)) return false;

        pElement.TrimSource = expression;

        if (GetLookAheadTokenKind() == TokenId.From)
        {
            Advance();

            if (!ParseOrExpression(out charsToTrim)) return false;

            // With FROM, the first expression was the set of characters and the second is the
            // string, so the earlier value moves over. For TRIM('x' FROM col), TrimCharacters
            // becomes 'x' and TrimSource becomes col.
            pElement.TrimCharacters = pElement.TrimSource;
            pElement.TrimSource = charsToTrim;
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one item of a partition list, either a range or a single partition-number expression.
    /// </summary>
    private bool ParseTruncateItem(out TruncateItemNode pElement)
    {
        pElement = new TruncateItemNode(LookAheadToken.TextRange);

        // When AheadTwoIs reports TO, the whole range (for example 4 TO 6) is read by
        // ParseKeyValuePair and stored in Target. This test runs before anything is consumed.
        if (AheadTwoIs(TokenId.To))
        {
            if (!ParseKeyValuePair(out var boundaryValues)) return false;

            pElement.Target = boundaryValues;
            pElement.SetItemType(TruncateItemType.Range);
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 ||
                 AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            // Any of the expression-start checks admits a single expression, stored in Operand. A
            // lookahead none of them accept fails the item.
            if (!ParseOrExpression(out var expression)) return false;

            pElement.Operand = expression;
            pElement.SetItemType(TruncateItemType.PartitionNumberExpression);
        }
        else return false;

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses keyword ( expression AS data type ), the CAST shape. The keyword is skipped
    /// unchecked, the expression goes to Head and the type to Body. AS and both parentheses are
    /// required.
    /// </summary>
    private bool ParseTryCastFunction(out HeadBodyNode pElement)
    {
        pElement = new HeadBodyNode(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        if (!ParseOrExpression(out var targetRecoveryTime)) return false;

        pElement.Head = targetRecoveryTime;

        if (!TryConsumeToken(TokenId.As)) return false;

        if (!ParseDataType(out var name)) return false;

        pElement.Body = name;

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses keyword ( data type , value [, third argument] ), the TRY_CONVERT shape. The type
    /// goes to Source and the value to Left.
    /// </summary>
    private bool ParseTryConvertFunction(out TryConvertFunction pElement)
    {
        pElement = new TryConvertFunction(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        if (!ParseDataType(out var name)) return false;

        pElement.Source = name;

        if (!TryConsumeToken(TokenId.Comma)) return false;

        if (!ParseOrExpression(out var value)) return false;

        pElement.Left = value;

        // Only one optional extra argument is read; it goes to Right. Without it Right stays
        // unset, and a fourth argument makes the closing-paren check fail.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseOrExpression(out var offsetExpression)) return false;

            pElement.Right = offsetExpression;
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses keyword ( expression AS data type [USING string] ), the PARSE shape. The expression
    /// goes to Source and the type to JoinedTable.
    /// </summary>
    private bool ParseTryParseFunction(out JoinClause pElement)
    {
        pElement = new JoinClause(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        if (!ParseOrExpression(out var databaseName)) return false;

        pElement.Source = databaseName;

        if (!TryConsumeToken(TokenId.As)) return false;

        if (!ParseDataType(out var snapshotName)) return false;

        pElement.JoinedTable = snapshotName;

        if (GetLookAheadTokenKind() == TokenId.Using)
        {
            Advance();

            // The USING value must be a string literal, not a general expression; it is stored in
            // JoinCondition.
            if (!ParseStringLiteral(out QuotedStringLiteral updateOption)) return false;

            pElement.JoinCondition = updateOption;
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a function call used as a table source, then an optional alias and an optional
    /// parenthesized column name.
    /// </summary>
    private bool ParseTableSourceWithColumns(out TripleOperandNode pElement)
    {
        pElement = new TripleOperandNode(LookAheadToken.TextRange);

        if (!ParseQueryOptions(out QueryOptionsNode qualifiedName)) return false;

        pElement.Target = qualifiedName;

        // AheadIsAliasName decides whether an alias follows, and AS in front of it is optional.
        // Without an alias, First and Second stay unset.
        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }

            if (!ParseIdentifier2(out var stringPredicate)) return false;

            pElement.First = stringPredicate;

            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();

                // Only a single identifier is accepted inside the parentheses. A comma there makes
                // the closing-paren check fail.
                if (!ParseIdentifier2(out var secondStringPredicate)) return false;

                pElement.Second = secondStringPredicate;

                if (!TryConsumeToken(TokenId.CloseParen)) return false;
            }
        }

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the leading token unchecked, then reads a block into Second and a name into Third,
    /// with optional AS between them. First is never set here.
    /// </summary>
    private bool ParseAliasedExpression(out UnpivotClause2 pElement)
    {
        pElement = new UnpivotClause2(LookAheadToken.TextRange);

        Advance();

        if (!ParseBlock(out var realName)) return false;

        pElement.Second = realName;

        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
        }

        if (!ParseIdentifier2(out var wrappedName)) return false;

        pElement.Third = wrappedName;

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses keyword ( multi-part name ) and keeps the name in Inner7. The keyword is skipped
    /// without checking its kind.
    /// </summary>
    private bool ParseUpdateFunction(out WrappedNode5 pElement)
    {
        pElement = new WrappedNode5(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        if (!ParseMultiPartIdentifier(out var memberName)) return false;

        pElement.Inner7 = memberName;

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one SET item, either a standalone method call or a target, an assignment operator and
    /// a value.
    /// </summary>
    private bool ParseUpdateSetItem(out UpdateSetItemNode pElement)
    {
        var first = LookAheadToken;
        pElement = new UpdateSetItemNode(first.TextRange);

        FullyQualifiedNameNode? target = null;

        // This test comes before the identifier test, so a lookahead that satisfies both is read
        // as a method call with no operator.
        if (AheadIsExpressionStart())
        {
            if (!ParseQueryOptions(out QueryOptionsNode functionCall)) return false;

            pElement.Target = functionCall;
            pElement.SetUpdateSetItemType(UpdateSetItemType.MethodCall);
        }
        else if (IdentifierStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            // For qty += 1, the target is qty, the operator becomes AdditionAssignment and the
            // expression is 1. Any token other than the nine operators below fails after the
            // target has been consumed.
            if (!ParseMultiPartIdentifier(out target)) return false;

            switch (GetLookAheadTokenKind())
            {
                case TokenId.Equality:
                    Advance();
                    pElement.SetAssignmentOperatorType(AssignmentOperatorType.Assignment);
                    break;
                case TokenId.AdditionAssignment: 
                    Advance(); 
                    pElement.SetAssignmentOperatorType(AssignmentOperatorType.AdditionAssignment); 
                    break;
                case TokenId.SubtractionAssignment:
                    Advance();
                    pElement.SetAssignmentOperatorType(AssignmentOperatorType.SubtractionAssignment);
                    break;
                case TokenId.MultiplicationAssignment:
                    Advance();
                    pElement.SetAssignmentOperatorType(AssignmentOperatorType.MultiplicationAssignment);
                    break;
                case TokenId.DivisionAssignment:
                    Advance();
                    pElement.SetAssignmentOperatorType(AssignmentOperatorType.DivisionAssignment);
                    break;
                case TokenId.ModuloAssignment:
                    Advance();
                    pElement.SetAssignmentOperatorType(AssignmentOperatorType.ModuloAssignment);
                    break;
                case TokenId.AndAssignment:
                    Advance();
                    pElement.SetAssignmentOperatorType(AssignmentOperatorType.AndAssignment);
                    break;
                case TokenId.XorAssignment:
                    Advance();
                    pElement.SetAssignmentOperatorType(AssignmentOperatorType.XorAssignment);
                    break;
                case TokenId.OrAssignment:
                    Advance();
                    pElement.SetAssignmentOperatorType(AssignmentOperatorType.OrAssignment);
                    break;
                default: return false;
            }

            // The right-hand side goes through ParseDefaultOrExpression rather than
            // ParseOrExpression.
            if (!ParseDefaultOrExpression(out var expression)) return false;

            pElement.Expression = expression;
            pElement.SetUpdateSetItemType(UpdateSetItemType.Operator);
            // The target is stored in Value only after the right-hand side parses, so a failure
            // leaves Value unset.
            pElement.Value = target;
        }
        else return false;

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an UPDATE statement: optional TOP, target, optional hints, then the SET list and the
    /// optional trailing clauses in a fixed order.
    /// </summary>
    private bool ParseUpdateStatement(out UpdateStatement2 pElement)
    {
        pElement = new UpdateStatement2(LookAheadToken.TextRange);

        // The UPDATE keyword itself is skipped unchecked.
        Advance();

        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            // TOP must come before the target and is stored in With.
            if (!ParseTopExpression(out var topClause)) return false;

            pElement.With = topClause;
        }

        // Determine target: name, variable, or openrowset
        if (RowsetFunctionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            // Rowset functions are tested before names, so a token flagged in
            // RowsetFunctionStartTokens never reaches the name branch. The rowset result lands in
            // Top and a plain name in Filter.
            if (!ParseRowsetFunction(out var openRowset)) return false;

            pElement.Top = openRowset;
        }
        else if (IdentifierStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseMultiPartIdentifier(out var name)) return false;

            pElement.Filter = name;
        }
        else return false;

        // HintList
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            // The hint list parser is entered with WITH still as the lookahead; its result is
            // stored in Output.
            if (!ParseTableHintWithList(out var Hintlist)) return false;

            pElement.Output = Hintlist;
        }

        // SET is mandatory and at least one item must follow. Every item, whether the first or one
        // after a comma, is added to Hints.
        if (!TryConsumeToken(TokenId.Set)) return false;

        if (!ParseUpdateSetItem(out var setItem))
        {
            return false;
        }

        pElement.Hints.Add(setItem!);

        // Each comma requires another item, so a trailing comma fails the statement.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseUpdateSetItem(out var additionalSetItem))
            {
                return false;
            }

            pElement.Hints.Add(additionalSetItem!);
        }

        // For clause
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            // The optional clauses are each checked once, in the order FOR, OUTPUT, FROM, WHERE,
            // OPTION. A clause written out of that order is left unconsumed, and the method still
            // succeeds with EndOffset before it.
            if (!ParseForClause(out var xmlDataType)) return false;

            pElement.Assignments = xmlDataType;
        }

        // Output clause
        if (GetLookAheadTokenKind() == TokenId.Output)
        {
            // OUTPUT goes through ParseIntoClause into OrderBy; FROM, WHERE and OPTION below land
            // in Return, Values and QueryOption.
            if (!ParseIntoClause(out var outputClause)) return false;

            pElement.OrderBy = outputClause;
        }

        // From clause
        if (GetLookAheadTokenKind() == TokenId.From)
        {
            if (!ParseSearchKeyList(out var fromClause)) return false;

            pElement.Return = fromClause;
        }

        // Where clause
        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            if (!ParseWhereClause(out var whereClause)) return false;

            pElement.Values = whereClause;
        }

        // Option clause
        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            if (!ParseOptionClause(out var optionClause)) return false;

            pElement.QueryOption = optionClause;
        }

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses the UPDATE STATISTICS shape: a keyword skipped unchecked, a required STATISTICS, then
    /// the table name in TargetName.
    /// </summary>
    private bool ParseUpdateStatisticsStatement(out ContainerStatement pElement)
    {
        pElement = new ContainerStatement(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Statistics)) return false;

        if (!ParseMultiPartIdentifier(out var tableName)) return false;

        pElement.TargetName = tableName;

        // The optional statistics names come either as one bare identifier or as a parenthesized
        // comma list, and both forms fill Parameters. UPDATE STATISTICS t (s1, s2) yields
        // Parameters [s1, s2].
        if (GetLookAheadTokenKind() == TokenId.OpenParen || AheadIsIdentifier())
        {
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier2(out var field)) return false;

                pElement.Parameters.Add(field!);
            }
            else if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();

                if (!ParseIdentifier2(out var firstField)) return false;

                pElement.Parameters.Add(firstField!);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (!ParseIdentifier2(out var additionalField)) return false;

                    pElement.Parameters.Add(additionalField!);
                }

                if (!TryConsumeToken(TokenId.CloseParen)) return false;
            }
            else return false;
        }

        // With clause: option array
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            // After WITH at least one option is required, and every option is appended to
            // Arguments.
            Advance();

            if (!ParseStatisticsOption(out var bulkOption)) return false;

            pElement.Arguments.Add(bulkOption!);

            // The loop continues only while StatisticsOptionStartTokens flags the lookahead. A
            // comma is consumed when it is the lookahead inside the loop, so whether
            // comma-separated options keep the loop going depends on that table's entry for Comma.
            while (StatisticsOptionStartTokens[(int)LookAheadToken.Id] != 0)
            {
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                }

                if (!ParseStatisticsOption(out var additionalBulkOption)) return false;

                pElement.Arguments.Add(additionalBulkOption!);
            }
        }

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the leading keyword, then reads exactly one identifier into Action.
    /// </summary>
    private bool ParseUseStatement(out TableActionStatement pElement)
    {
        pElement = new TableActionStatement(LookAheadToken.TextRange);
        Advance();

        if (!ParseIdentifier2(out var name)) return false;

        pElement.Action = name;

        pElement.EndOffset = Token.EndOffset;
        return true;
    }
 
    /// <summary>
    /// Reads a name via ParseTextKeyword, a dot and a member name, then a parenthesized expression
    /// list whose items are appended to ColumnItems.
    /// </summary>
    private bool ParseOpenRowsetSource(out ColumnSetNode pElement)
    {
        pElement = new ColumnSetNode(LookAheadToken.TextRange);

        if (!ParseTextKeyword(out var firstMemberName)) return false;

        pElement.Primary = firstMemberName;

        if (!TryConsumeToken(TokenId.Dot)) return false;

        if (!ParseIdentifier2(out var secondMemberName)) return false;

        pElement.Secondary = secondMemberName;

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        if (!ParseExpressionList(out List<SqlExpression> parameterList)) return false;

        pElement.ColumnItems.AddRange(parameterList!);

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        // An alias follows when AS or an identifier is next, and AS itself is optional. The alias
        // goes to Tertiary.
        if (GetLookAheadTokenKind() == TokenId.As || AheadIsIdentifier())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }

            if (!ParseIdentifier2(out var tableName)) return false;

            pElement.Tertiary = tableName;

            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                // The column list after the alias needs at least one name, and a trailing comma
                // fails. Names are collected in ConstraintItems.
                Advance();

                if (!ParseIdentifier2(out var columnName)) return false;

                pElement.ConstraintItems.Add(columnName!);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (!ParseIdentifier2(out var additionalColumnName)) return false;

                    pElement.ConstraintItems.Add(additionalColumnName!);
                }

                if (!TryConsumeToken(TokenId.CloseParen)) return false;
            }
        }

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a name via ParseTextKeyword into LeftOperand and an optional alias into RightOperand.
    /// RightOperand stays unset when AheadIsAliasName is false.
    /// </summary>
    private bool ParseAliasedTableSource(out BinaryOperandNode pElement)
    {
        pElement = new BinaryOperandNode(LookAheadToken.TextRange);

        if (!ParseTextKeyword(out var realTableName)) return false;

        pElement.LeftOperand = realTableName;

        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }

            if (!ParseIdentifier2(out var aliasName)) return false;

            pElement.RightOperand = aliasName;
        }

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Maps one of three view attribute keywords to its type. Any other token fails without
    /// consuming anything.
    /// </summary>
    private bool ParseViewAttribute(out ViewAttributeNode pElement)
    {
        pElement = new ViewAttributeNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Encryption:
                Advance();
                pElement.SetAttributeType(ViewAttributeType.Encryption);
                break;
            case TokenId.Schemabinding:
                Advance();
                pElement.SetAttributeType(ViewAttributeType.SchemaBinding);
                break;
            case TokenId.View_Metadata:
                Advance();
                pElement.SetAttributeType(ViewAttributeType.ViewMetadata);
                break;
            default: return false;
        }

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Without a leading WITH, nothing is consumed and the method returns true with empty Entries,
    /// so callers can invoke it whether or not options are present.
    /// </summary>
    private bool ParseViewAttributeList(out ExpressionList pElement)
    {
        pElement = new ExpressionList(LookAheadToken.TextRange);

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            // Once WITH is consumed at least one attribute is required, and a trailing comma fails
            // the list.
            if (!ParseViewAttribute(out var viewOption)) return false;

            pElement.Entries.Add(viewOption!);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseViewAttribute(out var additionalViewOption)) return false;

                pElement.Entries.Add(additionalViewOption!);
            }
        }

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses WAITFOR in three forms: DELAY expression into Target, TIME expression into Condition,
    /// or a parenthesized GET or RECEIVE statement.
    /// </summary>
    private bool ParseWaitForStatement(out WaitForStatement pElement)
    {
        pElement = new WaitForStatement(LookAheadToken.TextRange);
        Advance();

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Delay:
                {
                    Advance();
                    pElement.SetWaitForType(WaitForType.Delay);

                    if (!ParseOrExpression(out var delayExpression)) return false;

                    pElement.Target = delayExpression;
                    break;
                }
            case TokenId.Time:
                {
                    Advance();
                    pElement.SetWaitForType(WaitForType.Time);

                    if (!ParseOrExpression(out var timeExpression)) return false;

                    pElement.Condition = timeExpression;
                    break;
                }
            // The opening parenthesis is consumed here, and the inner statement parsers are
            // entered with GET or RECEIVE still as the lookahead.
            case TokenId.OpenParen:
                {
                    Advance();

                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Get:
                            {
                                if (!ParseGetConversationGroupStatement(out var getConvGroupStatement)) return false;

                                // The GET CONVERSATION GROUP result is stored in Delay and the
                                // RECEIVE result in Timeout.
                                pElement.Delay = getConvGroupStatement;
                                pElement.SetWaitForType(WaitForType.GetConversationGroup);
                                break;
                            }
                        case TokenId.Receive:
                            {
                                if (!ParseReceiveStatement(out var receiveStatement)) return false;

                                pElement.Timeout = receiveStatement;
                                pElement.SetWaitForType(WaitForType.Receive);
                                break;
                            }
                        default: return false;
                    }

                    if (!TryConsumeToken(TokenId.CloseParen)) return false;

                    // An optional ", TIMEOUT expression" is accepted only after the parenthesized
                    // form. For WAITFOR (RECEIVE ...), TIMEOUT 500, Body holds 500.
                    if (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!TryConsumeToken(TokenId.Timeout)) return false;

                        if (!ParseOrExpression(out var timeoutExpressionGetConvGroup)) return false;

                        pElement.Body = timeoutExpressionGetConvGroup;
                    }

                    break;
                }
            default: return false;
        }

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses WHERE as either CURRENT OF [GLOBAL] cursor or a search condition. The WHERE keyword
    /// is skipped unchecked.
    /// </summary>
    private bool ParseWhereClause(out WhereClause2 pElement)
    {
        pElement = new WhereClause2(LookAheadToken.TextRange);

        Advance();

        // CURRENT is tested before the expression checks, so here it always starts the cursor form
        // and is never read as an expression.
        if (GetLookAheadTokenKind() == TokenId.Current)
        {
            Advance();
            pElement.SetWhereType(WhereType.CurrentOfCursor);

            if (!TryConsumeToken(TokenId.Of)) return false;

            if (GetLookAheadTokenKind() == TokenId.Global)
            {
                Advance();
                // GLOBAL is recorded through SetIsExpression(true); without it that flag is left
                // untouched.
                pElement.SetIsExpression(true);
            }

            if (!ParseIdentifier2(out var cursorName)) return false;

            pElement.Extra = cursorName;
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 ||
                 AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            // The search condition is read whole by ParseOrExpression and stored in Expression.
            if (!ParseOrExpression(out var searchCondition)) return false;

            pElement.Expression = searchCondition;
            pElement.SetWhereType(WhereType.Expression);
        }
        else return false;

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses WHILE: skips the keyword, reads the condition, then takes exactly one ParseStatement
    /// result as the body.
    /// </summary>
    private bool ParseWhileStatement(out ConditionalStatement7 pElement)
    {
        pElement = new ConditionalStatement7(LookAheadToken.TextRange);

        Advance();

        if (!ParseOrExpression(out var expression)) return false;

        pElement.Condition = expression;

        if (!ParseStatement(out var statementList)) return false;

        pElement.ThenStatement = statementList;

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the leading keyword, then reads one or more comma-separated column definitions into
    /// Entries. A trailing comma fails.
    /// </summary>
    private bool ParseItemList(out EntryListNode2 pElement)
    {
        pElement = new EntryListNode2(LookAheadToken.TextRange);

        Advance();

        if (!ParseWindowDefinition(out ColumnDefinitionNode index)) return false;

        pElement.Entries.Add(index!);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseWindowDefinition(out ColumnDefinitionNode additionalIndex)) return false;

            pElement.Entries.Add(additionalIndex!);
        }

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses BETWEEN start AND end. Bounds are only an integer literal, CURRENT ROW or UNBOUNDED,
    /// never general expressions, so the start bound cannot swallow the AND.
    /// </summary>
    private bool ParseWindowFrameBetween(out TwoOperandNode pElement)
    {
        pElement = new TwoOperandNode(LookAheadToken.TextRange);

        Advance();

        if (!ParseWindowFrameBound(out var startBoundType)) return false;

        pElement.First = startBoundType;

        if (!TryConsumeToken(TokenId.And)) return false;

        if (!ParseWindowFrameBound(out var endBoundType)) return false;

        pElement.Second = endBoundType;

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one frame bound. 5 FOLLOWING gives Offset 5 and ValueFollowing, while UNBOUNDED
    /// PRECEDING sets only the bound type and leaves Offset unset.
    /// </summary>
    private bool ParseWindowFrameBound(out WindowFrameBound pElement)
    {
        var first = LookAheadToken;
        pElement = new WindowFrameBound(first.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.IntegerLiteral:
                {
                    // This case fires only for an integer-literal token, which ParseKeyword reads
                    // as a single token. A variable or expression offset fails this switch.
                    if (!ParseKeyword(out var preceding)) return false;

                    pElement.Offset = preceding;

                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Preceding:
                            Advance();
                            pElement.SetBoundType(WindowFrameBoundType.ValuePreceding);
                            break;
                        case TokenId.Following:
                            Advance();
                            pElement.SetBoundType(WindowFrameBoundType.ValueFollowing);
                            break;
                        default: return false;
                    }

                    break;
                }
            case TokenId.Current:
                {
                    Advance();

                    // ROW is required after CURRENT; CURRENT alone fails.
                    if (!TryConsumeToken(TokenId.Row)) return false;

                    pElement.SetBoundType(WindowFrameBoundType.CurrentRow);
                    break;
                }
            case TokenId.Unbounded:
                {
                    Advance();

                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Preceding:
                            Advance();
                            pElement.SetBoundType(WindowFrameBoundType.UnboundedPreceding);
                            break;
                        case TokenId.Following:
                            Advance();
                            pElement.SetBoundType(WindowFrameBoundType.UnboundedFollowing);
                            break;
                        default: return false;
                    }

                    break;
                }
            default: return false;
        }

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Chooses the one-sided form when WindowFramePrecedingStartTokens flags the lookahead, and
    /// BETWEEN only otherwise. The one-sided result goes to Start and the BETWEEN result to End,
    /// leaving the other unset.
    /// </summary>
    private bool ParseWindowFrameExtent(out WindowFrameExtent pElement)
    {
        pElement = new WindowFrameExtent(LookAheadToken.TextRange);

        switch (WindowFramePrecedingStartTokens[(int)LookAheadToken.Id] != 0)
        {
            case true:
                if (!ParseWindowFramePreceding(out var precedingType)) return false;

                pElement.Start = precedingType;
                pElement.SetExtentType(WindowFrameExtentType.Preceding);
                break;

            case false when GetLookAheadTokenKind() == TokenId.Between:
                if (!ParseWindowFrameBetween(out var frameBetweenSpecification)) return false;

                pElement.End = frameBetweenSpecification;
                pElement.SetExtentType(WindowFrameExtentType.Between);
                break;
            default: return false;
        }

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a one-sided frame start, which only allows PRECEDING forms. 3 FOLLOWING or UNBOUNDED
    /// FOLLOWING fail here even though ParseWindowFrameBound accepts them.
    /// </summary>
    private bool ParseWindowFramePreceding(out WindowFrameBoundNode pElement)
    {
        var first = LookAheadToken;
        pElement = new WindowFrameBoundNode(first.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.IntegerLiteral:
                if (!ParseKeyword(out var value)) return false;

                pElement.Bound = value;

                if (!TryConsumeToken(TokenId.Preceding)) return false;

                pElement.SetWindowFrameType(WindowFramePrecedingType.Value);
                break;
            case TokenId.Current:
                Advance();

                if (!TryConsumeToken(TokenId.Row)) return false;

                pElement.SetWindowFrameType(WindowFramePrecedingType.CurrentRow);
                break;
            case TokenId.Unbounded:
                Advance();

                if (!TryConsumeToken(TokenId.Preceding)) return false;

                pElement.SetWindowFrameType(WindowFramePrecedingType.Unbounded);
                break;
            default: return false;
        }

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a WITH list: skips WITH, reads an optional leading XMLNAMESPACES declaration into
    /// Head, then comma-separated items into Items.
    /// </summary>
    private bool ParseWithXmlNamespacesClause(out ListNode pElement)
    {
        var first = LookAheadToken;
        pElement = new ListNode(first.TextRange);

        Advance();

        // When neither WithItemStartTokens nor AheadIsIdentifier accepts the lookahead, no first
        // item is read. The method then returns true with empty Items unless a comma follows.
        if (WithItemStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (GetLookAheadTokenKind() == TokenId.Xmlnamespaces)
            {
                if (!ParseXmlNamespaces(out var xmlNamespaces)) return false;

                pElement.Head = xmlNamespaces;

                // One comma-and-item pair after XMLNAMESPACES is read here; any further pairs are
                // handled by the loop below.
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (!ParseWithItem(out var firstWithXmlNamespace)) return false;

                    pElement.Items.Add(firstWithXmlNamespace);
                }
            }
            else if (GetLookAheadTokenKind() is TokenId.LocalVar or TokenId.TempVar || AheadIsIdentifier())
            {
                // Local variables, temporary variables and identifiers start an ordinary item. A
                // flagged token that is none of these fails.
                if (!ParseWithItem(out var secondWithXmlNamespace)) return false;

                pElement.Items.Add(secondWithXmlNamespace);
            }
            else return false;
        }

        // Each comma requires another item, so a trailing comma fails the list.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseWithItem(out var additionalWithXmlNamespaces)) return false;

            pElement.Items.Add(additionalWithXmlNamespaces);
        }

        pElement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one availability group option per call. Only failure condition level, health check
    /// timeout, DB failover and required synchronized secondaries store a value on the node.
    /// </summary>
    private bool ParseAvailabilityGroupOption(out AlwaysOnOption pElement)
    {
        var first = LookAheadToken;
        pElement = new AlwaysOnOption(first.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Automated_Backup_Preference:
                Advance();

                if (!TryConsumeToken(TokenId.Equality)) return false;

                // The backup preference must be PRIMARY, SECONDARY_ONLY, SECONDARY or NONE. The
                // chosen keyword is consumed.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Primary: Advance(); break;
                    case TokenId.Secondary_Only: Advance(); break;
                    case TokenId.Secondary: Advance(); break;
                    case TokenId.None: Advance(); break;
                    default: return false;
                }

                break;
            case TokenId.Failure_Condition_Level:
                Advance();

                if (!TryConsumeToken(TokenId.Equality)) return false;

                // The level is read by ParseKeyword as a single token rather than a general
                // expression; the same applies to the timeout and secondaries count below.
                if (!ParseKeyword(out var failureLevel)) return false;

                pElement.FailureConditionLevel = failureLevel;
                break;
            case TokenId.Health_Check_Timeout:
                Advance();

                if (!TryConsumeToken(TokenId.Equality)) return false;

                if (!ParseKeyword(out var healthCheckTimeout)) return false;

                pElement.HealthCheckTimeout = healthCheckTimeout;
                break;
            case TokenId.Db_Failover:
                Advance();

                if (!TryConsumeToken(TokenId.Equality)) return false;

                // DB_FAILOVER's value goes through ParseOnOffOption, so it must be an on/off
                // keyword.
                if (!ParseOnOffOption(out var dbFailover)) return false;

                pElement.DbFailover = dbFailover;
                break;
            case TokenId.Dtc_Support:
                Advance();

                if (!TryConsumeToken(TokenId.Equality)) return false;

                // DTC_SUPPORT must be NONE or PER_DB.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.None: Advance(); break;
                    case TokenId.Per_Db: Advance(); break;
                    default: return false;
                }

                break;

            // BASIC and DISTRIBUTED are bare flags with no '=' and no value.
            case TokenId.Basic:
                Advance();
                break;
            case TokenId.Distributed:
                Advance();
                break;
            case TokenId.Contained:
                Advance();

                // CONTAINED may be followed by REUSE_SYSTEM_DATABASES, which is consumed when
                // present.
                if (GetLookAheadTokenKind() == TokenId.Reuse_System_Databases)
                {
                    Advance();
                }

                break;
            case TokenId.Required_Synchronized_Secondaries_To_Commit:
                Advance();

                if (!TryConsumeToken(TokenId.Equality)) return false;

                if (!ParseKeyword(out var numberRequiredSynchronizedSecondariesToCommit)) return false;

                pElement.RequiredSynchronizedSecondaries = numberRequiredSynchronizedSecondariesToCommit;
                break;
            case TokenId.Cluster_Type:
                Advance();

                if (!TryConsumeToken(TokenId.Equality)) return false;

                // Any token flagged in ClusterTypeTokens is accepted as the cluster type and
                // consumed as is.
                if (ClusterTypeTokens[(int)LookAheadToken.Id] != 0)
                {
                    Advance();
                }
                else return false;

                break;
            default: return false;
        }

        pElement.EndOffset = Token.EndOffset;
        return true;
    }
}
