/*
 * Reads a handful of T-SQL fragments from the token stream into syntax nodes: SET option keywords,
 * a keyword with an optional string and WITH MARK, an optional WITH OVERRIDE, signed literals,
 * simple CASE expressions, single-partition rebuild options, file sizes with units, and built-in
 * function calls. Every method follows one contract: it peeks with GetLookAheadTokenKind or
 * LookAheadToken, consumes with Advance or TryConsumeToken, and returns false on the first token
 * it cannot accept. Nothing already consumed is given back on failure. Nodes are created at the
 * lookahead token's range before anything is read, and on success EndOffset is reset to the end of
 * Token, the most recently consumed token, so each node spans exactly what it read. The tables
 * _unaryExpressionStartFirst and _valueExpressionPostfixSizeFollow are indexed by token id and
 * decide whether an optional prefix or suffix is tried at all.
 */
using Parser.TSQL.Base;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Maps a single SET option keyword to a SetOnOffItemType; only the keyword is consumed, and
    /// nothing after it, such as an ON or OFF value, is read here. An unrecognised token returns
    /// false without advancing, but result is still a non-null node on which SetItemType was never
    /// called.
    /// </summary>
    private bool ParseSetOnOffOption(out SetOnOffOption result)
    {
        result = new SetOnOffOption(LookAheadToken.TextRange);

        switch(GetLookAheadTokenKind())
        {
            case TokenId.Nocount: Advance();
                result.SetItemType(SetOnOffItemType.NoCount);
                break;
            case TokenId.Noexec: Advance();
                result.SetItemType(SetOnOffItemType.NoExec);
                break;
            case TokenId.Parseonly: Advance();
                result.SetItemType(SetOnOffItemType.ParseOnly);
                break;
            case TokenId.Quoted_Identifier: Advance();
                result.SetItemType(SetOnOffItemType.QuotedIdentifier);
                break;
            case TokenId.Ansi_Nulls: Advance();
                result.SetItemType(SetOnOffItemType.AnsiNulls);
                break;
            case TokenId.Ansi_Padding: Advance();
                result.SetItemType(SetOnOffItemType.AnsiPadding);
                break;
            case TokenId.Ansi_Warnings: Advance();
                result.SetItemType(SetOnOffItemType.AnsiWarnings);
                break;
            case TokenId.Ansi_Defaults: Advance();
                result.SetItemType(SetOnOffItemType.AnsiDefaults);
                break;
            case TokenId.Ansi_Null_Dflt_Off: Advance();
                result.SetItemType(SetOnOffItemType.AnsiNullDefaultOff);
                break;
            case TokenId.Ansi_Null_Dflt_On: Advance();
                result.SetItemType(SetOnOffItemType.AnsiNullDefaultOn);
                break;
            case TokenId.Concat_Null_Yields_Null: Advance();
                result.SetItemType(SetOnOffItemType.ConcatNullYieldsNull);
                break;
            case TokenId.Cursor_Close_On_Commit: Advance();
                result.SetItemType(SetOnOffItemType.CursorCloseOnCommit);
                break;
            case TokenId.Forceplan: Advance();
                result.SetItemType(SetOnOffItemType.ForcePlan);
                break;
            case TokenId.Showplan_All: Advance();
                result.SetItemType(SetOnOffItemType.ShowPlanAll);
                break;
            case TokenId.Showplan_Text: Advance();
                result.SetItemType(SetOnOffItemType.ShowPlanText);
                break;
            case TokenId.Showplan_Xml: Advance();
                result.SetItemType(SetOnOffItemType.ShowPlanXml);
                break;
            case TokenId.Implicit_Transactions: Advance();
                result.SetItemType(SetOnOffItemType.ImplicitTransactions);
                break;
            case TokenId.Remote_Proc_Transactions: Advance();
                result.SetItemType(SetOnOffItemType.RemoteProcTransactions);
                break;
            case TokenId.Arithabort: Advance();
                result.SetItemType(SetOnOffItemType.ArithAbort);
                break;
            case TokenId.Arithignore: Advance();
                result.SetItemType(SetOnOffItemType.ArithIgnore);
                break;
            case TokenId.Fmtonly: Advance();
                result.SetItemType(SetOnOffItemType.FmtOnly);
                break;
            case TokenId.Xact_Abort: Advance();
                result.SetItemType(SetOnOffItemType.XactAbort);
                break;
            case TokenId.Numeric_Roundabort: Advance();
                result.SetItemType(SetOnOffItemType.NumericRoundAbort);
                break;
            default:
                return false;
        }

        // Each matched case consumed exactly one token, so for NOCOUNT the node ends where the
        // NOCOUNT keyword ends.
        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Consumes one leading keyword, then an optional quoted string, and only when that string is
    /// present an optional WITH MARK. For a keyword followed by 'tx1' WITH MARK, Body holds the
    /// string and the enabled flag is set. With no string the method still succeeds and Body stays
    /// unset.
    /// </summary>
    private bool ParseStringLiteralOption(out StatementWithChild result)
    {
        result = new StatementWithChild(LookAheadToken.TextRange);


        // The current token is taken without checking its kind, so callers must only call this
        // when the lookahead is already the expected keyword.
        Advance();

        if (GetLookAheadTokenKind() == TokenId.StringLiteral)
        {
            QuotedStringLiteral identifier;
            if (!ParseStringOperand(out identifier))
                return false;
            result.Body = identifier;

            // WITH is only looked for after a string; once WITH is consumed MARK is mandatory, and
            // its absence fails the parse with WITH already consumed.
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                Advance();
                if (!TryConsumeToken(TokenId.Mark))
                    return false;
                // The flag records that WITH MARK was present; it is never set when only the
                // string appears.
                result.SetEnabledFlag(true);
            }
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Consumes one leading keyword without checking it, then accepts an optional WITH OVERRIDE
    /// pair. The node records only the span covered, so the bare keyword and the WITH OVERRIDE form
    /// differ only in EndOffset.
    /// </summary>
    private bool ParseOptionalWith(out NoOpStatement result)
    {
        result = new NoOpStatement(LookAheadToken.TextRange);


        Advance();

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            // After WITH, OVERRIDE is required; a WITH followed by anything else returns false.
            if (!TryConsumeToken(TokenId.Override))
                return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Reads an optional unary sign followed by a numeric token via ParseIdentifierToken. With no
    /// sign the literal itself is returned; with a sign it is wrapped in UnaryExpression3. For -5
    /// the minus is consumed, the operator becomes Negative, the literal 5 becomes the operand, and
    /// the wrapper spans from the minus to the end of 5.
    /// </summary>
    private bool ParseSignedScalar(out SqlExpression result)
    {
        result = null;
        UnaryOperatorType unaryOperatorType;
        // Captured before the sign is consumed so the wrapper can start at the sign rather than at
        // the literal.
        var begin = LookAheadToken.StartOffset;

        // Invalid doubles as the marker for no sign and decides below whether wrapping happens.
        unaryOperatorType = UnaryOperatorType.Invalid;
        // A nonzero table entry means the token can start a unary expression. Only plus, minus and
        // bitwise not are accepted, so any other flagged token makes the method fail instead of
        // falling through to the literal.
        if (_unaryExpressionStartFirst[(int)LookAheadToken.Id] != 0)
        {
            switch(GetLookAheadTokenKind())
            {
                case TokenId.Addition:
                    Advance();
                    unaryOperatorType = UnaryOperatorType.Positive;
                    break;
                case TokenId.Subtraction:
                    Advance();
                    unaryOperatorType = UnaryOperatorType.Negative;
                    break;
                case TokenId.BitwiseNot:
                    Advance();
                    unaryOperatorType = UnaryOperatorType.BitwiseNot;
                    break;
                default:
                    return false;
            }
        }

        NumericLiteral e;
        if (!ParseIdentifierToken(out e))
            return false;

        result = e;
        if (unaryOperatorType != UnaryOperatorType.Invalid)
        {
            // RangeFrom(begin) anchors the wrapper at the sign; its end is set at the bottom of
            // the method.
            var unaryExpression = new UnaryExpression3(RangeFrom(begin)) { Operand = result };
            unaryExpression.SetOperatorType(unaryOperatorType);
            result = unaryExpression;
        }

        // On both paths Token is the literal's last token, so the bare literal and the wrapper
        // both end there.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same sign handling as ParseSignedScalar, but the operand comes from ParseLiteral as a
    /// NamedNode, so non-numeric literals may follow the sign. For +'x' the result is a Positive
    /// UnaryExpression3 around the literal; with no sign the literal is returned unwrapped.
    /// </summary>
    private bool ParseSignedPrimary(out SqlExpression result)
    {
        result = null;
        UnaryOperatorType unaryOperatorType;
        var begin = LookAheadToken.StartOffset;

        unaryOperatorType = UnaryOperatorType.Invalid;
        // Same gating as in ParseSignedScalar: a flagged token other than plus, minus or bitwise
        // not fails before any literal is read.
        if (_unaryExpressionStartFirst[(int)LookAheadToken.Id] != 0)
        {
            switch(GetLookAheadTokenKind())
            {
                case TokenId.Addition:
                    Advance();
                    unaryOperatorType = UnaryOperatorType.Positive;
                    break;
                case TokenId.Subtraction:
                    Advance();
                    unaryOperatorType = UnaryOperatorType.Negative;
                    break;
                case TokenId.BitwiseNot:
                    Advance();
                    unaryOperatorType = UnaryOperatorType.BitwiseNot;
                    break;
                default:
                    return false;
            }
        }

        NamedNode e;
        if (!ParseLiteral(out e))
            return false;

        result = e;
        if (unaryOperatorType != UnaryOperatorType.Invalid)
        {
            var unaryExpression = new UnaryExpression3(RangeFrom(begin)) { Operand = result };
            unaryExpression.SetOperatorType(unaryOperatorType);
            result = unaryExpression;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Parses the simple CASE form: CASE, an input expression, one or more WHEN...THEN pairs, an
    /// optional ELSE and a mandatory END. WhenExpressions and ThenExpressions are filled in
    /// lockstep, so index i of one pairs with index i of the other and both lists have the same
    /// count. For CASE x WHEN 1 THEN 'a' WHEN 2 THEN 'b' ELSE 'c' END the lists become [1, 2] and
    /// ['a', 'b'], ElseExpression holds x and OperandExpression holds 'c'.
    /// </summary>
    private bool ParseCaseExpression(out CaseExpression2 result)
    {
        result = new CaseExpression2(LookAheadToken.TextRange);

        // Consumes the CASE keyword itself without checking it.
        Advance();

        SqlExpression inputExpr;
        if (!ParseOrExpression(out inputExpr))
            return false;

        // The input expression after CASE is stored in ElseExpression; the ELSE branch further
        // down goes to OperandExpression.
        result.ElseExpression = inputExpr;

        // The first WHEN...THEN pair is required, which is why it is parsed before the loop; a
        // CASE with no WHEN fails here.
        if (!TryConsumeToken(TokenId.When))
            return false;

        SqlExpression nextWhenExpr;
        if (!ParseOrExpression(out nextWhenExpr))
            return false;

        result.WhenExpressions.Add(nextWhenExpr);

        if (!TryConsumeToken(TokenId.Then))
            return false;

        SqlExpression nextThenExpr;
        if (!ParseOrExpression(out nextThenExpr))
            return false;

        result.ThenExpressions.Add(nextThenExpr);

        // Further pairs repeat while the lookahead is WHEN; a WHEN without a matching THEN fails
        // the whole expression.
        while (GetLookAheadTokenKind() == TokenId.When)
        {
            Advance();
            if (!ParseOrExpression(out nextWhenExpr))
                return false;

            result.WhenExpressions.Add(nextWhenExpr);

            if (!TryConsumeToken(TokenId.Then))
                return false;

            if (!ParseOrExpression(out nextThenExpr))
                return false;

            result.ThenExpressions.Add(nextThenExpr);
        }

        // ELSE is optional; without it OperandExpression is left unset.
        if (GetLookAheadTokenKind() == TokenId.Else)
        {
            Advance();
            SqlExpression elseExpr;
            if (!ParseOrExpression(out elseExpr))
                return false;

            result.OperandExpression = elseExpr;
        }

        // END is required, and the node then ends at END.
        if (!TryConsumeToken(TokenId.End))
            return false;
        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Parses one partition rebuild option of the form NAME = value, recording which option was
    /// seen with SetSinglePartitionOption before its value is read. The value lands in a different
    /// property per option: SORT_IN_TEMPDB in WaitAtLowPriority, the ONLINE suboption in
    /// DataCompression, RESUMABLE in MaxDop, MAX_DURATION in PartitionNumber, MAXDOP in
    /// SortInTempDb, XML_COMPRESSION in Resumable, and DATA_COMPRESSION through SetCompressionType.
    /// Code reading this node has to follow that mapping. An unknown option name returns false
    /// without consuming anything.
    /// </summary>
    private bool ParseRebuildPartitionOption(out PartitionRebuildOptions result)
    {
        result = new PartitionRebuildOptions(LookAheadToken.TextRange);

        switch(GetLookAheadTokenKind())
        {
            case TokenId.Sort_In_Tempdb:
                Advance();
                result.SetSinglePartitionOption(SinglePartitionRebuildOptionType.SortInTempdb);
                // The option type is already set when '=' is checked, so a failure here leaves a
                // node naming the option but holding no value.
                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                OnOffOptionNode optionOnOff;
                if (!ParseOnOffOption(out optionOnOff))
                    return false;

                result.WaitAtLowPriority = optionOnOff;
                break;
            case TokenId.Online:
                Advance();
                result.SetSinglePartitionOption(SinglePartitionRebuildOptionType.Online);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                // ONLINE accepts OFF, a bare ON, or ON followed by a parenthesized option; for OFF
                // and a bare ON nothing is stored besides the option type.
                switch(GetLookAheadTokenKind())
                {
                    case TokenId.Off:
                        Advance();
                        break;
                    case TokenId.On:
                        Advance();
                        // Only an opening parenthesis right after ON starts the suboption; any
                        // other token ends the ONLINE value and is left unread.
                        if (GetLookAheadTokenKind() != TokenId.OpenParen)
                            break;

                        Advance();
                        AbortAfterWaitStatement onlineIndexOption;
                        if (!ParseOnlineIndexOption(out onlineIndexOption))
                            return false;

                        // For ONLINE = ON ( ... ) the parsed option is kept in DataCompression,
                        // and the closing parenthesis is then required.
                        result.DataCompression = onlineIndexOption;
                        if (!TryConsumeToken(TokenId.CloseParen))
                            return false;
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Resumable:
                Advance();
                result.SetSinglePartitionOption(SinglePartitionRebuildOptionType.Resumable);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                OnOffOptionNode optionOnOff2;
                if (!ParseOnOffOption(out optionOnOff2))
                    return false;

                result.MaxDop = optionOnOff2;
                break;
            case TokenId.Max_Duration:
                Advance();
                result.SetSinglePartitionOption(SinglePartitionRebuildOptionType.MaxDuration);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                SqlExpression maxDuration;
                // Any expression is accepted as the duration; MAX_DURATION = 10 MINUTES stores 10.
                if (!ParseOrExpression(out maxDuration))
                    return false;

                result.PartitionNumber = maxDuration;
                // MINUTES is optional and consumed without being recorded; it only widens the
                // node's span.
                if (GetLookAheadTokenKind() == TokenId.Minutes)
                {
                    Advance();
                }
                break;
            case TokenId.Maxdop:
                Advance();
                result.SetSinglePartitionOption(SinglePartitionRebuildOptionType.Maxdop);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                NumericLiteral numericLiteral;
                // MAXDOP takes a single token read by ParseIdentifierToken into a NumericLiteral,
                // not a full expression.
                if (!ParseIdentifierToken(out numericLiteral))
                    return false;

                result.SortInTempDb = numericLiteral;
                break;
            case TokenId.Data_Compression:
                Advance();
                result.SetSinglePartitionOption(SinglePartitionRebuildOptionType.DataCompression);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                // Exactly one of the five compression keywords must follow; anything else fails
                // after the option name and '=' were consumed.
                switch(GetLookAheadTokenKind())
                {
                    case TokenId.None:
                        Advance();
                        result.SetCompressionType(DataCompressionType.None);
                        break;
                    case TokenId.Row:
                        Advance();
                        result.SetCompressionType(DataCompressionType.Row);
                        break;
                    case TokenId.Page:
                        Advance();
                        result.SetCompressionType(DataCompressionType.Page);
                        break;
                    case TokenId.Columnstore:
                        Advance();
                        result.SetCompressionType(DataCompressionType.Columnstore);
                        break;
                    case TokenId.Columnstore_Archive:
                        Advance();
                        result.SetCompressionType(DataCompressionType.ColumnstoreArchive);
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Xml_Compression:
                Advance();
                result.SetSinglePartitionOption(SinglePartitionRebuildOptionType.XmlCompression);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                OnOffOptionNode optionOnOff3;
                if (!ParseOnOffOption(out optionOnOff3))
                    return false;

                result.Resumable = optionOnOff3;
                break;
            default:
                return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Reads a size as an expression followed by an optional KB, MB or GB unit. For 10 MB,
    /// SizeExpression holds 10, the size type becomes MB and the node ends after MB. For a bare 10
    /// SetSizeSpecType is never called and the node ends after the number. TB is not accepted here,
    /// unlike ParseSizeUnit.
    /// </summary>
    private bool ParseFileSizeSpec(out SizeSpecNode result)
    {
        result = new SizeSpecNode(LookAheadToken.TextRange);

        SqlExpression scalarExpression;
        if (!ParseOrExpression(out scalarExpression))
            return false;
        result.SizeExpression = scalarExpression;

        // The follow table, indexed by token id, decides whether a unit is tried; a flagged token
        // that is not KB, MB or GB makes the whole spec fail instead of ending the size.
        if (_valueExpressionPostfixSizeFollow[(int)LookAheadToken.Id] != 0)
        {
            switch(GetLookAheadTokenKind())
            {
                case TokenId.Kb:
                    Advance();
                    result.SetSizeSpecType(SizeSpecType.KB);
                    break;
                case TokenId.Mb:
                    Advance();
                    result.SetSizeSpecType(SizeSpecType.MB);
                    break;
                case TokenId.Gb:
                    Advance();
                    result.SetSizeSpecType(SizeSpecType.GB);
                    break;
                default:
                    return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Maps one unit keyword (KB, MB, GB or TB) to a SizeUnit value without building a node. On any
    /// other token it returns false, consumes nothing and leaves result as SizeUnit.Invalid, so
    /// callers can test either the return value or the enum.
    /// </summary>
    private bool ParseSizeUnit(out SizeUnit result)
    {
        result = SizeUnit.Invalid;
        switch(GetLookAheadTokenKind())
        {
            case TokenId.Kb: Advance();
                result = SizeUnit.kB;
                break;
            case TokenId.Mb: Advance();
                result = SizeUnit.MB;
                break;
            case TokenId.Gb: Advance();
                result = SizeUnit.GB;
                break;
            case TokenId.Tb: Advance();
                result = SizeUnit.TB;
                break;
            default:
                return false;
        }
        return true;
    }


    /// <summary>
    /// Dispatches on the lookahead keyword to the parser for that built-in function and returns its
    /// node as a TypedNodeBase. The keyword is not consumed before dispatch, so each delegated
    /// parser starts at the function name; only the EXISTS case reads its tokens here. COUNT and
    /// COUNT_BIG are screened by a separate flag and the rest fall into a second switch. A keyword
    /// matched by none of them returns false with result null and nothing consumed.
    /// </summary>
    private bool ParseFunctionExpression(out TypedNodeBase result)
    {
        result = null;
        TokenId lookAheadTokenId;
        Parser.Base.Token token;

        // Only the EXISTS case fills this; the other cases never touch it.
        QueryExpressionNode queryExpression = null;
        // Recorded before any token is consumed so the EXISTS node can start at the EXISTS
        // keyword.
        var begin = LookAheadToken.StartOffset;


        // Each case pairs a keyword with one delegated parser; if that parser fails, the call
        // fails with result still null.
        switch(GetLookAheadTokenKind())
        {
            case TokenId.Cast:
                TypedPairNode castCall;
                if (!ParseCastFunctionCall(out castCall))
                    return false;
                result = castCall;
                break;
            case TokenId.Contains:
                ContainsPredicate fullTextPredicate;
                if (!TryParseContainsTable(out fullTextPredicate))
                    return false;

                result = fullTextPredicate;
                break;
            case TokenId.Freetext:
                FreeTextFunctionNode booleanFreetextPredicate;
                if (!ParseFreeTextFunction(out booleanFreetextPredicate))
                    return false;

                result = booleanFreetextPredicate;
                break;
            case TokenId.Containstable:
                IndexDefinition2 booleanContainsTablePredicate;
                if (!TryParseFreeTextTable(out booleanContainsTablePredicate))
                    return false;

                result = booleanContainsTablePredicate;
                break;
            case TokenId.Freetexttable:
                TableOptionsNode3 booleanFreetextTablePredicate;
                if (!ParseSemanticTableFunction(out booleanFreetextTablePredicate))
                    return false;

                result = booleanFreetextTablePredicate;
                break;
            case TokenId.Convert:
                PredicateExpression convertCall;
                if (!TryParseOpenQuery(out convertCall))
                    return false;
                result = convertCall;
                break;
            case TokenId.Parse:
                HeadMiddleTailNode parseCall;
                if (!ParseCryptographicClause(out parseCall))
                    return false;
                result = parseCall;
                break;
            case TokenId.Try_Cast:
                HeadBodyNode tryCastCall;
                if (!ParseCastCall(out tryCastCall))
                    return false;
                result = tryCastCall;
                break;
            case TokenId.Try_Convert:
                TryConvertFunction tryConvertCall;
                if (!ParseTwoOrThreeArgumentCall(out tryConvertCall))
                    return false;
                result = tryConvertCall;
                break;
            case TokenId.Try_Parse:
                JoinClause tryParseCall;
                if (!ParseConvertCall(out tryParseCall))
                    return false;
                result = tryParseCall;
                break;
            case TokenId.Left:
                BinaryTypedNode leftFunctionCall;
                if (!ParseScalarFunctionCall(out leftFunctionCall))
                    return false;
                result = leftFunctionCall;
                break;
            case TokenId.Right:
                BinaryOperatorNode rightFunctionCall;
                if (!ParseCastExpression(out rightFunctionCall))
                    return false;
                result = rightFunctionCall;
                break;
            case TokenId.Identity:
                IdentityFunction2 identityFunctionCall;
                if (!ParseOpenRowset(out identityFunctionCall))
                    return false;
                result = identityFunctionCall;
                break;
            case TokenId.Charindex:
                ChildFiveNode chargindexCall;
                if (!ParseCollatedArguments(out chargindexCall))
                    return false;
                result = chargindexCall;
                break;
            case TokenId.Update:
                WrappedNode5 updateCall;
                if (!ParseParenthesizedRowset(out updateCall))
                    return false;
                result = updateCall;
                break;
            default:
                // Nothing has been consumed since the outer switch, so this reads the same token
                // the outer switch did not match.
                lookAheadTokenId = GetLookAheadTokenKind();
                bool flag;
                switch (lookAheadTokenId)
                {
                    case TokenId.Count:
                    case TokenId.Count_Big:
                        flag = true;
                        break;
                    default:
                        flag = false;
                        break;
                }
                // COUNT and COUNT_BIG share one parser, which is called with the keyword still
                // unread.
                if (flag)
                {
                    PercentileFunction aggregateCall;
                    if (!ParseCountAggregate(out aggregateCall))
                        return false;
                    result = aggregateCall;
                }
                else
                {
                    // The lookahead is read again but is unchanged, since the COUNT branch was not
                    // taken.
                    lookAheadTokenId = GetLookAheadTokenKind();
                    switch (lookAheadTokenId)
                    {
                        case TokenId.Row_Number:
                            AliasedNode rowNumberCall;
                            if (!ParseRowNumberCall(out rowNumberCall))
                                return false;
                            result = rowNumberCall;
                            break;
                        case TokenId.Rank:
                            AstLeafNode rankFunction;
                            if (!ParseRankCall(out rankFunction))
                                return false;
                            result = rankFunction;
                            break;
                        case TokenId.Dense_Rank:
                            PlaceholderNode7 denseRankFunction;
                            if (!ParseDenseRankCall(out denseRankFunction))
                                return false;
                            result = denseRankFunction;
                            break;
                        case TokenId.Ntile:
                            WrappedOperandNode nTileFunction;
                            if (!ParseOverCall(out nTileFunction))
                                return false;
                            result = nTileFunction;
                            break;
                        case TokenId.Cume_Dist:
                            SingleChildNode4 cumeDistFunction;
                            if (!ParseCumeDistCall(out cumeDistFunction))
                                return false;
                            result = cumeDistFunction;
                            break;
                        case TokenId.First_Value:
                            ComparisonNode2 firstValueCall;
                            if (!ParseTableValuedFunctionCall(out firstValueCall))
                                return false;
                            result = firstValueCall;
                            break;
                        case TokenId.Lag:
                            ChildQuadNode lagCall;
                            if (!ParseQueryFunctionArguments(out lagCall))
                                return false;
                            result = lagCall;
                            break;
                        case TokenId.Last_Value:
                            ColumnDefinitionNode5 lastValueCall;
                            if (!ParseTableFunction(out lastValueCall))
                                return false;
                            result = lastValueCall;
                            break;
                        case TokenId.Lead:
                            ScopedBlock leadCall;
                            if (!ParseOpenFunction(out leadCall))
                                return false;
                            result = leadCall;
                            break;
                        case TokenId.Percent_Rank:
                            ParenthesizedNode2 percentRankFunction;
                            if (!ParsePercentRankCall(out percentRankFunction))
                                return false;
                            result = percentRankFunction;
                            break;
                        case TokenId.String_Agg:
                            BinaryConditionNode stringAggCall;
                            if (!ParseRangeArguments(out stringAggCall))
                                return false;
                            result = stringAggCall;
                            break;
                        case TokenId.Trim:
                            TrimExpressionNode trimCall;
                            if (!ParseTrimFunction(out trimCall))
                                return false;
                            result = trimCall;
                            break;
                        // EXISTS is parsed inline: the keyword, an opening parenthesis, a query
                        // body and a closing parenthesis are all required, and a missing part
                        // fails the call.
                        case TokenId.Exists:
                            Advance();
                            if (!TryConsumeToken(TokenId.OpenParen))
                                return false;

                            if (!ParseSelectQueryBody(out queryExpression))
                                return false;

                            if (!TryConsumeToken(TokenId.CloseParen))
                                return false;

                            // For EXISTS (SELECT 1) the node spans from begin, at EXISTS, to the
                            // end of the closing parenthesis, with the query body as Inner2.
                            int subqueryExpressionStart = begin;
                            token = Token;
                            result = new WrappedNode2(new Parser.Base.TextRange(subqueryExpressionStart, token.EndOffset)) { Inner2 = queryExpression };
                            break;
                        case TokenId.Next:
                            ExpressionPairNode nextValueForFunction;
                            if (!ParseNextValueFor(out nextValueForFunction))
                                return false;
                            result = nextValueForFunction;
                            break;
                        case TokenId.DollarPartition:
                            SubqueryStatement partitionFunctionCall;
                            if (!ParseOwnerClause(out partitionFunctionCall))
                                return false;
                            result = partitionFunctionCall;
                            break;
                        case TokenId.Isjson:
                            ParenthesizedNode5 builtInFunctionCall;
                            if (!ParseOptionalStyleFunction(out builtInFunctionCall))
                                return false;

                            result = builtInFunctionCall;
                            break;
                        default:
                            return false;
                    }
                }
                break;
        }


        // Every successful branch assigns result, so it is non-null here; this EndOffset replaces
        // whatever end the delegated parser set and ends at the last token consumed.
        token = Token;
        result.EndOffset = token.EndOffset;
        return true;
    }
}
