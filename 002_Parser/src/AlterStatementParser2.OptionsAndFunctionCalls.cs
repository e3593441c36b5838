/*
 * Recursive-descent helpers of one parser class that turn T-SQL option clauses, CASE expressions,
 * signed literals, size specs and built-in function calls into tree nodes. Each Try method creates
 * its node at the lookahead token's range, consumes tokens with Advance or TryConsumeToken, fills
 * the node, and then sets EndOffset from Token, the last consumed token. All methods share the
 * parser's token cursor. A false return stops at once with no rewind, so tokens already consumed
 * stay consumed and the out value may be partly filled. Callers must check the result before using
 * the node.
 */
using Parser.TSQL.Base;
using System;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// Parse on-or-off option:
    ///     nocount | noexec | parseonly | quoted_identifier | ansi_nulls | ansi_padding
    ///     ansi_warnings | ansi_defaults | ansi_null_dflt_off | ansi_null_dflt_on
    ///     concat_null_yields_null | cursor_close_on_commit | forceplan | showplan_all | showplan_text | showplan_xml
    ///     implicit_transactions | remote_proc_transactions | arithabort | arithignore | fmtonly | xact_abort | numeric_roundabort
    /// </summary>
    private bool TryParseSetOption(out SetOnOffOption item)
    {
        // The node is created before any token is consumed, so its start is the option keyword's
        // start. On an unknown keyword the default branch returns false with nothing consumed,
        // which lets a caller try other alternatives at the same position.
        item = new SetOnOffOption(LookAheadToken.TextRange);

        // Each case consumes exactly one keyword token and records its type. The ON or OFF value
        // that follows is not read here, so the caller must parse it after this method returns
        // true.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Nocount:
                Advance();  // Nocount
                item.SetItemType(SetOnOffItemType.NoCount);
                break;
            case TokenId.Noexec:
                Advance();  // NoExec
                item.SetItemType(SetOnOffItemType.NoExec);
                break;
            case TokenId.Parseonly:
                Advance();  // ParseOnly
                item.SetItemType(SetOnOffItemType.ParseOnly);
                break;
            case TokenId.Quoted_Identifier:
                Advance();  // QuotedIdentifier
                item.SetItemType(SetOnOffItemType.QuotedIdentifier);
                break;
            case TokenId.Ansi_Nulls:
                Advance();  // AnsiNulls
                item.SetItemType(SetOnOffItemType.AnsiNulls);
                break;
            case TokenId.Ansi_Padding:
                Advance();  // AnsiPadding
                item.SetItemType(SetOnOffItemType.AnsiPadding);
                break;
            case TokenId.Ansi_Warnings:
                Advance();  // AnsiWarnings
                item.SetItemType(SetOnOffItemType.AnsiWarnings);
                break;
            case TokenId.Ansi_Defaults:
                Advance();  // AnsiDefaults
                item.SetItemType(SetOnOffItemType.AnsiDefaults);
                break;
            case TokenId.Ansi_Null_Dflt_Off:
                Advance();  // AnsiNullDefaultOff
                item.SetItemType(SetOnOffItemType.AnsiNullDefaultOff);
                break;
            case TokenId.Ansi_Null_Dflt_On:
                Advance();  // AnsiNullDefaultOn
                item.SetItemType(SetOnOffItemType.AnsiNullDefaultOn);
                break;
            case TokenId.Concat_Null_Yields_Null:
                Advance();  // ConcatNullYieldsNull
                item.SetItemType(SetOnOffItemType.ConcatNullYieldsNull);
                break;
            case TokenId.Cursor_Close_On_Commit:
                Advance();  // CursorCloseOnCommit
                item.SetItemType(SetOnOffItemType.CursorCloseOnCommit);
                break;
            case TokenId.Forceplan:
                Advance();  // Forceplan
                item.SetItemType(SetOnOffItemType.ForcePlan);
                break;
            case TokenId.Showplan_All:
                Advance();  // ShowPlanAll;
                item.SetItemType(SetOnOffItemType.ShowPlanAll);
                break;
            case TokenId.Showplan_Text:
                Advance();  // ShowPlanText;
                item.SetItemType(SetOnOffItemType.ShowPlanText);
                break;
            case TokenId.Showplan_Xml:
                Advance();  // ShowPlanXml;
                item.SetItemType(SetOnOffItemType.ShowPlanXml);
                break;
            case TokenId.Implicit_Transactions:
                Advance();  // ImplicitTransactions;
                item.SetItemType(SetOnOffItemType.ImplicitTransactions);
                break;
            case TokenId.Remote_Proc_Transactions:
                Advance();  // RemoteProcTransactions;
                item.SetItemType(SetOnOffItemType.RemoteProcTransactions);
                break;
            case TokenId.Arithabort:
                Advance();  // ArithAbort;
                item.SetItemType(SetOnOffItemType.ArithAbort);
                break;
            case TokenId.Arithignore:
                Advance();  // ArithIgnore
                item.SetItemType(SetOnOffItemType.ArithIgnore);
                break;
            case TokenId.Fmtonly:
                Advance();  // FmtOnly;
                item.SetItemType(SetOnOffItemType.FmtOnly);
                break;
            case TokenId.Xact_Abort:
                Advance();  // XactAbort;
                item.SetItemType(SetOnOffItemType.XactAbort);
                break;
            case TokenId.Numeric_Roundabort:
                Advance();  // NumericRoundAbort;
                item.SetItemType(SetOnOffItemType.NumericRoundAbort);
                break;
            default:
                return false;
        }

        // Token is the keyword just consumed, so the range covers only the option name. For
        // example, in "NOCOUNT ON" the range covers NOCOUNT and not ON.
        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse option keyword with an optional quoted value:
    ///     keyword [ 'string' [ WITH OFFSETS ] ]
    /// </summary>
    private bool TryParseLiteralOption(out StatementWithChild item)
    {
        // The range starts at the option keyword, which is still the lookahead token at this
        // point.
        item = new StatementWithChild(LookAheadToken.TextRange);

        // The keyword is consumed without checking its kind. The caller must already have
        // confirmed that the lookahead is the option keyword.
        Advance();  // option keyword

        // The quoted value is optional. If the next token is not a string literal, the result is
        // the bare keyword with Body left unset.
        if (GetLookAheadTokenKind() == TokenId.StringLiteral)
        {
            QuotedStringLiteral literal;
            if (!ParseStringLiteralOperand(out literal))
                return false;
            item.Body = literal;

            // WITH is only looked for after a string value. If WITH is not followed by OFFSETS,
            // the method returns false after WITH has already been consumed.
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                Advance();  // WITH
                if (!TryConsumeToken(TokenId.Offsets))
                    return false;
                // The flag is set only when WITH OFFSETS is present and otherwise keeps the node's
                // default.
                item.SetEnabledFlag(true);
            }
        }
  
        // The end is the last token read: OFFSETS, the string, or the keyword itself, depending on
        // how much of the clause was present.
        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse option keyword with an optional WITH clause:
    ///     keyword [ WITH OVERRIDE ]
    /// </summary>
    private bool TryParseWithOption(out NoOpStatement statement)
    {
        // Only a text range is recorded. The node stores no field saying whether WITH OVERRIDE
        // appeared; only its range grows to include it.
        statement = new NoOpStatement(LookAheadToken.TextRange);

        // The keyword is consumed unchecked, so the caller must have matched the option keyword
        // first.
        Advance();  // option keyword

        // The WITH clause is optional, but once WITH is consumed OVERRIDE must follow, or the
        // method returns false with WITH already consumed.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();  // WITH
            if (!TryConsumeToken(TokenId.Override))
                return false;
        }

        // For "keyword WITH OVERRIDE" the range ends at OVERRIDE; for the bare keyword it ends at
        // the keyword.
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse optionally signed number:
    ///     [ + | - | ~ ] number
    /// </summary>
    private bool TryParseSignedPrimary(out SqlExpression expr)
    {
        expr = null;
        // The start offset is captured before any sign is consumed, so a wrapping unary node's
        // range begins at the sign and not at the number.
        int offset = LookAheadToken.StartOffset;
        // Invalid marks "no sign seen" and decides later whether the operand gets wrapped.
        UnaryOperatorType operatorType = UnaryOperatorType.Invalid;

        // UnaryOperatorTokens is a table indexed by token id, where a nonzero entry marks a
        // unary-operator token. Only +, - and ~ are handled. Any other flagged token fails in the
        // default branch with nothing consumed.
        if (UnaryOperatorTokens[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Addition:
                    Advance();  // +
                    operatorType = UnaryOperatorType.Positive;
                    break;
                case TokenId.Subtraction:
                    Advance();  // -
                    operatorType = UnaryOperatorType.Negative;
                    break;
                case TokenId.BitwiseNot:
                    Advance();  // ~
                    operatorType = UnaryOperatorType.BitwiseNot;
                    break;
                default:
                    return false;
            }
        }

        // The operand is read by ParseNameLiteral whether or not a sign came before it. A failure
        // after a sign leaves the sign consumed.
        if (!ParseNameLiteral(out var number))
            return false;
        expr = number;

        // The operand is wrapped only when a sign was consumed. For example, "-5" becomes a
        // UnaryExpression3 of type Negative whose Operand is the literal 5 and whose range spans
        // from '-' to '5'. A plain "5" is returned as the bare literal.
        if (operatorType != UnaryOperatorType.Invalid)
        {
            var unary = new UnaryExpression3(RangeFrom(offset)) { Operand = expr };
            unary.SetOperatorType(operatorType);
            expr = unary;
        }

        // EndOffset is set on whichever node is returned, the unary wrapper or the bare literal.
        expr.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse optionally signed literal:
    ///     [ + | - | ~ ] literal
    /// </summary>
    private bool TryParseSignedSimple(out SqlExpression expr)
    {
        expr = null;
        // As in TryParseSignedPrimary, the sign's start offset is kept so the unary node covers
        // the sign.
        int offset = LookAheadToken.StartOffset;
        UnaryOperatorType operatorType = UnaryOperatorType.Invalid;

        // The sign handling is identical to TryParseSignedPrimary; the two methods differ only in
        // which parser reads the operand.
        if (UnaryOperatorTokens[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Addition:
                    Advance();  // +
                    operatorType = UnaryOperatorType.Positive;
                    break;
                case TokenId.Subtraction:
                    Advance();  // -
                    operatorType = UnaryOperatorType.Negative;
                    break;
                case TokenId.BitwiseNot:
                    Advance();  // ~
                    operatorType = UnaryOperatorType.BitwiseNot;
                    break;
                default:
                    return false;
            }
        }

        // The operand comes from ParseLiteral instead of ParseNameLiteral. For example, "~0x0F"
        // would yield a BitwiseNot unary over whatever ParseLiteral produces for the literal.
        if (!ParseLiteral(out NamedNode literal))
            return false;
        expr = literal;

        // The operand is wrapped only when a sign was read, exactly as in the signed-number case.
        if (operatorType != UnaryOperatorType.Invalid)
        {
            var unary = new UnaryExpression3(RangeFrom(offset)) { Operand = expr };
            unary.SetOperatorType(operatorType);
            expr = unary;
        }

        expr.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse simple CASE expression:
    ///     CASE input_expression WHEN when_expression THEN result_expression [ ...n ]
    ///         [ ELSE else_result_expression ] END
    /// </summary>
    private bool TryParseCaseExpression(out CaseExpression2 expr)
    {
        // The node starts at the CASE keyword. Callers must already have checked that the
        // lookahead is CASE, because it is consumed without a check.
        expr = new CaseExpression2(LookAheadToken.TextRange);

        Advance();  // CASE

        // The input expression is parsed with ParseOrExpression, the same parser used for every
        // WHEN, THEN and ELSE operand below.
        if (!ParseOrExpression(out var inputExpr))
            return false;
        expr.ElseExpression = inputExpr;

        // At least one WHEN/THEN pair is required. A CASE whose input expression is followed
        // directly by ELSE or END fails here.
        if (!TryConsumeToken(TokenId.When))
            return false;
        if (!ParseOrExpression(out var whenExpr))
            return false;
        // WhenExpressions and ThenExpressions are filled in step, so index i of each list forms
        // one pair. For "CASE x WHEN 1 THEN 'a' WHEN 2 THEN 'b' END", index 0 holds 1 and 'a' and
        // index 1 holds 2 and 'b'.
        expr.WhenExpressions.Add(whenExpr);

        if (!TryConsumeToken(TokenId.Then))
            return false;
        if (!ParseOrExpression(out var thenExpr))
            return false;
        expr.ThenExpressions.Add(thenExpr);

        // Further pairs are read for as long as the lookahead is WHEN. Each pair adds one entry to
        // both lists, which keeps their counts equal.
        while (GetLookAheadTokenKind() == TokenId.When)
        {
            Advance();  // WHEN
            if (!ParseOrExpression(out var nextWhenExpr))
                return false;
            expr.WhenExpressions.Add(nextWhenExpr);

            if (!TryConsumeToken(TokenId.Then))
                return false;
            if (!ParseOrExpression(out var nextThenExpr))
                return false;
            expr.ThenExpressions.Add(nextThenExpr);
        }

        // ELSE is optional. Without it, the ELSE result is never assigned here.
        if (GetLookAheadTokenKind() == TokenId.Else)
        {
            Advance();  // ELSE
            if (!ParseOrExpression(out var elseExpr))
                return false;
            expr.OperandExpression = elseExpr;
        }

        // END is required. If it is missing, the method returns false after every branch has
        // already been consumed and stored.
        if (!TryConsumeToken(TokenId.End))
            return false;

        expr.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse single partition rebuild option:
    ///     SORT_IN_TEMPDB = { ON | OFF }
    ///     | ONLINE = { ON [ ( low_priority_lock_wait ) ] | OFF }
    ///     | RESUMABLE = { ON | OFF }
    ///     | MAX_DURATION = time [ MINUTES ]
    ///     | MAXDOP = max_degree_of_parallelism
    ///     | DATA_COMPRESSION = { NONE | ROW | PAGE | COLUMNSTORE | COLUMNSTORE_ARCHIVE }
    ///     | XML_COMPRESSION = { ON | OFF }
    /// </summary>
    private bool TryParseRebuildOption(out PartitionRebuildOptions option)
    {
        // The node starts at the option keyword. Each case records its option type right after the
        // keyword, before '=' is checked, so a failed value still leaves the type set.
        option = new PartitionRebuildOptions(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Sort_In_Tempdb:
                Advance();  // SORT_IN_TEMPDB
                option.SetSinglePartitionOption(SinglePartitionRebuildOptionType.SortInTempdb);
                // Every option requires '=' between the keyword and its value.
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                // The ON or OFF value is parsed by ParseOnOffOption into a node that is stored on
                // the option.
                if (!ParseOnOffOption(out var sortInTempDb))
                    return false;
                option.WaitAtLowPriority = sortInTempDb;
                break;
            case TokenId.Online:
                Advance();  // ONLINE
                option.SetSinglePartitionOption(SinglePartitionRebuildOptionType.Online);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                // For ONLINE, OFF takes no further tokens, while ON may carry a parenthesized
                // low-priority wait clause. Any other value fails.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Off:
                        Advance();  // OFF
                        break;
                    case TokenId.On:
                        Advance();  // ON
                        // The parenthesized part is optional. Once '(' is consumed, the clause
                        // read by ParseAbortAfterWaitStatement and the closing ')' are both
                        // required.
                        if (GetLookAheadTokenKind() == TokenId.OpenParen)
                        {
                            Advance();  // (
                            if (!ParseAbortAfterWaitStatement(out var lowPriorityWait))
                                return false;
                            option.DataCompression = lowPriorityWait;
                            if (!TryConsumeToken(TokenId.CloseParen))
                                return false;
                        }
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Resumable:
                Advance();  // RESUMABLE
                option.SetSinglePartitionOption(SinglePartitionRebuildOptionType.Resumable);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                if (!ParseOnOffOption(out var resumable))
                    return false;
                option.MaxDop = resumable;
                break;
            case TokenId.Max_Duration:
                Advance();  // MAX_DURATION
                option.SetSinglePartitionOption(SinglePartitionRebuildOptionType.MaxDuration);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                // MAX_DURATION takes a full expression. The MINUTES keyword after it is optional
                // and is consumed without being recorded anywhere on the node.
                if (!ParseOrExpression(out var maxDuration))
                    return false;
                option.PartitionNumber = maxDuration;
                if (GetLookAheadTokenKind() == TokenId.Minutes)
                    Advance();  // MINUTES
                break;
            case TokenId.Maxdop:
                Advance();  // MAXDOP
                option.SetSinglePartitionOption(SinglePartitionRebuildOptionType.Maxdop);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                // The MAXDOP value is read with ParseNameLiteral, unlike MAX_DURATION, which uses
                // ParseOrExpression.
                if (!ParseNameLiteral(out var maxDop))
                    return false;
                option.SortInTempDb = maxDop;
                break;
            case TokenId.Data_Compression:
                Advance();  // DATA_COMPRESSION
                option.SetSinglePartitionOption(SinglePartitionRebuildOptionType.DataCompression);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                // Only the five listed compression keywords are accepted. Any other token fails
                // here after '=' has been consumed, and each accepted keyword maps to one
                // DataCompressionType.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.None:
                        Advance();  // NONE
                        option.SetCompressionType(DataCompressionType.None);
                        break;
                    case TokenId.Row:
                        Advance();  // ROW
                        option.SetCompressionType(DataCompressionType.Row);
                        break;
                    case TokenId.Page:
                        Advance();  // PAGE
                        option.SetCompressionType(DataCompressionType.Page);
                        break;
                    case TokenId.Columnstore:
                        Advance();  // COLUMNSTORE
                        option.SetCompressionType(DataCompressionType.Columnstore);
                        break;
                    case TokenId.Columnstore_Archive:
                        Advance();  // COLUMNSTORE_ARCHIVE
                        option.SetCompressionType(DataCompressionType.ColumnstoreArchive);
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Xml_Compression:
                Advance();  // XML_COMPRESSION
                option.SetSinglePartitionOption(SinglePartitionRebuildOptionType.XmlCompression);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                // XML_COMPRESSION takes the same ON or OFF value form as SORT_IN_TEMPDB and
                // RESUMABLE.
                if (!ParseOnOffOption(out var xmlCompression))
                    return false;
                option.Resumable = xmlCompression;
                break;
            default:
                return false;
        }

        // The range ends at the last token of the value, for example at MINUTES when present or at
        // ')' for "ONLINE = ON ( ... )".
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse size specification:
    ///     size [ KB | MB | GB ]
    /// </summary>
    private bool TryParseSizeSpec(out SizeSpecNode spec)
    {
        // The range starts at the size expression itself, because no leading keyword is consumed.
        spec = new SizeSpecNode(LookAheadToken.TextRange);

        // The size may be any expression parsed by ParseOrExpression, not only a numeric literal.
        if (!ParseOrExpression(out var size))
            return false;
        spec.SizeExpression = size;

        // SizeUnitTokens is a table indexed by token id. The unit is optional, and without one the
        // size type keeps its default. Only KB, MB and GB are handled, so any other token the
        // table flags reaches default and fails after the size has already been parsed.
        if (SizeUnitTokens[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Kb:
                    Advance();  // KB
                    // For example, "10 MB" gives SizeExpression 10 and type MB, with the range
                    // covering both tokens.
                    spec.SetSizeSpecType(SizeSpecType.KB);
                    break;
                case TokenId.Mb:
                    Advance();  // MB
                    spec.SetSizeSpecType(SizeSpecType.MB);
                    break;
                case TokenId.Gb:
                    Advance();  // GB
                    spec.SetSizeSpecType(SizeSpecType.GB);
                    break;
                default:
                    return false;
            }
        }

        spec.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse per MSDN:
    ///     { KB | MB | GB | TB }
    /// </summary>
    private bool TryParseSizeUnit(out SizeUnit unitType)
    {
        // Invalid is the value left in the out parameter whenever no unit keyword matches.
        unitType = SizeUnit.Invalid;

        // TB is accepted here, unlike in TryParseSizeSpec. The method builds no node and sets no
        // range; it consumes one token on success and none on failure.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Kb:
                Advance();  // KB
                unitType = SizeUnit.kB;
                break;
            case TokenId.Mb:
                Advance();  // MB
                unitType = SizeUnit.MB;
                break;
            case TokenId.Gb:
                Advance();  // GB
                unitType = SizeUnit.GB;
                break;
            case TokenId.Tb:
                Advance();  // TB
                unitType = SizeUnit.TB;
                break;
            default:
                return false;
        }

        return true;
    }

    /// <summary>
    /// Parse per MSDN:
    ///     { 
    ///         cast_call | contains_predicate | freetext_predicate | contains_table_predicate | freetext_table_predicate
    ///         | convert_call | parse_call | try_cast_call | try_convert_call | try_parse_call
    ///         | left | right | identity | charindex | update | percentile_cont | percentile_disc
    ///         | window_function | string_agg | trim | exists | next_value_for | dollarpartition | isjson
    /// }
    /// </summary>
    private bool TryParseFunctionCall(out TypedNodeBase expr)
    {
        // expr stays null on every false return, so callers must not read it unless the method
        // returns true.
        expr = null;
        TokenId tokenId;
        Parser.Base.Token token;
        int offset;
        QueryExpressionNode subquery;
        // The start offset of the function keyword is kept for the EXISTS branch, the only branch
        // that builds its node here instead of in a helper.
        token = LookAheadToken;
        offset = token.StartOffset;

        // The keyword is not consumed in this method. Each helper is entered with the keyword
        // still as the lookahead and reads the whole call, including its argument list.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Cast:
                if (!ParseCastFunction(out var castexpr))
                    return false;
                expr = castexpr;
                break;
            case TokenId.Contains:
                if (!ParseContainsTable(out var containsexpr))
                    return false;
                expr = containsexpr;
                break;
            case TokenId.Freetext:
                if (!ParseFreeTextFunction(out var freetextexpr))
                    return false;
                expr = freetextexpr;
                break;
            case TokenId.Containstable:
                if (!ParseFreeTextTable(out var containstableexpr))
                    return false;
                expr = containstableexpr;
                break;
            case TokenId.Freetexttable:
                if (!ParseSemanticFunction(out var freetexttableexpr))
                    return false;
                expr = freetexttableexpr;
                break;
            case TokenId.Convert:
                if (!ParseConvertFunction(out var convertexpr))
                    return false;
                expr = convertexpr;
                break;
            case TokenId.Parse:
                if (!ParseEncryptByClause(out var parseexpr))
                    return false;
                expr = parseexpr;
                break;
            case TokenId.Try_Cast:
                if (!ParseFormatArguments(out var trycastexpr))
                    return false;
                expr = trycastexpr;
                break;
            case TokenId.Try_Convert:
                if (!ParseConvertArguments(out var tryconvertexpr))
                    return false;
                expr = tryconvertexpr;
                break;
            case TokenId.Try_Parse:
                if (!ParseOpenKeyStatement(out var tryparseexpr))
                    return false;
                expr = tryparseexpr;
                break;
            case TokenId.Left:
                // LEFT and RIGHT go to the same-named helper. The declared out types,
                // BinaryTypedNode for LEFT and BinaryOperatorNode for RIGHT, decide which overload
                // is called.
                if (!ParseTwoArgumentFunction(out BinaryTypedNode leftexpr))
                    return false;
                expr = leftexpr;
                break;
            case TokenId.Right:
                if (!ParseTwoArgumentFunction(out BinaryOperatorNode rightexpr))
                    return false;
                expr = rightexpr;
                break;
            case TokenId.Identity:
                if (!ParsePatternFunction(out var identityexpr))
                    return false;
                expr = identityexpr;
                break;
            case TokenId.Charindex:
                if (!ParseCharIndexFunction(out var charindexexpr))
                    return false;
                expr = charindexexpr;
                break;
            case TokenId.Update:
                if (!ParseParenthesizedList(out var update))
                    return false;
                expr = update;
                break;
            default:

                // Tokens not matched above are checked again. PERCENTILE_CONT and PERCENTILE_DISC
                // share one helper, and the remaining ranking, window and other functions go
                // through the nested switch.
                tokenId = GetLookAheadTokenKind();
                if ((tokenId == TokenId.Percentile_Cont)
                    || (tokenId == TokenId.Percentile_Disc))
                {
                    if (!ParsePercentileFunction(out var percentileexpr))
                        return false;
                    expr = percentileexpr;
                }
                else
                {
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Row_Number:
                            if (!ParseRowNumberFunction(out var rownumberexpr))
                                return false;
                            expr = rownumberexpr;
                            break;
                        case TokenId.Rank:
                            if (!ParseRankCall(out var rankexpr))
                                return false;
                            expr = rankexpr;
                            break;
                        case TokenId.Dense_Rank:
                            if (!ParseDenseRankFunction(out var denseRankexpr))
                                return false;
                            expr = denseRankexpr;
                            break;
                        case TokenId.Ntile:
                            if (!ParseFunctionCallOver(out var ntileexpr))
                                return false;
                            expr = ntileexpr;
                            break;
                        case TokenId.Cume_Dist:
                            if (!ParseCumeDistFunction(out var Cume_Distexpr))
                                return false;
                            expr = Cume_Distexpr;
                            break;
                        case TokenId.First_Value:
                            if (!ParseFunctionCall(out var firstvalueexpr))
                                return false;
                            expr = firstvalueexpr;
                            break;
                        case TokenId.Lag:
                            if (!ParseRankFunction(out var lagexpr))
                                return false;
                            expr = lagexpr;
                            break;
                        case TokenId.Last_Value:
                            if (!ParseWindowedCall(out var lastvalueexpr))
                                return false;
                            expr = lastvalueexpr;
                            break;
                        case TokenId.Lead:
                            if (!ParseWindowFunction(out var leadexpr))
                                return false;
                            expr = leadexpr;
                            break;
                        case TokenId.Percent_Rank:
                            if (!ParsePercentRankFunction(out var percentrankexpr))
                                return false;
                            expr = percentrankexpr;
                            break;
                        case TokenId.String_Agg:
                            if (!ParseWithinFunction(out var stringaggregateexpr))
                                return false;
                            expr = stringaggregateexpr;
                            break;
                        case TokenId.Trim:
                            if (!ParseTrimClause(out var trimexpr))
                                return false;
                            expr = trimexpr;
                            break;
                        case TokenId.Exists:
                            // EXISTS is parsed inline: the keyword, then '(', a query read by
                            // ParseQuerySpecificationTail, then ')'. All three parts are required.
                            Advance();  // Exists
                            if (!TryConsumeToken(TokenId.OpenParen))
                                return false;
                            if (!ParseQuerySpecificationTail(out subquery))
                                return false;
                            if (!TryConsumeToken(TokenId.CloseParen))
                                return false;
                            // The wrapper's range runs from the EXISTS keyword's start to the
                            // closing parenthesis. For example, in "EXISTS (SELECT 1)" it spans
                            // the whole text.
                            expr = new WrappedNode2(new Parser.Base.TextRange(offset, Token.EndOffset)){ Inner2 = subquery };
                            break;
                        case TokenId.Next:
                            if (!ParseNextValueForFunction(out var nextValueFor))
                                return false;
                            expr = nextValueFor;
                            break;
                        case TokenId.DollarPartition:
                            if (!ParseObjectNameClause(out var dollarPartition))
                                return false;
                            expr = dollarPartition;
                            break;
                        case TokenId.Isjson:
                            if (!ParseOptionalArgFunction(out var isJson))
                                return false;
                            expr = isJson;
                            break;
                        default:
                            // No helper matched, so false is returned with no token consumed and
                            // expr still null.
                            return false;
                    }
                }
                break;
        }

        // EndOffset is reset from the last consumed token after every successful branch, so the
        // returned node always ends where the call's text ends.
        expr.EndOffset = Token.EndOffset;
        return true;
    }
}
