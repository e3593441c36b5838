/*
 * Builds syntax nodes for T-SQL fragments by recursive descent over a shared token cursor: each
 * method checks the lookahead token, consumes what it recognises and hands sub-phrases to other
 * Parse methods. Every method follows one contract: it creates its node from the lookahead token's
 * text range before consuming anything, fills properties as it goes, and on success stamps
 * EndOffset from the last consumed token and returns true. On the first mismatch it returns false
 * at once, leaving a partly filled node in the out parameter and the cursor wherever it stopped.
 * Larger parsers compose smaller ones, such as UPDATE using the SET-item and WHERE parsers, and a
 * window frame dispatching to bound parsers. Membership tables indexed by token id, where nonzero
 * means a hit, choose between alternatives before any token is consumed.
 */
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// Reads one trigger option: a bare keyword for ENCRYPTION, SCHEMABINDING or
    /// NATIVE_COMPILATION, or an EXECUTE AS clause stored in Body; any other token fails without
    /// consuming input.
    /// </summary>
    private bool ParseTriggerOption(out TriggerOptions? output)
    {
        output = new TriggerOptions(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Encryption:
                Advance();
                output.SetTriggerOptionType(TriggerOptionType.Encryption);
                break;
            case TokenId.Schemabinding:
                Advance();
                output.SetTriggerOptionType(TriggerOptionType.SchemaBinding);
                break;
            case TokenId.Native_Compilation:
                Advance();
                output.SetTriggerOptionType(TriggerOptionType.NativeCompilation);
                break;
            // Neither EXEC nor EXECUTE is advanced past here, because ParseExecuteAsClause must
            // see that keyword itself; both spellings lead to the same node shape.
            case TokenId.Exec:
            case TokenId.Execute:
                if (!ParseExecuteAsClause(out ExecuteAsClause executeAs)) { return false; }
                output.Body = executeAs;
                output.SetTriggerOptionType(TriggerOptionType.ExecuteAs);
                break;
            default:
                return false;
        }

        // Token is the last consumed token by now, so the node spans from the first option keyword
        // to the end of whatever the option consumed.
        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses TRIM( [LEADING|TRAILING|BOTH] expr [FROM expr] ), with the cursor on the function
    /// keyword, which is consumed without being checked.
    /// </summary>
    private bool ParseTrimClause(out TrimExpressionNode? output)
    {
        var startToken = LookAheadToken;
        output = new TrimExpressionNode(startToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) { return false; }
        // BOTH is set before any direction keyword is looked at, so a call with no direction
        // keyword still records BOTH.
        output.SetTrimType(TrimType.Both);

        // The table lookup only decides whether a direction keyword is present; the switch then
        // picks which one, and a token the table accepts but the switch does not match makes the
        // whole parse fail.
        if (TrimSpecifierTokens[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Leading:
                    Advance();
                    output.SetTrimType(TrimType.Leading);
                    break;
                case TokenId.Trailing:
                    Advance();
                    output.SetTrimType(TrimType.Trailing);
                    break;
                case TokenId.Both:
                    Advance();
                    output.SetTrimType(TrimType.Both);
                    break;
                default:
                    return false;
            }
        }

        if (!ParseOrExpression(out var trimSource)) { return false; }
        output.TrimSource = trimSource;

        // With FROM, the first expression turns out to be the characters to strip and is moved to
        // TrimCharacters; for TRIM('#' FROM col), '#' ends up in TrimCharacters and col in
        // TrimSource, while TRIM(col) leaves TrimCharacters unset.
        if (GetLookAheadTokenKind() == TokenId.From)
        {
            Advance();
            if (!ParseOrExpression(out var fromSource)) { return false; }
            output.TrimCharacters = output.TrimSource;
            output.TrimSource = fromSource;
        }

        if (!TryConsumeToken(TokenId.CloseParen)) { return false; }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one item of a partition list: either a range such as 1 TO 3 or a single
    /// partition-number expression. Unlike most methods here it consumes no leading keyword.
    /// </summary>
    private bool ParseTruncateItem(out TruncateItemNode? output)
    {
        output = new TruncateItemNode(LookAheadToken.TextRange);
        // The check looks two tokens ahead for TO and runs before the expression branch, so in 2
        // TO 5 the 2 is not taken as a lone partition number, which would leave TO unconsumed.
        if (AheadTwoIs(TokenId.To))
        {
            if (!ParseBetweenExpression(out var range)) { return false; }
            output.Target = range;
            output.SetItemType(TruncateItemType.Range);
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            if (!ParseOrExpression(out var partitionNumber)) { return false; }
            output.Operand = partitionNumber;
            output.SetItemType(TruncateItemType.PartitionNumberExpression);
        }
        else
        {
            return false;
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseFormatArguments(out HeadBodyNode? output)
    {
        output = new HeadBodyNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) { return false; }

        if (!ParseOrExpression(out var head)) { return false; }
        output.Head = head;

        if (!TryConsumeToken(TokenId.As)) { return false; }

        if (!ParseDataType(out var dataType)) { return false; }
        output.Body = dataType;

        if (!TryConsumeToken(TokenId.CloseParen)) { return false; }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseConvertArguments(out TryConvertFunction? output)
    {
        output = new TryConvertFunction(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) { return false; }

        if (!ParseDataType(out var dataType)) { return false; }
        output.Source = dataType;

        if (!TryConsumeToken(TokenId.Comma)) { return false; }

        if (!ParseOrExpression(out var value)) { return false; }
        output.Left = value;

        // A second comma is the only signal for the optional style argument; anything else must be
        // the closing parenthesis or the parse fails.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrExpression(out var style)) { return false; }
            output.Right = style;
        }

        if (!TryConsumeToken(TokenId.CloseParen)) { return false; }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses (expr AS data-type [USING 'literal']) after a consumed keyword, storing the
    /// expression in Source, the type in JoinedTable and the optional literal in JoinCondition.
    /// </summary>
    private bool ParseOpenKeyStatement(out JoinClause? output)
    {
        output = new JoinClause(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) { return false; }

        if (!ParseOrExpression(out var source)) { return false; }
        output.Source = source;

        if (!TryConsumeToken(TokenId.As)) { return false; }

        if (!ParseDataType(out var dataType)) { return false; }
        output.JoinedTable = dataType;

        if (GetLookAheadTokenKind() == TokenId.Using)
        {
            Advance();
            // USING must be followed by a string literal operand, not a general expression.
            if (!ParseStringLiteralOperand(out var usingLiteral)) { return false; }
            output.JoinCondition = usingLiteral;
        }

        if (!TryConsumeToken(TokenId.CloseParen)) { return false; }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a target via ParseQueryOptions, then an optional alias with optional AS, and after
    /// the alias at most one parenthesised column name.
    /// </summary>
    private bool ParseTableSourceAlias(out TripleOperandNode? output)
    {
        output = new TripleOperandNode(LookAheadToken.TextRange);
        if (!ParseQueryOptions(out var target)) { return false; }
        output.Target = target;

        // AheadIsAliasName decides whether an alias follows; when it does not, the node keeps only
        // Target and the method still succeeds.
        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As) { Advance(); }

            if (!ParseIdentifier(out var alias)) { return false; }
            output.First = alias;

            // Only a single identifier is accepted inside these parentheses; a comma after it
            // makes the close-paren check fail.
            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();
                if (!ParseIdentifier(out var column)) { return false; }
                output.Second = column;
                if (!TryConsumeToken(TokenId.CloseParen)) { return false; }
            }
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes a leading keyword, then a block, an optional AS and a mandatory alias; unlike the
    /// other alias parsers here, a missing alias fails the parse.
    /// </summary>
    private bool ParseTableAlias(out UnpivotClause2? output)
    {
        output = new UnpivotClause2(LookAheadToken.TextRange);
        Advance();
        if (!ParseBlock(out var block)) { return false; }
        output.Second = block;

        if (GetLookAheadTokenKind() == TokenId.As) { Advance(); }

        if (!ParseIdentifier(out var alias)) { return false; }
        output.Third = alias;

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses keyword ( multi-part name ), with exactly one name between the parentheses.
    /// </summary>
    private bool ParseParenthesizedList(out WrappedNode5? output)
    {
        output = new WrappedNode5(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) { return false; }

        if (!ParseMultiPartIdentifier(out var name)) { return false; }
        output.Inner7 = name;

        if (!TryConsumeToken(TokenId.CloseParen)) { return false; }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one SET item: either a method-call style expression on its own or column operator
    /// value, where operator is = or one of the compound assignments.
    /// </summary>
    private bool ParseUpdateSetItem(out UpdateSetItemNode? output)
    {
        var startToken = LookAheadToken;
        output = new UpdateSetItemNode(startToken.TextRange);
        // The expression-start test runs first, so input that both tests accept is parsed as a
        // method call and never reaches the operator form.
        if (AheadIsExpressionStart())
        {
            if (!ParseQueryOptions(out var methodCall)) { return false; }
            output.Target = methodCall;
            output.SetUpdateSetItemType(UpdateSetItemType.MethodCall);
        }
        else if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseMultiPartIdentifier(out var column)) { return false; }

            // The token after the column chooses the operator; for Total += 5 this records
            // AdditionAssignment, stores Total in Value and 5 in Expression. A column followed by
            // anything other than these nine operators fails.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Equality:
                    Advance();
                    output.SetAssignmentOperatorType(AssignmentOperatorType.Assignment);
                    break;
                case TokenId.AdditionAssignment:
                    Advance();
                    output.SetAssignmentOperatorType(AssignmentOperatorType.AdditionAssignment);
                    break;
                case TokenId.SubtractionAssignment:
                    Advance();
                    output.SetAssignmentOperatorType(AssignmentOperatorType.SubtractionAssignment);
                    break;
                case TokenId.MultiplicationAssignment:
                    Advance();
                    output.SetAssignmentOperatorType(AssignmentOperatorType.MultiplicationAssignment);
                    break;
                case TokenId.DivisionAssignment:
                    Advance();
                    output.SetAssignmentOperatorType(AssignmentOperatorType.DivisionAssignment);
                    break;
                case TokenId.ModuloAssignment:
                    Advance();
                    output.SetAssignmentOperatorType(AssignmentOperatorType.ModuloAssignment);
                    break;
                case TokenId.AndAssignment:
                    Advance();
                    output.SetAssignmentOperatorType(AssignmentOperatorType.AndAssignment);
                    break;
                case TokenId.XorAssignment:
                    Advance();
                    output.SetAssignmentOperatorType(AssignmentOperatorType.XorAssignment);
                    break;
                case TokenId.OrAssignment:
                    Advance();
                    output.SetAssignmentOperatorType(AssignmentOperatorType.OrAssignment);
                    break;
                default:
                    return false;
            }

            // ParseDefaultableExpression reads the right-hand side, so it decides which forms
            // besides plain expressions are allowed there.
            if (!ParseDefaultableExpression(out var expression)) { return false; }
            output.Expression = expression;
            output.SetUpdateSetItemType(UpdateSetItemType.Operator);
            output.Value = column;
        }
        else
        {
            return false;
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an UPDATE statement after consuming its keyword: optional TOP, a target, optional
    /// WITH hints, a required SET list, then optional FOR, OUTPUT, FROM, WHERE and OPTION clauses.
    /// </summary>
    private bool ParseUpdateStatement(out UpdateStatement2? output)
    {
        output = new UpdateStatement2(LookAheadToken.TextRange);
        Advance();

        // TOP is optional and must come before the target; its sub-parser starts at the TOP token
        // itself.
        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            if (!ParsePercentStatement(out var top)) { return false; }
            output.With = top;
        }

        // The target is either a limited rowset function, chosen by the token table, or a
        // multi-part name; anything else fails before SET is reached.
        if (RowsetFunctionTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseRowsetFunctionLimited(out var rowsetFunction)) { return false; }
            output.Top = rowsetFunction;
        }
        else if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseMultiPartIdentifier(out var target)) { return false; }
            output.Filter = target;
        }
        else
        {
            return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            if (!ParseTableHintList(out var tableHints)) { return false; }
            output.Output = tableHints;
        }

        if (!TryConsumeToken(TokenId.Set)) { return false; }

        // At least one SET item is required; each further item needs a preceding comma, and a
        // failed item aborts the whole statement.
        if (!ParseUpdateSetItem(out var firstItem)) { return false; }
        output.Hints.Add(firstItem);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseUpdateSetItem(out var item)) { return false; }
            output.Hints.Add(item);
        }

        // Each trailing clause is tested once, in the fixed order FOR, OUTPUT, FROM, WHERE,
        // OPTION; a clause written out of that order is not consumed here and stays on the cursor
        // for the caller.
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            if (!ParseForClause(out var forClause)) { return false; }
            output.Assignments = forClause;
        }

        if (GetLookAheadTokenKind() == TokenId.Output)
        {
            if (!ParseIntoClause(out var outputClause)) { return false; }
            output.OrderBy = outputClause;
        }

        if (GetLookAheadTokenKind() == TokenId.From)
        {
            if (!ParseTableHintClause(out var fromClause)) { return false; }
            output.Return = fromClause;
        }

        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            if (!ParseWhereClause(out var whereClause)) { return false; }
            output.Values = whereClause;
        }

        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            if (!ParseOptionClause(out Parser.TSQL.Base.Ast.OptionClause optionClause)) { return false; }
            output.QueryOption = optionClause;
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a keyword followed by STATISTICS, a multi-part target name, an optional list of
    /// statistic names and an optional WITH option list.
    /// </summary>
    private bool ParseInsertTableHints(out ContainerStatement? output)
    {
        output = new ContainerStatement(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Statistics)) { return false; }

        if (!ParseMultiPartIdentifier(out var targetName)) { return false; }
        output.TargetName = targetName;

        // The names may be one bare identifier or a parenthesised, comma-separated list; the bare
        // form takes exactly one name, since no comma loop follows it.
        if (GetLookAheadTokenKind() == TokenId.OpenParen || AheadIsIdentifier())
        {
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier(out var single)) { return false; }
                output.Parameters.Add(single);
            }
            else
            {
                Advance();
                if (!ParseIdentifier(out var first)) { return false; }
                output.Parameters.Add(first);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseIdentifier(out var next)) { return false; }
                    output.Parameters.Add(next);
                }

                if (!TryConsumeToken(TokenId.CloseParen)) { return false; }
            }
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!ParseStatistics(out var firstOption)) { return false; }
            output.Arguments.Add(firstOption);

            // After the first WITH option, further options are read while the token table accepts
            // the lookahead; a comma between options is consumed when present, so options
            // separated only by spaces also parse.
            while (StatisticsOptionTokens[(int)LookAheadToken.Id] != 0)
            {
                if (GetLookAheadTokenKind() == TokenId.Comma) { Advance(); }
                if (!ParseStatistics(out var nextOption)) { return false; }
                output.Arguments.Add(nextOption);
            }
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes one keyword and then reads a single identifier into Action.
    /// </summary>
    private bool ParseUnaryOperand(out TableActionStatement? output)
    {
        output = new TableActionStatement(LookAheadToken.TextRange);
        Advance();
        if (!ParseIdentifier(out var action)) { return false; }
        output.Action = action;

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses string-identifier . identifier ( expression list ), then an optional alias that may
    /// carry a parenthesised column list; an empty expression list is accepted only if
    /// ParseExpressionList accepts it.
    /// </summary>
    private bool ParseCorrelatedTable(out ColumnSetNode? output)
    {
        output = new ColumnSetNode(LookAheadToken.TextRange);
        if (!ParseStringIdentifier(out var primary)) { return false; }
        output.Primary = primary;

        if (!TryConsumeToken(TokenId.Dot)) { return false; }

        if (!ParseIdentifier(out var secondary)) { return false; }
        output.Secondary = secondary;

        if (!TryConsumeToken(TokenId.OpenParen)) { return false; }

        if (!ParseExpressionList(out System.Collections.Generic.List<SqlExpression> columns)) { return false; }
        output.ColumnItems.AddRange(columns);

        if (!TryConsumeToken(TokenId.CloseParen)) { return false; }

        // The alias is detected by AS or a bare identifier; when AS is present an identifier must
        // follow, and the column list, if opened, needs at least one name.
        if (GetLookAheadTokenKind() == TokenId.As || AheadIsIdentifier())
        {
            if (GetLookAheadTokenKind() == TokenId.As) { Advance(); }

            if (!ParseIdentifier(out var alias)) { return false; }
            output.Tertiary = alias;

            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();
                if (!ParseIdentifier(out var firstColumn)) { return false; }
                output.ConstraintItems.Add(firstColumn);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseIdentifier(out var nextColumn)) { return false; }
                    output.ConstraintItems.Add(nextColumn);
                }

                if (!TryConsumeToken(TokenId.CloseParen)) { return false; }
            }
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a string identifier and an optional alias; the alias test and the optional AS follow
    /// the same rule as in ParseTableSourceAlias.
    /// </summary>
    private bool ParseTableSource(out BinaryOperandNode? output)
    {
        output = new BinaryOperandNode(LookAheadToken.TextRange);
        if (!ParseStringIdentifier(out var source)) { return false; }
        output.LeftOperand = source;

        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As) { Advance(); }

            if (!ParseIdentifier(out var alias)) { return false; }
            output.RightOperand = alias;
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Maps one view option keyword (ENCRYPTION, SCHEMABINDING, VIEW_METADATA) to its attribute
    /// type; any other token fails without consuming input.
    /// </summary>
    private bool ParseViewOption(out ViewAttributeNode? output)
    {
        output = new ViewAttributeNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Encryption:
                Advance();
                output.SetAttributeType(ViewAttributeType.Encryption);
                break;
            case TokenId.Schemabinding:
                Advance();
                output.SetAttributeType(ViewAttributeType.SchemaBinding);
                break;
            case TokenId.View_Metadata:
                Advance();
                output.SetAttributeType(ViewAttributeType.ViewMetadata);
                break;
            default:
                return false;
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an optional WITH option, option, ... list; without WITH it consumes nothing and
    /// succeeds with no entries.
    /// </summary>
    private bool ParseViewOptions(out ExpressionList? output)
    {
        output = new ExpressionList(LookAheadToken.TextRange);
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!ParseViewOption(out var firstOption)) { return false; }
            output.Entries.Add(firstOption);

            // Options are comma-separated; a trailing comma makes ParseViewOption fail on the next
            // token, which fails the whole list.
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseViewOption(out var nextOption)) { return false; }
                output.Entries.Add(nextOption);
            }
        }

        // When WITH was absent, Token is still the token consumed before this call, so EndOffset
        // points at that token's end.
        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses WAITFOR after its keyword: DELAY expr into Target, TIME expr into Condition, or a
    /// parenthesised GET or RECEIVE statement with an optional TIMEOUT.
    /// </summary>
    private bool ParseWaitFor(out WaitForStatement? output)
    {
        output = new WaitForStatement(LookAheadToken.TextRange);
        Advance();
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Delay:
                Advance();
                output.SetWaitForType(WaitForType.Delay);
                if (!ParseOrExpression(out var delay)) { return false; }
                output.Target = delay;
                break;
            case TokenId.Time:
                Advance();
                output.SetWaitForType(WaitForType.Time);
                if (!ParseOrExpression(out var time)) { return false; }
                output.Condition = time;
                break;
            // Only the open parenthesis is consumed; GET and RECEIVE are left for
            // ParseGetConversationGroupStatement and ParseTopTargetClause, which start on those keywords.
            case TokenId.OpenParen:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Get:
                        if (!ParseGetConversationGroupStatement(out var getConversationGroup)) { return false; }
                        output.Delay = getConversationGroup;
                        output.SetWaitForType(WaitForType.GetConversationGroup);
                        break;
                    case TokenId.Receive:
                        if (!ParseTopTargetClause(out var receive)) { return false; }
                        output.Timeout = receive;
                        output.SetWaitForType(WaitForType.Receive);
                        break;
                    default:
                        return false;
                }

                if (!TryConsumeToken(TokenId.CloseParen)) { return false; }

                // TIMEOUT is allowed only after the parenthesised form, and only after a comma;
                // the timeout expression goes into Body.
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Timeout)) { return false; }
                    if (!ParseOrExpression(out var timeout)) { return false; }
                    output.Body = timeout;
                }
                break;
            default:
                return false;
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses WHERE after its keyword as either CURRENT OF [GLOBAL] cursor-name or a search
    /// condition expression.
    /// </summary>
    private bool ParseWhereClause(out WhereClause2? output)
    {
        output = new WhereClause2(LookAheadToken.TextRange);
        Advance();
        if (GetLookAheadTokenKind() == TokenId.Current)
        {
            Advance();
            output.SetWhereType(WhereType.CurrentOfCursor);
            if (!TryConsumeToken(TokenId.Of)) { return false; }

            // GLOBAL is optional and is recorded through SetIsExpression(true); the cursor name
            // that follows is required either way.
            if (GetLookAheadTokenKind() == TokenId.Global)
            {
                Advance();
                output.SetIsExpression(true);
            }

            if (!ParseIdentifier(out var cursorName)) { return false; }
            output.Extra = cursorName;
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            // The condition is parsed from the OR level, so a whole boolean expression with AND
            // and OR is read here.
            if (!ParseOrExpression(out var condition)) { return false; }
            output.Expression = condition;
            output.SetWhereType(WhereType.Expression);
        }
        else
        {
            return false;
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the loop keyword, reads a condition and then exactly one statement as the body;
    /// ParseStatement decides what counts as a statement, including any block.
    /// </summary>
    private bool ParseWhileStatement(out ConditionalStatement7? output)
    {
        output = new ConditionalStatement7(LookAheadToken.TextRange);
        Advance();
        if (!ParseOrExpression(out var condition)) { return false; }
        output.Condition = condition;

        if (!ParseStatement(out var statement)) { return false; }
        output.ThenStatement = statement;

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes a leading keyword (WINDOW), then reads one or more comma-separated named window
    /// definitions; a comma must be followed by another definition or the parse fails.
    /// </summary>
    private bool ParseVariableList(out EntryListNode2? output)
    {
        output = new EntryListNode2(LookAheadToken.TextRange);
        Advance();
        if (!ParseWindowDefinition(out var firstEntry)) { return false; }
        output.Entries.Add(firstEntry);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseWindowDefinition(out var nextEntry)) { return false; }
            output.Entries.Add(nextEntry);
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses BETWEEN bound AND bound after consuming the BETWEEN keyword; both bounds use
    /// ParseWindowFrameBound, so each may be a numeric offset, CURRENT ROW or UNBOUNDED.
    /// </summary>
    private bool ParseWindowFrameBetween(out TwoOperandNode? output)
    {
        output = new TwoOperandNode(LookAheadToken.TextRange);
        Advance();
        if (!ParseWindowFrameBound(out var lower)) { return false; }
        output.First = lower;

        if (!TryConsumeToken(TokenId.And)) { return false; }

        if (!ParseWindowFrameBound(out var upper)) { return false; }
        output.Second = upper;

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a single frame bound. With ROWS BETWEEN 2 PRECEDING AND CURRENT ROW, the lower call
    /// stores 2 in Offset with ValuePreceding and the upper call records CurrentRow.
    /// </summary>
    private bool ParseWindowFrameBound(out WindowFrameBound? output)
    {
        var startToken = LookAheadToken;
        output = new WindowFrameBound(startToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            // The integer is left on the cursor here so ParseNameLiteral consumes it; it must then
            // be followed by FOLLOWING or PRECEDING.
            case TokenId.IntegerLiteral:
                if (!ParseNameLiteral(out var offset)) { return false; }
                output.Offset = offset;
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Following:
                        Advance();
                        output.SetBoundType(WindowFrameBoundType.ValueFollowing);
                        break;
                    case TokenId.Preceding:
                        Advance();
                        output.SetBoundType(WindowFrameBoundType.ValuePreceding);
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Current:
                Advance();
                if (!TryConsumeToken(TokenId.Row)) { return false; }
                output.SetBoundType(WindowFrameBoundType.CurrentRow);
                break;
            // UNBOUNDED requires a direction keyword; UNBOUNDED alone fails.
            case TokenId.Unbounded:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Following:
                        Advance();
                        output.SetBoundType(WindowFrameBoundType.UnboundedFollowing);
                        break;
                    case TokenId.Preceding:
                        Advance();
                        output.SetBoundType(WindowFrameBoundType.UnboundedPreceding);
                        break;
                    default:
                        return false;
                }
                break;
            default:
                return false;
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Chooses between the short frame form and the BETWEEN form by looking at the first token, and
    /// stores the result in Start or End respectively.
    /// </summary>
    private bool ParseWindowFrame(out WindowFrameExtent? output)
    {
        output = new WindowFrameExtent(LookAheadToken.TextRange);
        // The token table picks the short form; its parser accepts only PRECEDING or CURRENT ROW
        // starts, so a short form beginning with FOLLOWING fails there.
        if (WindowFramePrecedingTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseWindowFramePreceding(out var preceding)) { return false; }
            output.Start = preceding;
            output.SetExtentType(WindowFrameExtentType.Preceding);
        }
        else if (GetLookAheadTokenKind() == TokenId.Between)
        {
            if (!ParseWindowFrameBetween(out var between)) { return false; }
            output.End = between;
            output.SetExtentType(WindowFrameExtentType.Between);
        }
        else
        {
            return false;
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses the short frame start: N PRECEDING, CURRENT ROW or UNBOUNDED PRECEDING, each with its
    /// own preceding type; FOLLOWING is never accepted here.
    /// </summary>
    private bool ParseWindowFramePreceding(out WindowFrameBoundNode? output)
    {
        var startToken = LookAheadToken;
        output = new WindowFrameBoundNode(startToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.IntegerLiteral:
                if (!ParseNameLiteral(out var bound)) { return false; }
                output.Bound = bound;
                if (!TryConsumeToken(TokenId.Preceding)) { return false; }
                output.SetWindowFrameType(WindowFramePrecedingType.Value);
                break;
            case TokenId.Current:
                Advance();
                if (!TryConsumeToken(TokenId.Row)) { return false; }
                output.SetWindowFrameType(WindowFramePrecedingType.CurrentRow);
                break;
            case TokenId.Unbounded:
                Advance();
                if (!TryConsumeToken(TokenId.Preceding)) { return false; }
                output.SetWindowFrameType(WindowFramePrecedingType.Unbounded);
                break;
            default:
                return false;
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes a leading keyword, then reads an optional XMLNAMESPACES declaration and any number
    /// of comma-separated key-value items.
    /// </summary>
    private bool ParseXmlNamespaces(out ListNode? output)
    {
        var startToken = LookAheadToken;
        output = new ListNode(startToken.TextRange);
        Advance();

        // If the first token is neither a namespace-start token nor an identifier, nothing more is
        // required and the trailing comma loop decides whether any items follow.
        if (XmlNamespaceStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (GetLookAheadTokenKind() == TokenId.Xmlnamespaces)
            {
                if (!ParseXmlNamespaceList(out var namespaces)) { return false; }
                output.Head = namespaces;

                // Only the first item after the namespace declaration is read here; the loop below
                // picks up the rest.
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseKeyValue(out var firstItem)) { return false; }
                    output.Items.Add(firstItem);
                }
            }
            else if (GetLookAheadTokenKind() is TokenId.LocalVar or TokenId.TempVar || AheadIsIdentifier())
            {
                if (!ParseKeyValue(out var item)) { return false; }
                output.Items.Add(item);
            }
            else
            {
                return false;
            }
        }

        // Items are added while commas continue, whichever branch ran above; a comma not followed
        // by a valid item fails the whole list.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseKeyValue(out var nextItem)) { return false; }
            output.Items.Add(nextItem);
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one availability-group option. Most take the form NAME = value, with the value checked
    /// against a fixed keyword set, a literal or an ON/OFF option, while BASIC, DISTRIBUTED and
    /// CONTAINED are bare keywords.
    /// </summary>
    private bool ParseAlwaysOnOption(out AlwaysOnOption? output)
    {
        output = new AlwaysOnOption(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Automated_Backup_Preference:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) { return false; }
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
                if (!TryConsumeToken(TokenId.Equality)) { return false; }
                // ParseNameLiteral reads the numeric value, as it does for the other numeric
                // options below; any value check is left to that parser.
                if (!ParseNameLiteral(out var failureConditionLevel)) { return false; }
                output.FailureConditionLevel = failureConditionLevel;
                break;
            case TokenId.Health_Check_Timeout:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) { return false; }
                if (!ParseNameLiteral(out var healthCheckTimeout)) { return false; }
                output.HealthCheckTimeout = healthCheckTimeout;
                break;
            case TokenId.Db_Failover:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) { return false; }
                if (!ParseOnOffOption(out var dbFailover)) { return false; }
                output.DbFailover = dbFailover;
                break;
            case TokenId.Dtc_Support:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) { return false; }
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
                // CONTAINED may be followed by REUSE_SYSTEM_DATABASES; the extra keyword is
                // consumed when present and is not required.
                if (GetLookAheadTokenKind() == TokenId.Reuse_System_Databases) { Advance(); }
                break;
            case TokenId.Required_Synchronized_Secondaries_To_Commit:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) { return false; }
                if (!ParseNameLiteral(out var requiredSecondaries)) { return false; }
                output.RequiredSynchronizedSecondaries = requiredSecondaries;
                break;
            case TokenId.Cluster_Type:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) { return false; }
                // The value after CLUSTER_TYPE = must be a token that the cluster-type table
                // accepts; it is consumed as a single token.
                if (ClusterTypeTokens[(int)LookAheadToken.Id] != 0)
                {
                    Advance();
                }
                else
                {
                    return false;
                }
                break;
            default:
                return false;
        }

        output.EndOffset = Token.EndOffset;
        return true;
    }
}
