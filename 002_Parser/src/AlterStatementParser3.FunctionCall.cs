/*
 * Parses pieces of T-SQL by reading tokens from the lookahead, building one syntax node per
 * routine and returning whether the input matched. Each routine follows the same pattern. It
 * creates the node at the lookahead token's range and consumes tokens with Advance or
 * TryConsumeToken. It hands nested pieces to other parse routines such as ParseBooleanExpression,
 * then closes the node's span with Token.EndOffset. On a false result the out value may be
 * partial, and nothing here restores tokens that were already consumed. ParseAssignmentExpression
 * calls itself for parenthesised lists, while ParseFunctionCallExpression only dispatches to
 * per-function routines.
 */
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    /// <summary>
    /// Maps one SET option keyword to its SetOnOffItemType; the ON or OFF value that follows is not
    /// read here. Each listed keyword is consumed and recorded. An unlisted keyword returns false
    /// without advancing, so the lookahead is unchanged for the caller. For example, lookahead
    /// NOCOUNT is consumed, the item type becomes NoCount, and the node ends at that keyword.
    /// </summary>
    private bool ParseSetOnOffOption(out SetOnOffOption option)
    {
        // Created before the switch so the out parameter is set even when the keyword is not
        // recognised; in that case its item type is never set.
        option = new SetOnOffOption(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
        case TokenId.Nocount:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.NoCount);
            break;
        }
        case TokenId.Noexec:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.NoExec);
            break;
        }
        case TokenId.Parseonly:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.ParseOnly);
            break;
        }
        case TokenId.Quoted_Identifier:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.QuotedIdentifier);
            break;
        }
        case TokenId.Ansi_Nulls:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.AnsiNulls);
            break;
        }
        case TokenId.Ansi_Padding:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.AnsiPadding);
            break;
        }
        case TokenId.Ansi_Warnings:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.AnsiWarnings);
            break;
        }
        case TokenId.Ansi_Defaults:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.AnsiDefaults);
            break;
        }
        case TokenId.Ansi_Null_Dflt_Off:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.AnsiNullDefaultOff);
            break;
        }
        case TokenId.Ansi_Null_Dflt_On:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.AnsiNullDefaultOn);
            break;
        }
        case TokenId.Concat_Null_Yields_Null:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.ConcatNullYieldsNull);
            break;
        }
        case TokenId.Cursor_Close_On_Commit:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.CursorCloseOnCommit);
            break;
        }
        case TokenId.Forceplan:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.ForcePlan);
            break;
        }
        case TokenId.Showplan_All:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.ShowPlanAll);
            break;
        }
        case TokenId.Showplan_Text:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.ShowPlanText);
            break;
        }
        case TokenId.Showplan_Xml:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.ShowPlanXml);
            break;
        }
        case TokenId.Implicit_Transactions:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.ImplicitTransactions);
            break;
        }
        case TokenId.Remote_Proc_Transactions:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.RemoteProcTransactions);
            break;
        }
        case TokenId.Arithabort:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.ArithAbort);
            break;
        }
        case TokenId.Arithignore:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.ArithIgnore);
            break;
        }
        case TokenId.Fmtonly:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.FmtOnly);
            break;
        }
        case TokenId.Xact_Abort:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.XactAbort);
            break;
        }
        case TokenId.Numeric_Roundabort:
        {
            Advance();
            option.SetItemType(SetOnOffItemType.NumericRoundAbort);
            break;
        }
        default:
        {
            return false;
        }
        }
        // Only the single keyword was consumed, so the span covers just that token.
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword without checking which one it is, so the caller must already
    /// have matched it. The string literal is optional: with none, the statement spans only the
    /// keyword and the call still succeeds. After a literal, WITH must be followed by STATUSONLY,
    /// which sets the enabled flag; WITH followed by anything else fails.
    /// </summary>
    private bool ParseSetUserStatement(out StatementWithChild statement)
    {
        statement = new StatementWithChild(LookAheadToken.TextRange);
        Advance();
        if (GetLookAheadTokenKind() == TokenId.StringLiteral)
        {
            if (!ParseStringLiteral(out var literal))
            {
                return false;
            }
            statement.Body = literal;
            // WITH is only looked for after a literal, so a keyword directly followed by WITH is
            // left to the caller.
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                Advance();
                if (!TryConsumeToken(TokenId.Statusonly))
                {
                    return false;
                }
                statement.SetEnabledFlag(true);
            }
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same shape as ParseSetUserStatement without the literal: keyword, then optional WITH
    /// NOWAIT. NOWAIT is required after WITH but is not recorded, so the resulting statement
    /// carries only its span.
    /// </summary>
    private bool ParseShutdownStatement(out NoOpStatement statement)
    {
        statement = new NoOpStatement(LookAheadToken.TextRange);
        Advance();
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Nowait))
            {
                return false;
            }
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads at most one prefix +, - or ~ and then an operand from ParseTokenValue. For -5,
    /// startOffset sits at '-', Negative is chosen and 5 is parsed. The result is a
    /// UnaryExpression3 with 5 as Operand, spanning from '-' to the end of 5. Without a prefix, the
    /// operand node is returned unwrapped.
    /// </summary>
    private bool ParseUnaryExpression(out SqlExpression expression)
    {
        expression = null;
        // Invalid doubles as the marker for no operator seen, which later decides whether the
        // operand gets wrapped.
        UnaryOperatorType unaryOperatorType = UnaryOperatorType.Invalid;
        // Captured before anything is consumed so the unary node's range can begin at the
        // operator.
        int startOffset = LookAheadToken.StartOffset;
        // The table indexed by token id prefilters tokens that may start a unary operator; a token
        // flagged there but not matched by the switch fails the parse.
        if (UnaryOperatorStartSet[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
            case TokenId.Addition:
            {
                Advance();
                unaryOperatorType = UnaryOperatorType.Positive;
                break;
            }
            case TokenId.Subtraction:
            {
                Advance();
                unaryOperatorType = UnaryOperatorType.Negative;
                break;
            }
            case TokenId.BitwiseNot:
            {
                Advance();
                unaryOperatorType = UnaryOperatorType.BitwiseNot;
                break;
            }
            default:
            {
                return false;
            }
            }
        }
        // Only one prefix is consumed above; any further token, including another operator, goes
        // straight to ParseTokenValue.
        if (!ParseTokenValue(out var value))
        {
            return false;
        }
        expression = value;
        if (unaryOperatorType != UnaryOperatorType.Invalid)
        {
            UnaryExpression3 unary = new UnaryExpression3(RangeFrom(startOffset));
            unary.Operand = expression;
            unary.SetOperatorType(unaryOperatorType);
            expression = unary;
        }
        // Set on whichever node is returned, so a wrapped expression ends where its operand ends.
        expression.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same steps as ParseUnaryExpression, except the operand must be accepted by
    /// ParseNumericLiteral, so a prefix is only allowed in front of what that routine parses.
    /// </summary>
    private bool ParseUnaryOperand2(out SqlExpression expression)
    {
        expression = null;
        UnaryOperatorType unaryOperatorType = UnaryOperatorType.Invalid;
        int startOffset = LookAheadToken.StartOffset;
        if (UnaryOperatorStartSet[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
            case TokenId.Addition:
            {
                Advance();
                unaryOperatorType = UnaryOperatorType.Positive;
                break;
            }
            case TokenId.Subtraction:
            {
                Advance();
                unaryOperatorType = UnaryOperatorType.Negative;
                break;
            }
            case TokenId.BitwiseNot:
            {
                Advance();
                unaryOperatorType = UnaryOperatorType.BitwiseNot;
                break;
            }
            default:
            {
                return false;
            }
            }
        }
        if (!ParseNumericLiteral(out var value))
        {
            return false;
        }
        expression = value;
        if (unaryOperatorType != UnaryOperatorType.Invalid)
        {
            UnaryExpression3 unary = new UnaryExpression3(RangeFrom(startOffset));
            unary.Operand = expression;
            unary.SetOperatorType(unaryOperatorType);
            expression = unary;
        }
        expression.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses CASE input WHEN v THEN r, then further WHEN pairs, an optional ELSE and END,
    /// consuming CASE without checking it. At least one WHEN/THEN pair is required. WhenExpressions
    /// and ThenExpressions grow together, so index i of each comes from the same pair. For CASE x
    /// WHEN 1 THEN 'a' WHEN 2 THEN 'b' ELSE 'c' END, the node holds x, When [1, 2], Then ['a', 'b']
    /// and 'c'.
    /// </summary>
    private bool ParseSimpleCaseExpression(out CaseExpression2 caseExpression)
    {
        caseExpression = new CaseExpression2(LookAheadToken.TextRange);
        Advance();
        if (!ParseBooleanExpression(out var input))
        {
            return false;
        }
        // The input expression after CASE is stored in ElseExpression, so code reading this node
        // finds it there.
        caseExpression.ElseExpression = input;
        if (!TryConsumeToken(TokenId.When))
        {
            return false;
        }
        if (!ParseBooleanExpression(out var firstWhen))
        {
            return false;
        }
        caseExpression.WhenExpressions.Add(firstWhen);
        if (!TryConsumeToken(TokenId.Then))
        {
            return false;
        }
        if (!ParseBooleanExpression(out var firstThen))
        {
            return false;
        }
        caseExpression.ThenExpressions.Add(firstThen);
        // Further pairs are read while WHEN follows; a WHEN without its THEN and result fails the
        // whole expression.
        while (GetLookAheadTokenKind() == TokenId.When)
        {
            Advance();
            if (!ParseBooleanExpression(out var when))
            {
                return false;
            }
            caseExpression.WhenExpressions.Add(when);
            if (!TryConsumeToken(TokenId.Then))
            {
                return false;
            }
            if (!ParseBooleanExpression(out var then))
            {
                return false;
            }
            caseExpression.ThenExpressions.Add(then);
        }
        if (GetLookAheadTokenKind() == TokenId.Else)
        {
            Advance();
            if (!ParseBooleanExpression(out var elseValue))
            {
                return false;
            }
            // The ELSE result is stored in OperandExpression; without ELSE, that property keeps
            // whatever the constructor gave it.
            caseExpression.OperandExpression = elseValue;
        }
        // END is mandatory, so a missing END fails even after every pair parsed.
        if (!TryConsumeToken(TokenId.End))
        {
            return false;
        }
        caseExpression.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one rebuild option of the form NAME = value and records which option it was through
    /// SetSinglePartitionOption before reading the value. Every branch requires '='. An
    /// unrecognised name returns false with nothing consumed. A failure after the name leaves the
    /// name, and any tokens after it, consumed.
    /// </summary>
    private bool ParseIndexRebuildOption(out PartitionRebuildOptions options)
    {
        options = new PartitionRebuildOptions(LookAheadToken.TextRange);
        TokenId tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
        case TokenId.Sort_In_Tempdb:
        {
            Advance();
            options.SetSinglePartitionOption(SinglePartitionRebuildOptionType.SortInTempdb);
            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }
            if (!ParseOnOffOption(out var sortInTempDb))
            {
                return false;
            }
            // The SORT_IN_TEMPDB value is kept in WaitAtLowPriority. Each branch below fixes which
            // property holds its option's value, so readers of the node must use the same mapping.
            options.WaitAtLowPriority = sortInTempDb;
            break;
        }
        case TokenId.Online:
        {
            Advance();
            options.SetSinglePartitionOption(SinglePartitionRebuildOptionType.Online);
            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }
            // ONLINE accepts OFF, ON, or ON followed by a parenthesised clause; any other token
            // fails.
            switch (GetLookAheadTokenKind())
            {
            case TokenId.Off:
            {
                Advance();
                break;
            }
            case TokenId.On:
            {
                Advance();
                // Plain ON ends the option here; only an opening parenthesis leads into the nested
                // clause.
                if (GetLookAheadTokenKind() != TokenId.OpenParen)
                {
                    break;
                }
                Advance();
                if (!ParseAbortAfterWait(out var abortAfterWait))
                {
                    return false;
                }
                // The clause from ParseAbortAfterWait is stored in DataCompression and must be
                // closed by ')'.
                options.DataCompression = abortAfterWait;
                if (!TryConsumeToken(TokenId.CloseParen))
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
            break;
        }
        case TokenId.Resumable:
        {
            Advance();
            options.SetSinglePartitionOption(SinglePartitionRebuildOptionType.Resumable);
            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }
            if (!ParseOnOffOption(out var resumable))
            {
                return false;
            }
            // The RESUMABLE ON or OFF value is stored in MaxDop.
            options.MaxDop = resumable;
            break;
        }
        case TokenId.Max_Duration:
        {
            Advance();
            options.SetSinglePartitionOption(SinglePartitionRebuildOptionType.MaxDuration);
            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }
            if (!ParseBooleanExpression(out var maxDuration))
            {
                return false;
            }
            // The duration can be any expression and is stored in PartitionNumber. A trailing
            // MINUTES is consumed if present but not recorded, so MAX_DURATION = 5 and
            // MAX_DURATION = 5 MINUTES give the same node apart from its end offset.
            options.PartitionNumber = maxDuration;
            if (GetLookAheadTokenKind() == TokenId.Minutes)
            {
                Advance();
            }
            break;
        }
        case TokenId.Maxdop:
        {
            Advance();
            options.SetSinglePartitionOption(SinglePartitionRebuildOptionType.Maxdop);
            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }
            if (!ParseTokenValue(out var maxDop))
            {
                return false;
            }
            // The MAXDOP value comes from ParseTokenValue and is stored in SortInTempDb.
            options.SortInTempDb = maxDop;
            break;
        }
        case TokenId.Data_Compression:
        {
            Advance();
            options.SetSinglePartitionOption(SinglePartitionRebuildOptionType.DataCompression);
            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }
            tokenId = GetLookAheadTokenKind();
            // Only the five listed compression names are accepted and recorded through
            // SetCompressionType; any other token fails after DATA_COMPRESSION = has already been
            // consumed.
            switch (tokenId)
            {
            case TokenId.None:
            {
                Advance();
                options.SetCompressionType(DataCompressionType.None);
                break;
            }
            case TokenId.Row:
            {
                Advance();
                options.SetCompressionType(DataCompressionType.Row);
                break;
            }
            case TokenId.Page:
            {
                Advance();
                options.SetCompressionType(DataCompressionType.Page);
                break;
            }
            case TokenId.Columnstore:
            {
                Advance();
                options.SetCompressionType(DataCompressionType.Columnstore);
                break;
            }
            case TokenId.Columnstore_Archive:
            {
                Advance();
                options.SetCompressionType(DataCompressionType.ColumnstoreArchive);
                break;
            }
            default:
            {
                return false;
            }
            }
            break;
        }
        case TokenId.Xml_Compression:
        {
            Advance();
            options.SetSinglePartitionOption(SinglePartitionRebuildOptionType.XmlCompression);
            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }
            if (!ParseOnOffOption(out var xmlCompression))
            {
                return false;
            }
            // The XML_COMPRESSION ON or OFF value is stored in Resumable.
            options.Resumable = xmlCompression;
            break;
        }
        default:
        {
            return false;
        }
        }
        options.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a size as an expression followed by an optional KB, MB or GB unit. For 10 MB, the
    /// expression 10 goes in SizeExpression and the type becomes MB. For 10 alone, the type is
    /// never set and the call still succeeds.
    /// </summary>
    private bool ParseSizeSpecification(out SizeSpecNode sizeSpec)
    {
        sizeSpec = new SizeSpecNode(LookAheadToken.TextRange);
        if (!ParseBooleanExpression(out var size))
        {
            return false;
        }
        sizeSpec.SizeExpression = size;
        // SizeUnitStartSet decides whether a unit follows; a token it flags that is not KB, MB or
        // GB fails the whole specification.
        if (SizeUnitStartSet[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
            case TokenId.Kb:
            {
                Advance();
                sizeSpec.SetSizeSpecType(SizeSpecType.KB);
                break;
            }
            case TokenId.Mb:
            {
                Advance();
                sizeSpec.SetSizeSpecType(SizeSpecType.MB);
                break;
            }
            case TokenId.Gb:
            {
                Advance();
                sizeSpec.SetSizeSpecType(SizeSpecType.GB);
                break;
            }
            default:
            {
                return false;
            }
            }
        }
        sizeSpec.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Maps a single unit keyword to SizeUnit without building a node or touching offsets, and
    /// unlike ParseSizeSpecification it also accepts TB. On any other token nothing is consumed,
    /// unit stays Invalid and the result is false.
    /// </summary>
    private bool ParseSizeUnit(out SizeUnit unit)
    {
        unit = SizeUnit.Invalid;
        switch (GetLookAheadTokenKind())
        {
        case TokenId.Kb:
        {
            Advance();
            unit = SizeUnit.kB;
            break;
        }
        case TokenId.Mb:
        {
            Advance();
            unit = SizeUnit.MB;
            break;
        }
        case TokenId.Gb:
        {
            Advance();
            unit = SizeUnit.GB;
            break;
        }
        case TokenId.Tb:
        {
            Advance();
            unit = SizeUnit.TB;
            break;
        }
        default:
        {
            return false;
        }
        }
        return true;
    }

    /// <summary>
    /// Parses a bare name, name = expression, name = (list) or a bare expression, calling itself
    /// for each list element so lists nest to any depth. For a = (b = 1, c = (d = 2)), the outer
    /// node has Head a and two Children, and the second child has Head c with one child d = 2. A
    /// name with no '=' yields a node with only Head set, and whatever follows it is left to the
    /// caller.
    /// </summary>
    private bool ParseAssignmentExpression(out TreeNode node)
    {
        node = new TreeNode(LookAheadToken.TextRange);
        // Identifiers are tried first, so a leading identifier is always read as a name and never
        // as the start of an expression.
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier2(out var name))
            {
                return false;
            }
            node.Head = name;
            if (GetLookAheadTokenKind() == TokenId.Equality)
            {
                Advance();
                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                {
                    Advance();
                    // The first element is parsed unconditionally and later ones only after
                    // commas, so Children keeps source order.
                    if (!ParseAssignmentExpression(out var firstChild))
                    {
                        return false;
                    }
                    node.Children.Add(firstChild);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseAssignmentExpression(out var child))
                        {
                            return false;
                        }
                        node.Children.Add(child);
                    }
                    // The list must close with ')', otherwise the node fails after its children
                    // have been parsed.
                    if (!TryConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                }
                else
                {
                    // Checks that the lookahead can start an expression before
                    // ParseBooleanExpression runs; if neither the table nor any of the predicates
                    // accepts it, the call fails without consuming the token after '='.
                    if (ExpressionStartSet[(int)LookAheadToken.Id] == 0 && !AheadIsIdentifier() && !AheadIsTableFunctionCall() && !AheadIsExpressionStart() && !AheadIsStatementKeyword() && !AheadIsRankingFunctionCall())
                    {
                        return false;
                    }
                    if (!ParseBooleanExpression(out var value))
                    {
                        return false;
                    }
                    // A scalar value goes in Tail and a list goes in Children, and the branches
                    // are exclusive, so this routine never fills both.
                    node.Tail = value;
                }
            }
        }
        else
        {
            // Same guard as in the '=' branch, applied to an element that does not begin with an
            // identifier, such as the 1 in a = (1), which then has only Tail set.
            if (ExpressionStartSet[(int)LookAheadToken.Id] == 0 && !AheadIsIdentifier() && !AheadIsTableFunctionCall() && !AheadIsExpressionStart() && !AheadIsStatementKeyword() && !AheadIsRankingFunctionCall())
            {
                return false;
            }
            if (!ParseBooleanExpression(out var value))
            {
                return false;
            }
            node.Tail = value;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Chooses a parse routine from the lookahead keyword and returns the node it builds. The
    /// keyword is left for that routine to consume, except EXISTS, which is parsed inline. On any
    /// false result function is still null, and an unknown keyword consumes nothing.
    /// </summary>
    private bool ParseFunctionCallExpression(out TypedNodeBase function)
    {
        function = null;
        // Kept for the EXISTS node, whose range must begin at the EXISTS keyword.
        int startOffset = LookAheadToken.StartOffset;
        switch (GetLookAheadTokenKind())
        {
        case TokenId.Cast:
        {
            // Each case pairs a keyword with the routine that parses it; for CAST that routine is
            // ParseTableOption.
            if (!ParseCastExpression(out TypedPairNode cast))
            {
                return false;
            }
            function = cast;
            break;
        }
        case TokenId.Contains:
        {
            if (!ParseContainsClause(out var contains))
            {
                return false;
            }
            function = contains;
            break;
        }
        case TokenId.Freetext:
        {
            if (!ParseFreeTextFunction(out var freeText))
            {
                return false;
            }
            function = freeText;
            break;
        }
        case TokenId.Containstable:
        {
            if (!ParseContainsTableFunction(out var containsTable))
            {
                return false;
            }
            function = containsTable;
            break;
        }
        case TokenId.Freetexttable:
        {
            if (!ParseFreeTextTableFunction(out var freeTextTable))
            {
                return false;
            }
            function = freeTextTable;
            break;
        }
        case TokenId.Convert:
        {
            if (!ParseConvertFunction(out var convert))
            {
                return false;
            }
            function = convert;
            break;
        }
        case TokenId.Parse:
        {
            if (!ParseParseFunction(out var parse))
            {
                return false;
            }
            function = parse;
            break;
        }
        case TokenId.Try_Cast:
        {
            if (!ParseTryCastFunction(out var tryCast))
            {
                return false;
            }
            function = tryCast;
            break;
        }
        case TokenId.Try_Convert:
        {
            if (!ParseTryConvertFunction(out var tryConvert))
            {
                return false;
            }
            function = tryConvert;
            break;
        }
        case TokenId.Try_Parse:
        {
            if (!ParseTryParseFunction(out var tryParse))
            {
                return false;
            }
            function = tryParse;
            break;
        }
        case TokenId.Left:
        {
            if (!ParseLeftFunction(out var left))
            {
                return false;
            }
            function = left;
            break;
        }
        case TokenId.Right:
        {
            if (!ParseRightFunction(out var right))
            {
                return false;
            }
            function = right;
            break;
        }
        case TokenId.Identity:
        {
            if (!ParseFunctionArgumentPair(out var identity))
            {
                return false;
            }
            function = identity;
            break;
        }
        case TokenId.Charindex:
        {
            if (!ParseCharIndexFunction(out var charIndex))
            {
                return false;
            }
            function = charIndex;
            break;
        }
        case TokenId.Update:
        {
            if (!ParseUpdateFunction(out var update))
            {
                return false;
            }
            function = update;
            break;
        }
        default:
        {
            // Keywords missing from the first switch go through three checks in order: the two
            // PERCENTILE forms, the two APPROX_PERCENTILE forms, then a switch of single keywords.
            // Each grouped pair shares one routine, which receives the keyword still unconsumed.
            TokenId tokenId = GetLookAheadTokenKind();
            bool flag;
            switch (tokenId)
            {
            case TokenId.Percentile_Cont:
            case TokenId.Percentile_Disc:
            {
                flag = true;
                break;
            }
            default:
            {
                flag = false;
                break;
            }
            }
            if (flag)
            {
                if (!ParsePercentileFunction(out var percentile))
                {
                    return false;
                }
                function = percentile;
                // This break leaves the outer default case, so the later checks are skipped once a
                // percentile function has parsed.
                break;
            }
            tokenId = GetLookAheadTokenKind();
            switch (tokenId)
            {
            case TokenId.Approx_Percentile_Cont:
            case TokenId.Approx_Percentile_Disc:
            {
                flag = true;
                break;
            }
            default:
            {
                flag = false;
                break;
            }
            }
            if (flag)
            {
                if (!ParseApproxPercentileFunction(out var approxPercentile))
                {
                    return false;
                }
                function = approxPercentile;
                break;
            }
            // Reached only when neither grouped check matched; the default below fails without
            // consuming the keyword.
            switch (GetLookAheadTokenKind())
            {
            case TokenId.Row_Number:
            {
                if (!ParseRowNumberCall(out var rowNumber))
                {
                    return false;
                }
                function = rowNumber;
                break;
            }
            case TokenId.Rank:
            {
                if (!ParseRankCall(out var rank))
                {
                    return false;
                }
                function = rank;
                break;
            }
            case TokenId.Dense_Rank:
            {
                if (!ParseDenseRankCall(out var denseRank))
                {
                    return false;
                }
                function = denseRank;
                break;
            }
            case TokenId.Ntile:
            {
                if (!ParseNtileFunction(out var ntile))
                {
                    return false;
                }
                function = ntile;
                break;
            }
            case TokenId.Cume_Dist:
            {
                if (!ParseCumeDistFunction(out var cumeDist))
                {
                    return false;
                }
                function = cumeDist;
                break;
            }
            case TokenId.First_Value:
            {
                if (!ParseFirstValueFunction(out var firstValue))
                {
                    return false;
                }
                function = firstValue;
                break;
            }
            case TokenId.Lag:
            {
                if (!ParseLagFunction(out var lag))
                {
                    return false;
                }
                function = lag;
                break;
            }
            case TokenId.Last_Value:
            {
                if (!ParseLastValueFunction(out var lastValue))
                {
                    return false;
                }
                function = lastValue;
                break;
            }
            case TokenId.Lead:
            {
                if (!ParseLeadFunction(out var lead))
                {
                    return false;
                }
                function = lead;
                break;
            }
            case TokenId.Percent_Rank:
            {
                if (!ParsePercentRankFunction(out var percentRank))
                {
                    return false;
                }
                function = percentRank;
                break;
            }
            case TokenId.String_Agg:
            {
                if (!ParseStringAggFunction(out var stringAgg))
                {
                    return false;
                }
                function = stringAgg;
                break;
            }
            case TokenId.Trim:
            {
                if (!ParseTrimFunction(out var trim))
                {
                    return false;
                }
                function = trim;
                break;
            }
            case TokenId.Exists:
            {
                // EXISTS ( query ) is the only form built here: the keyword and both parentheses
                // are consumed directly, and the query comes from ParseQueryExpression.
                Advance();
                if (!TryConsumeToken(TokenId.OpenParen))
                {
                    return false;
                }
                if (!ParseQueryExpressionClauses(out var query))
                {
                    return false;
                }
                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
                // The wrapper's range runs from the EXISTS keyword to the closing parenthesis.
                function = new WrappedNode2(new global::Parser.Base.TextRange(startOffset, Token.EndOffset))
                {
                    Inner2 = query
                };
                break;
            }
            case TokenId.Next:
            {
                if (!ParseNextValueFor(out var next))
                {
                    return false;
                }
                function = next;
                break;
            }
            case TokenId.DollarPartition:
            {
                if (!ParsePartitionFunctionCall(out var partition))
                {
                    return false;
                }
                function = partition;
                break;
            }
            case TokenId.Isjson:
            {
                if (!ParseIsJsonFunction(out var isJson))
                {
                    return false;
                }
                function = isJson;
                break;
            }
            case TokenId.Json_Object:
            {
                if (!ParseJsonObjectFunction(out var jsonObject))
                {
                    return false;
                }
                function = jsonObject;
                break;
            }
            default:
            {
                return false;
            }
            }
            break;
        }
        }
        // Every success path has assigned function by this point, so this relies on each called
        // routine giving back a node whenever it reports success.
        function.EndOffset = Token.EndOffset;
        return true;
    }
}
