/*
 * Parses T-SQL fragments by recursive descent into syntax tree nodes, one method per construct,
 * all sharing the base class's single token cursor. Each method builds its node from the lookahead
 * token's text range and picks a branch by peeking with GetLookAheadTokenKind or by indexing a
 * token-id lookup table. It consumes tokens with Advance or TryConsumeToken and fills child slots
 * from nested parse calls. On success EndOffset is taken from the last consumed token, so the node
 * spans its first through last token. A false return means the input didn't match: the out node is
 * still assigned but only partly filled, and tokens consumed before the failure are not given back
 * by these methods.
 */
using System.Collections.Generic;

using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    /// <summary>
    /// Reads one trigger option at the current token. The three keyword options consume only their
    /// keyword. EXECUTE or EXEC is not consumed here but left for ParseExecuteAsClause, which reads
    /// the whole EXECUTE AS clause and supplies Body. Any other token fails with nothing consumed.
    /// </summary>
    bool ParseTriggerOptions(out TriggerOptions result)
    {
        var tkn = LookAheadToken;
        result = new TriggerOptions(tkn.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Encryption:
                Advance();
                result.SetTriggerOptionType(TriggerOptionType.Encryption);
                break;

            case TokenId.Schemabinding:
                Advance();
                result.SetTriggerOptionType(TriggerOptionType.SchemaBinding);
                break;

            case TokenId.Native_Compilation:
                Advance();
                result.SetTriggerOptionType(TriggerOptionType.NativeCompilation);
                break;

            default:
                // The inner switch re-reads the same lookahead kind, which is unchanged because
                // nothing was consumed on reaching the default branch.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Execute:
                    case TokenId.Exec:
                        if (!ParseExecuteAsClause(out var executeAsClause))
                            return false;

                        result.Body = executeAsClause;
                        result.SetTriggerOptionType(TriggerOptionType.ExecuteAs);
                        break;

                    default:
                        return false;
                }
                break;
        }

        // Token is the last consumed token, so for the EXECUTE AS form the node ends where that
        // whole clause ends.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses TRIM ( [LEADING|TRAILING|BOTH] [chars FROM] source ), with the cursor on the function
    /// keyword, which is consumed without being checked. The characters come before FROM, so the
    /// first expression is parsed into TrimSource and moved only when FROM appears. For TRIM('x'
    /// FROM col), 'x' first lands in TrimSource, then becomes TrimCharacters and col becomes
    /// TrimSource. For TRIM(col), TrimCharacters stays unset.
    /// </summary>
    bool ParseTrimFunction(out TrimExpressionNode result)
    {
        var tkn = LookAheadToken;
        result = new TrimExpressionNode(tkn.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        // Both is the default when no specifier is written, so TRIM(col) and TRIM(BOTH col) get
        // the same type.
        result.SetTrimType(TrimType.Both);

        // The table marks the token ids that count as specifiers. A marked id other than LEADING,
        // TRAILING or BOTH fails in the default branch rather than being read as part of the
        // expression.
        if (TrimSpecifierTokens[(int)LookAheadToken.Id] != 0)
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Leading:
                    Advance();
                    result.SetTrimType(TrimType.Leading);
                    break;

                case TokenId.Trailing:
                    Advance();
                    result.SetTrimType(TrimType.Trailing);
                    break;

                case TokenId.Both:
                    Advance();
                    result.SetTrimType(TrimType.Both);
                    break;

                default:
                    return false;
            }

        if (!ParseBooleanExpression(out var trimSource))
            return false;

        result.TrimSource = trimSource;

        if (GetLookAheadTokenKind() == TokenId.From)
        {
            Advance();

            if (!ParseBooleanExpression(out var fromSource))
                return false;

            result.TrimCharacters = result.TrimSource;
            result.TrimSource = fromSource;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        result.EndOffset = Token.EndOffset;

        return true;
    }

    bool ParseTruncateItem(out TruncateItemNode result)
    {
        result = new TruncateItemNode(LookAheadToken.TextRange);

        if (AheadTwoIs(TokenId.To))
        {
            if (!ParseBetweenRange(out var rangeExpression)) return false;

            result.Target = rangeExpression;
            result.SetItemType(TruncateItemType.Range);
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0
                 || AheadIsIdentifier()
                 || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart()
                 || AheadIsStatementKeyword()
                 || AheadIsRankingFunctionCall())
        {
            // This branch is entered only when one of the start tests accepts the lookahead.
            // Otherwise the item fails with nothing consumed.
            if (!ParseBooleanExpression(out var expression))
                return false;

            result.Operand = expression;
            result.SetItemType(TruncateItemType.PartitionNumberExpression);
        }
        else
            return false;

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses keyword ( expression AS data type ), the CAST shape, with the expression in Head and
    /// the type in Body. The keyword is consumed without being checked. Every later part is
    /// required, so a missing AS or closing parenthesis fails.
    /// </summary>
    bool ParseTryCastFunction(out HeadBodyNode result)
    {
        result = new HeadBodyNode(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        if (!ParseBooleanExpression(out var expression))
            return false;

        result.Head = expression;

        if (!TryConsumeToken(TokenId.As))
            return false;

        if (!TryParseDataType(out var dataType))
            return false;

        result.Body = dataType;

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses keyword ( data type , expression [, style] ), the CONVERT shape, where the type comes
    /// first. Source gets the type, Left the value and Right the optional third argument. For
    /// CONVERT(varchar(10), d, 112), Right holds 112; without the second comma Right stays unset.
    /// </summary>
    bool ParseTryConvertFunction(out TryConvertFunction result)
    {
        result = new TryConvertFunction(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        if (!TryParseDataType(out var dataType))
            return false;

        result.Source = dataType;

        if (!TryConsumeToken(TokenId.Comma))
            return false;

        if (!ParseBooleanExpression(out var expression))
            return false;

        result.Left = expression;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseBooleanExpression(out var style))
                return false;

            result.Right = style;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses keyword ( expression AS data type [USING culture] ), the PARSE shape, storing value,
    /// target type and culture in Source, JoinedTable and JoinCondition. The culture is read by
    /// ParseQuotedString, so any other kind of token after USING fails.
    /// </summary>
    bool ParseTryParseFunction(out JoinClause result)
    {
        result = new JoinClause(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        if (!ParseBooleanExpression(out var expression))
            return false;

        result.Source = expression;

        if (!TryConsumeToken(TokenId.As))
            return false;

        if (!TryParseDataType(out var dataType))
            return false;

        result.JoinedTable = dataType;

        if (GetLookAheadTokenKind() == TokenId.Using)
        {
            Advance();

            if (!ParseStringLiteral(out var culture))
                return false;

            result.JoinCondition = culture;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads a target through ParseQueryOptions, then an optional alias with an optional AS before
    /// it. AheadIsAliasName decides whether an alias follows; when none does, the method succeeds
    /// with only Target set. The parentheses after the alias hold exactly one column alias here, so
    /// a comma inside them makes the closing TryConsumeToken fail.
    /// </summary>
    bool ParseTableAlias(out TripleOperandNode result)
    {
        result = new TripleOperandNode(LookAheadToken.TextRange);

        if (!ParseQueryOptions(out var target))
            return false;

        result.Target = target;

        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
                Advance();

            if (!ParseIdentifier2(out var alias))
                return false;

            result.First = alias;

            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();

                if (!ParseIdentifier2(out var columnAlias))
                    return false;

                result.Second = columnAlias;

                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
            }
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes a leading keyword without checking it, parses a block into Second, and then
    /// requires an alias in Third, with AS optional before it. Unlike ParseTableAlias, the alias is
    /// mandatory here, so a block with no name after it fails.
    /// </summary>
    bool ParseAliasedReference(out UnpivotClause2 result)
    {
        result = new UnpivotClause2(LookAheadToken.TextRange);

        Advance();

        if (!ParseBlock(out var block))
            return false;

        result.Second = block;

        if (GetLookAheadTokenKind() == TokenId.As)
            Advance();

        if (!ParseIdentifier2(out var alias))
            return false;

        result.Third = alias;

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses keyword ( multipart name ) into Inner7. The keyword is consumed without being
    /// checked, and both parentheses and the name are required.
    /// </summary>
    bool ParseUpdateFunction(out WrappedNode5 result)
    {
        result = new WrappedNode5(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        if (!ParseMultipartName(out var name))
            return false;

        result.Inner7 = name;

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one SET item of an UPDATE, in one of two forms. The method-call form is tested first
    /// via AheadIsExpressionStart and parsed whole by ParseQueryOptions. The column form is a
    /// multipart name, an assignment operator and a value. Because the method-call test runs first,
    /// a lookahead that would also pass the name test still takes the method-call branch. In the
    /// column form, SET total += 5 yields AdditionAssignment, with Expression 5 and Value total.
    /// </summary>
    bool ParseUpdateSetItem(out UpdateSetItemNode result)
    {
        Token tkn = LookAheadToken;
        result = new UpdateSetItemNode(tkn.TextRange);

        FullyQualifiedNameNode? multiPartIdentifier = null;

        if (AheadIsExpressionStart())
        {
            if (!ParseQueryOptions(out var methodCall))
                return false;

            result.Target = methodCall;
            result.SetUpdateSetItemType(UpdateSetItemType.MethodCall);
        }
        else if (NameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseMultipartName(out multiPartIdentifier))
                return false;

            // Each assignment token maps one-to-one to an AssignmentOperatorType. A name followed
            // by anything else, such as a comma, fails after the name has already been consumed.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Equality:
                    Advance();
                    result.SetAssignmentOperatorType(AssignmentOperatorType.Assignment);
                    break;

                case TokenId.AdditionAssignment:
                    Advance();
                    result.SetAssignmentOperatorType(AssignmentOperatorType.AdditionAssignment);
                    break;

                case TokenId.SubtractionAssignment:
                    Advance();
                    result.SetAssignmentOperatorType(AssignmentOperatorType.SubtractionAssignment);
                    break;

                case TokenId.MultiplicationAssignment:
                    Advance();
                    result.SetAssignmentOperatorType(AssignmentOperatorType.MultiplicationAssignment);
                    break;

                case TokenId.DivisionAssignment:
                    Advance();
                    result.SetAssignmentOperatorType(AssignmentOperatorType.DivisionAssignment);
                    break;

                case TokenId.ModuloAssignment:
                    Advance();
                    result.SetAssignmentOperatorType(AssignmentOperatorType.ModuloAssignment);
                    break;

                case TokenId.AndAssignment:
                    Advance();
                    result.SetAssignmentOperatorType(AssignmentOperatorType.AndAssignment);
                    break;

                case TokenId.XorAssignment:
                    Advance();
                    result.SetAssignmentOperatorType(AssignmentOperatorType.XorAssignment);
                    break;

                case TokenId.OrAssignment:
                    Advance();
                    result.SetAssignmentOperatorType(AssignmentOperatorType.OrAssignment);
                    break;

                default:
                    return false;
            }

            // ParseDefaultOrExpression takes the DEFAULT keyword as well as an expression, so SET
            // c = DEFAULT is read here.
            if (!ParseDefaultOrExpression(out var expressionResult))
                return false;

            result.Expression = expressionResult;
            result.SetUpdateSetItemType(UpdateSetItemType.Operator);
            // Value is set only after the right side parsed, so a failure before this point leaves
            // the item without its name.
            result.Value = multiPartIdentifier;
        }
        else
        {
            return false;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses UPDATE, in order: keyword, optional TOP, then a target that is a rowset function or a
    /// multipart name, then optional table hints. Next come SET with one or more comma-separated
    /// items, and optional FOR, OUTPUT, FROM, WHERE and OPTION clauses. The tail clauses are each
    /// tested once, in that fixed order. A clause written before its turn, e.g. FROM after WHERE,
    /// is therefore not consumed: the method still returns true and leaves it in the stream.
    /// </summary>
    bool ParseUpdateStatement(out UpdateStatement2 result)
    {
        result = new UpdateStatement2(LookAheadToken.TextRange);

        Advance();

        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            if (!ParseTopClause(out var top))
                return false;

            result.With = top;
        }

        // The rowset-function table is checked before the name tests, so a token it marks is never
        // read as a table name.
        if (RowsetFunctionTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseRowsetFunction(out var rowsetFunction))
                return false;

            result.Top = rowsetFunction;
        }
        else if (NameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseMultipartName(out var targetName))
                return false;

            result.Filter = targetName;
        }
        else
            return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            if (!ParseTableHintList(out var tableHints))
                return false;

            result.Output = tableHints;
        }

        // SET is required; an UPDATE without it fails after the target and hints were already
        // consumed.
        if (!TryConsumeToken(TokenId.Set))
            return false;

        if (!ParseUpdateSetItem(out var setItem))
            return false;

        result.Hints.Add(setItem);

        // Each comma must introduce another set item, so a trailing comma with nothing after it
        // fails.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseUpdateSetItem(out setItem))
                return false;

            result.Hints.Add(setItem);
        }

        if (GetLookAheadTokenKind() == TokenId.For)
        {
            if (!ParseForClause(out var forClause))
                return false;

            result.Assignments = forClause;
        }

        if (GetLookAheadTokenKind() == TokenId.Output)
        {
            if (!ParseIntoTargetList(out var outputClause))
                return false;

            result.OrderBy = outputClause;
        }

        if (GetLookAheadTokenKind() == TokenId.From)
        {
            if (!ParseReferenceList(out var fromClause))
                return false;

            result.Return = fromClause;
        }

        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            if (!ParseWhereClause(out var whereClause))
                return false;

            result.Values = whereClause;
        }

        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            if (!ParseOptionClause(out var optionClause))
                return false;

            result.QueryOption = optionClause;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses keyword STATISTICS table [name | (name, ...)] [WITH options], with the first keyword
    /// consumed without being checked. Statistic names go to Parameters: a bare identifier gives
    /// one entry, a parenthesized list gives one per name, and with neither Parameters stays empty.
    /// Options go to Arguments.
    /// </summary>
    bool ParseUpdateStatisticsStatement(out ContainerStatement result)
    {
        result = new ContainerStatement(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Statistics))
            return false;

        if (!ParseMultipartName(out var targetName))
            return false;

        result.TargetName = targetName;

        if (GetLookAheadTokenKind() == TokenId.OpenParen || AheadIsIdentifier())
        {
            // The identifier test runs before the parenthesis test, so a bare name is taken
            // whenever AheadIsIdentifier accepts the lookahead.
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier2(out var name))
                    return false;

                result.Parameters.Add(name);
            }
            else if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();

                if (!ParseIdentifier2(out var name))
                    return false;

                result.Parameters.Add(name);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (!ParseIdentifier2(out name))
                        return false;

                    result.Parameters.Add(name);
                }

                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
            }
            else
                return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            if (!ParseStatisticsOption(out var option))
                return false;

            result.Arguments.Add(option);

            // The loop continues while StatisticsOptionTokens marks the lookahead id, skipping one
            // comma per round when present. It stops at the first token the table doesn't mark and
            // leaves that token unconsumed.
            while (StatisticsOptionTokens[(int)LookAheadToken.Id] != 0)
            {
                if (GetLookAheadTokenKind() == TokenId.Comma)
                    Advance();

                if (!ParseStatisticsOption(out option))
                    return false;

                result.Arguments.Add(option);
            }
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes one keyword, without checking it, and reads the identifier after it into Action.
    /// The node spans both tokens.
    /// </summary>
    bool ParseUseStatement(out TableActionStatement result)
    {
        result = new TableActionStatement(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier2(out var name))
            return false;

        result.Action = name;

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses owner . name ( arguments ), then an optional [AS] alias with an optional
    /// parenthesized list of column aliases. The owner is read as raw token text, and every part
    /// before the alias is required. For x.f(1, 2) AS t(a, b), this gives Primary x, Secondary f,
    /// two ColumnItems, Tertiary t and two ConstraintItems.
    /// </summary>
    bool ParseFunctionDeclaration(out ColumnSetNode result)
    {
        result = new ColumnSetNode(LookAheadToken.TextRange);

        if (!ParseRawTokenText(out var owner))
            return false;

        result.Primary = owner;

        if (!TryConsumeToken(TokenId.Dot))
            return false;

        if (!ParseIdentifier2(out var functionName))
            return false;

        result.Secondary = functionName;

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        if (!ParseBooleanExpressionList(out var arguments))
            return false;

        result.ColumnItems.AddRange(arguments);

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        // An alias is recognized by AS or by an identifier directly after the closing parenthesis;
        // without either, the call stands alone.
        if (GetLookAheadTokenKind() == TokenId.As || AheadIsIdentifier())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
                Advance();

            if (!ParseIdentifier2(out var alias))
                return false;

            result.Tertiary = alias;

            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();

                if (!ParseIdentifier2(out var columnAlias))
                    return false;

                result.ConstraintItems.Add(columnAlias);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (!ParseIdentifier2(out columnAlias))
                        return false;

                    result.ConstraintItems.Add(columnAlias);
                }

                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
            }
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one token as raw text into LeftOperand and an optional alias into RightOperand, with
    /// AS optional. AheadIsAliasName decides whether an alias follows; if not, only LeftOperand is
    /// set.
    /// </summary>
    bool ParseTableVariableAlias(out BinaryOperandNode result)
    {
        result = new BinaryOperandNode(LookAheadToken.TextRange);

        if (!ParseRawTokenText(out var name))
            return false;

        result.LeftOperand = name;

        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
                Advance();

            if (!ParseIdentifier2(out var alias))
                return false;

            result.RightOperand = alias;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Maps one view attribute keyword to its ViewAttributeType and consumes it. Any other token
    /// fails with nothing consumed.
    /// </summary>
    bool ParseViewAttribute(out ViewAttributeNode result)
    {
        result = new ViewAttributeNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Encryption:
                Advance();
                result.SetAttributeType(ViewAttributeType.Encryption);
                break;

            case TokenId.Schemabinding:
                Advance();
                result.SetAttributeType(ViewAttributeType.SchemaBinding);
                break;

            case TokenId.View_Metadata:
                Advance();
                result.SetAttributeType(ViewAttributeType.ViewMetadata);
                break;

            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads an optional WITH list of view attributes. Without WITH it consumes nothing and
    /// succeeds with no entries, so callers can invoke it whether or not the clause is written. In
    /// that case EndOffset comes from the token before the list, since that is the last consumed
    /// token. After WITH, at least one attribute is required and commas separate the rest.
    /// </summary>
    bool ParseViewAttributes(out ExpressionList result)
    {
        result = new ExpressionList(LookAheadToken.TextRange);

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            if (!ParseViewAttribute(out var attribute))
                return false;

            result.Entries.Add(attribute);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseViewAttribute(out attribute))
                    return false;

                result.Entries.Add(attribute);
            }
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses WAITFOR in three forms: DELAY expression, TIME expression, or a parenthesized GET
    /// CONVERSATION GROUP or RECEIVE statement with an optional ", TIMEOUT expression" after it.
    /// The leading keyword is consumed without being checked. The delay goes to Target, the time to
    /// Condition, the conversation-group statement to Delay, the receive statement to Timeout and
    /// the timeout value to Body.
    /// </summary>
    bool ParseWaitFor(out WaitForStatement result)
    {
        result = new WaitForStatement(LookAheadToken.TextRange);

        Advance();

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Delay:
                Advance();
                result.SetWaitForType(WaitForType.Delay);

                if (!ParseBooleanExpression(out var delay))
                    return false;

                result.Target = delay;
                break;

            case TokenId.Time:
                Advance();
                result.SetWaitForType(WaitForType.Time);

                if (!ParseBooleanExpression(out var time))
                    return false;

                result.Condition = time;
                break;

            case TokenId.OpenParen:
                Advance();

                switch (GetLookAheadTokenKind())
                {
                    // GET and RECEIVE are not consumed here; the called parsers start on that
                    // keyword and read the whole inner statement.
                    case TokenId.Get:
                        if (!ParseGetConversationGroup(out var getConversationGroup))
                            return false;

                        result.Delay = getConversationGroup;
                        result.SetWaitForType(WaitForType.GetConversationGroup);
                        break;

                    case TokenId.Receive:
                        if (!ParseReceiveStatement(out var receive))
                            return false;

                        result.Timeout = receive;
                        result.SetWaitForType(WaitForType.Receive);
                        break;

                    default:
                        return false;
                }

                // The closing parenthesis comes before the timeout part, so WAITFOR (RECEIVE ...),
                // TIMEOUT 500 is the accepted order.
                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;

                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (!TryConsumeToken(TokenId.Timeout))
                        return false;

                    if (!ParseBooleanExpression(out var timeout))
                        return false;

                    result.Body = timeout;
                }
                break;

            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses WHERE followed either by CURRENT OF [GLOBAL] cursor, with the cursor name kept in
    /// Extra, or by a search condition kept in Expression. The WHERE keyword is consumed without
    /// being checked. The condition branch uses the same start tests as ParseTruncateItem, and a
    /// token that passes none of them fails.
    /// </summary>
    bool ParseWhereClause(out WhereClause2 result)
    {
        result = new WhereClause2(LookAheadToken.TextRange);

        Advance();

        if (GetLookAheadTokenKind() == TokenId.Current)
        {
            Advance();
            result.SetWhereType(WhereType.CurrentOfCursor);

            if (!TryConsumeToken(TokenId.Of))
                return false;

            // GLOBAL is optional, so WHERE CURRENT OF c and WHERE CURRENT OF GLOBAL c both parse;
            // only the second sets the IsExpression flag.
            if (GetLookAheadTokenKind() == TokenId.Global)
            {
                Advance();
                result.SetIsExpression(true);
            }

            if (!ParseIdentifier2(out var cursorName))
                return false;

            result.Extra = cursorName;
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0
                 || AheadIsIdentifier()
                 || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart()
                 || AheadIsStatementKeyword()
                 || AheadIsRankingFunctionCall())
        {
            if (!ParseBooleanExpression(out var condition))
                return false;

            result.Expression = condition;
            result.SetWhereType(WhereType.Expression);
        }
        else
            return false;

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses WHILE condition statement. The keyword is consumed, the condition is read as a
    /// boolean expression, and exactly one statement read by ParseStatement becomes the loop body.
    /// </summary>
    bool ParseWhileStatement(out ConditionalStatement7 result)
    {
        result = new ConditionalStatement7(LookAheadToken.TextRange);

        Advance();

        if (!ParseBooleanExpression(out var condition))
            return false;

        result.Condition = condition;

        if (!ParseStmt(out var statement))
            return false;

        result.ThenStatement = statement;

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes the leading keyword, then reads one or more comma-separated column definitions into
    /// Entries. A keyword with no definition after it fails.
    /// </summary>
    bool ParseDeclaredVariables(out EntryListNode2 result)
    {
        result = new EntryListNode2(LookAheadToken.TextRange);

        Advance();

        if (!ParseColumnDefinition(out ColumnDefinitionNode definition))
            return false;

        result.Entries.Add(definition);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseColumnDefinition(out definition))
                return false;

            result.Entries.Add(definition);
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses BETWEEN bound AND bound into First and Second, with BETWEEN consumed without being
    /// checked. Each bound goes through ParseWindowFrameBound, so either may be n PRECEDING or
    /// FOLLOWING, CURRENT ROW, or UNBOUNDED PRECEDING or FOLLOWING. Nothing here compares the start
    /// bound with the end bound.
    /// </summary>
    bool ParseWindowFrameBetween(out TwoOperandNode result)
    {
        result = new TwoOperandNode(LookAheadToken.TextRange);

        Advance();

        if (!ParseWindowFrameBound(out var start))
            return false;

        result.First = start;

        if (!TryConsumeToken(TokenId.And))
            return false;

        if (!ParseWindowFrameBound(out var end))
            return false;

        result.Second = end;

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one frame bound. Only an integer literal starts the offset form, so a variable or
    /// expression before PRECEDING fails. For "3 PRECEDING", the literal goes to Offset and the
    /// type is ValuePreceding. "UNBOUNDED FOLLOWING" gives UnboundedFollowing with Offset unset,
    /// and "CURRENT ROW" needs both words.
    /// </summary>
    bool ParseWindowFrameBound(out WindowFrameBound result)
    {
        Token tkn = LookAheadToken;
        result = new WindowFrameBound(tkn.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.IntegerLiteral:
                if (!ParseTokenValue(out var offset))
                    return false;

                result.Offset = offset;

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Following:
                        Advance();
                        result.SetBoundType(WindowFrameBoundType.ValueFollowing);
                        break;

                    case TokenId.Preceding:
                        Advance();
                        result.SetBoundType(WindowFrameBoundType.ValuePreceding);
                        break;

                    default:
                        return false;
                }
                break;

            case TokenId.Current:
                Advance();

                if (!TryConsumeToken(TokenId.Row))
                    return false;

                result.SetBoundType(WindowFrameBoundType.CurrentRow);
                break;

            case TokenId.Unbounded:
                Advance();

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Following:
                        Advance();
                        result.SetBoundType(WindowFrameBoundType.UnboundedFollowing);
                        break;

                    case TokenId.Preceding:
                        Advance();
                        result.SetBoundType(WindowFrameBoundType.UnboundedPreceding);
                        break;

                    default:
                        return false;
                }
                break;

            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads a frame extent starting at the current token, consuming no keyword of its own. A
    /// single bound parsed by ParseWindowFramePreceding goes to Start, and a BETWEEN range goes to
    /// End. The lookup table is tested first, so BETWEEN reaches the second branch only when that
    /// table doesn't mark it.
    /// </summary>
    bool ParseWindowFrameExtent(out WindowFrameExtent result)
    {
        result = new WindowFrameExtent(LookAheadToken.TextRange);

        if (WindowFramePrecedingTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseWindowFramePreceding(out var preceding))
                return false;

            result.Start = preceding;
            result.SetExtentType(WindowFrameExtentType.Preceding);
        }
        else if (GetLookAheadTokenKind() == TokenId.Between)
        {
            if (!ParseWindowFrameBetween(out var between))
                return false;

            result.End = between;
            result.SetExtentType(WindowFrameExtentType.Between);
        }
        else
            return false;

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads the single-bound form, which looks backward only: n PRECEDING, CURRENT ROW or
    /// UNBOUNDED PRECEDING. A FOLLOWING bound fails here because TryConsumeToken requires
    /// PRECEDING. For "5 PRECEDING", Bound holds the literal and the type is Value.
    /// </summary>
    bool ParseWindowFramePreceding(out WindowFrameBoundNode result)
    {
        Token tkn = LookAheadToken;
        result = new WindowFrameBoundNode(tkn.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.IntegerLiteral:
                if (!ParseTokenValue(out var bound))
                    return false;

                result.Bound = bound;

                if (!TryConsumeToken(TokenId.Preceding))
                    return false;

                result.SetWindowFrameType(WindowFramePrecedingType.Value);
                break;

            case TokenId.Current:
                Advance();

                if (!TryConsumeToken(TokenId.Row))
                    return false;

                result.SetWindowFrameType(WindowFramePrecedingType.CurrentRow);
                break;

            case TokenId.Unbounded:
                Advance();

                if (!TryConsumeToken(TokenId.Preceding))
                    return false;

                result.SetWindowFrameType(WindowFramePrecedingType.Unbounded);
                break;

            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes a leading keyword, then reads a list whose first element is either XMLNAMESPACES,
    /// kept in Head, or a key-value item; more key-value items follow after commas. When the token
    /// after the keyword passes neither the start table nor the identifier test, no first element
    /// is read. The method then goes straight to the comma loop and can succeed with an empty list.
    /// </summary>
    bool ParseWithXmlNamespacesClause(out ListNode result)
    {
        Token tkn = LookAheadToken;
        result = new ListNode(tkn.TextRange);

        Advance();

        if (CommonTableExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (GetLookAheadTokenKind() == TokenId.Xmlnamespaces)
            {
                if (!ParseXmlNamespaces(out var xmlNamespaces))
                    return false;

                result.Head = xmlNamespaces;
            }
            else if (GetLookAheadTokenKind() == TokenId.LocalVar
                     || GetLookAheadTokenKind() == TokenId.TempVar
                     || AheadIsIdentifier())
            {
                if (!ParseKeyValue(out var item))
                    return false;

                result.Items.Add(item);
            }
            else
                return false;
        }

        // Every item after a comma is read by ParseKeyValue, so XMLNAMESPACES can only be the
        // first element.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseKeyValue(out var item))
                return false;

            result.Items.Add(item);
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one availability group option at the current token. Options with a value require "="
    /// before it. BASIC and DISTRIBUTED are single keywords, and CONTAINED may be followed by
    /// REUSE_SYSTEM_DATABASES. An unknown option name fails with nothing consumed.
    /// </summary>
    bool ParseAvailabilityGroupOption(out AlwaysOnOption result)
    {
        result = new AlwaysOnOption(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Automated_Backup_Preference:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                // The backup preference must be one of four keywords; the one found is consumed
                // and falls inside the node's span.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Primary:
                        Advance();
                        break;

                    case TokenId.Secondary_Only:
                        Advance();
                        break;

                    case TokenId.Secondary:
                        Advance();
                        break;

                    case TokenId.None:
                        Advance();
                        break;

                    default:
                        return false;
                }
                break;

            case TokenId.Failure_Condition_Level:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                // ParseTokenValue reads a single token with no range check here;
                // FAILURE_CONDITION_LEVEL = 3 stores the token for 3 in FailureLevel.
                if (!ParseTokenValue(out var failureLevel))
                    return false;

                result.FailureConditionLevel = failureLevel;

                break;

            case TokenId.Health_Check_Timeout:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                if (!ParseTokenValue(out var milliseconds))
                    return false;

                result.HealthCheckTimeout = milliseconds;
                break;

            case TokenId.Db_Failover:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                // DB_FAILOVER takes its value through ParseOnOffOption, so only what that parser
                // accepts is allowed after "=".
                if (!ParseOnOffOption(out var failoverModeResult))
                    return false;

                result.DbFailover = failoverModeResult;
                break;

            case TokenId.Dtc_Support:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                // DTC_SUPPORT accepts only NONE or PER_DB; any other token fails after "=" was
                // consumed.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.None:
                        Advance();
                        break;

                    case TokenId.Per_Db:
                        Advance();
                        break;

                    default:
                        return false;
                }
                break;

            case TokenId.Basic:
                Advance();
                break;

            case TokenId.Distributed:
                Advance();
                break;

            case TokenId.Contained:
                Advance();

                if (GetLookAheadTokenKind() == TokenId.Reuse_System_Databases)
                    Advance();

                break;

            case TokenId.Required_Synchronized_Secondaries_To_Commit:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                if (!ParseTokenValue(out var synchronousSecondaries))
                    return false;

                result.RequiredSynchronizedSecondaries = synchronousSecondaries;
                break;

            case TokenId.Cluster_Type:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                // Any token id that ClusterTypeTokens marks is accepted as the cluster type. Any
                // other token fails after "=" was already consumed.
                if (ClusterTypeTokens[(int)LookAheadToken.Id] != 0)
                    Advance();
                else
                    return false;

                break;

            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }
}
