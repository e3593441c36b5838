using System;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    #region TokenConsumption


    /// <summary>
    /// Recognises only the option name: it consumes exactly one keyword and records its kind,
    /// leaving any ON or OFF that follows for the caller. On an unlisted token it returns false
    /// before consuming anything, so a caller can still try other SET forms; o is non-null even
    /// then, with its range starting at the unmatched token.
    /// </summary>
    private bool ParseSetOnOffOption(out SetOnOffOption o)
    {
        o = new SetOnOffOption(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Nocount:
                Advance();
                o.SetItemType(SetOnOffItemType.NoCount);
                break;
            case TokenId.Noexec:
                Advance();
                o.SetItemType(SetOnOffItemType.NoExec);
                break;
            case TokenId.Parseonly:
                Advance();
                o.SetItemType(SetOnOffItemType.ParseOnly);
                break;
            case TokenId.Quoted_Identifier:
                Advance();
                o.SetItemType(SetOnOffItemType.QuotedIdentifier);
                break;
            case TokenId.Ansi_Nulls:
                Advance();
                o.SetItemType(SetOnOffItemType.AnsiNulls);
                break;
            case TokenId.Ansi_Padding:
                Advance();
                o.SetItemType(SetOnOffItemType.AnsiPadding);
                break;
            case TokenId.Ansi_Warnings:
                Advance();
                o.SetItemType(SetOnOffItemType.AnsiWarnings);
                break;
            case TokenId.Ansi_Defaults:
                Advance();
                o.SetItemType(SetOnOffItemType.AnsiDefaults);
                break;
            case TokenId.Ansi_Null_Dflt_Off:
                Advance();
                o.SetItemType(SetOnOffItemType.AnsiNullDefaultOff);
                break;
            case TokenId.Ansi_Null_Dflt_On:
                Advance();
                o.SetItemType(SetOnOffItemType.AnsiNullDefaultOn);
                break;
            case TokenId.Concat_Null_Yields_Null:
                Advance();
                o.SetItemType(SetOnOffItemType.ConcatNullYieldsNull);
                break;
            case TokenId.Cursor_Close_On_Commit:
                Advance();
                o.SetItemType(SetOnOffItemType.CursorCloseOnCommit);
                break;
            case TokenId.Forceplan:
                Advance();
                o.SetItemType(SetOnOffItemType.ForcePlan);
                break;
            case TokenId.Showplan_All:
                Advance();
                o.SetItemType(SetOnOffItemType.ShowPlanAll);
                break;
            case TokenId.Showplan_Text:
                Advance();
                o.SetItemType(SetOnOffItemType.ShowPlanText);
                break;
            case TokenId.Showplan_Xml:
                Advance();
                o.SetItemType(SetOnOffItemType.ShowPlanXml);
                break;
            case TokenId.Implicit_Transactions:
                Advance();
                o.SetItemType(SetOnOffItemType.ImplicitTransactions);
                break;
            case TokenId.Remote_Proc_Transactions:
                Advance();
                o.SetItemType(SetOnOffItemType.RemoteProcTransactions);
                break;
            case TokenId.Arithabort:
                Advance();
                o.SetItemType(SetOnOffItemType.ArithAbort);
                break;
            case TokenId.Arithignore:
                Advance();
                o.SetItemType(SetOnOffItemType.ArithIgnore);
                break;
            case TokenId.Fmtonly:
                Advance();
                o.SetItemType(SetOnOffItemType.FmtOnly);
                break;
            case TokenId.Xact_Abort:
                Advance();
                o.SetItemType(SetOnOffItemType.XactAbort);
                break;
            case TokenId.Numeric_Roundabort:
                Advance();
                o.SetItemType(SetOnOffItemType.NumericRoundAbort);
                break;
            default:
                return false;
        }
        // This line is reached only after one of the cases has advanced, so the range covers just
        // the option keyword, for example the single token NOCOUNT.
        o.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The caller must already have checked the leading keyword, because it is consumed without
    /// inspection. The accepted form is keyword [ 'string' [ WITH NOWAIT ] ]. With no string
    /// literal after the keyword it still succeeds and Body stays unset; WITH is looked for only
    /// after a string, so keyword WITH NOWAIT with no string leaves WITH unconsumed.
    /// </summary>
    private bool ParseSetUserStatement(out StatementWithChild wfs)
    {
        wfs = new StatementWithChild(LookAheadToken.TextRange);

        Advance();

        if (GetLookAheadTokenKind() == TokenId.StringLiteral)
        {
            QuotedStringLiteral delay;
            // A failure here returns at once, and the keyword consumed above is not given back.
            if (!ParseStringLiteral(out delay))
                return false;
            wfs.Body = delay;

            // Matches WITH keyword if found...
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                Advance();
                // Once WITH is consumed, NOWAIT is mandatory: WITH followed by anything else fails
                // the whole option instead of leaving WITH for the caller.
                if (!TryConsumeToken(TokenId.Nowait))
                    return false;

                // set WITH NOWAIT.
                wfs.SetEnabledFlag(true);
            }
        }
        // For the keyword alone the range is that one token; for keyword 'msg' WITH NOWAIT it
        // reaches NOWAIT.
        wfs.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Has the same shape as ParseSetUserStatement without the string: it consumes the unchecked
    /// leading keyword, then an optional WITH STATISTICS. The returned node carries only its range,
    /// so success means only that the tokens matched.
    /// </summary>
    private bool ParseOptionalWith(out NoOpStatement ts)
    {
        ts = new NoOpStatement(LookAheadToken.TextRange);

        Advance();
        // Matches WITH keyword if found...
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            // WITH commits the parser: any token other than STATISTICS after it makes the method
            // fail.
            if (!TryConsumeToken(TokenId.Statistics))
                return false;
        }
        ts.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts at most one leading +, - or ~, followed by a value that ParseKeyword reads into a
    /// NumericLiteral. For -5 the minus is consumed, type becomes Negative, and the result is a
    /// UnaryExpression3 whose Operand is the literal 5 and whose range starts at the minus. For
    /// plain 5 the literal itself is returned with no wrapper.
    /// </summary>
    private bool ParseSignedExpression(out SqlExpression e)
    {
        e = null;
        UnaryOperatorType type;
        Token firstToken = LookAheadToken;
        int startOff = firstToken.StartOffset;
        // Invalid means no sign was seen, and it later decides whether the literal is wrapped.
        type = UnaryOperatorType.Invalid;

        // The table is indexed by token id, and a nonzero entry marks a token that can begin a
        // unary arithmetic expression. Only the three sign tokens are handled below, so any other
        // token the table flags makes the method fail instead of falling through to the literal.
        if (unary_arithmetic_expressionSTARTS[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Addition: // +
                    Advance();
                    type = UnaryOperatorType.Positive;
                    break;
                case TokenId.Subtraction: // -
                    Advance();
                    type = UnaryOperatorType.Negative;
                    break;
                case TokenId.BitwiseNot: // ~
                    Advance();
                    type = UnaryOperatorType.BitwiseNot;
                    break;
                default:
                    return false;
            }
        }

        NumericLiteral sets;
        if (!ParseKeyword(out sets))
            return false;

        e = sets;
        // startOff was captured before the sign was consumed, so RangeFrom(startOff) makes the
        // wrapper begin at the sign rather than at the literal.
        if (type != UnaryOperatorType.Invalid)
        {
            var u = new UnaryExpression3(RangeFrom(startOff)) { Operand = e };
            u.SetOperatorType(type);
            e = u;
        }

        // Applied to whichever node is returned, the bare literal or the wrapper, so both end at
        // the last token read.
        e.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Matches ParseSignedExpression except that the value after the optional sign comes from
    /// ParseLiteralExpression as a NamedNode operand. The sign handling is duplicated in the two
    /// methods, so they behave alike only if both are edited together.
    /// </summary>
    private bool ParseSignedOperand(out SqlExpression e)
    {
        e = null;
        UnaryOperatorType type;
        Token firstToken = LookAheadToken;
        int startOff = firstToken.StartOffset;
        type = UnaryOperatorType.Invalid;

        // Same gate as in ParseSignedExpression: a flagged token other than +, - or ~ returns
        // false with nothing consumed.
        if (unary_arithmetic_expressionSTARTS[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Addition: // +
                    Advance();
                    type = UnaryOperatorType.Positive;
                    break;
                case TokenId.Subtraction: // -
                    Advance();
                    type = UnaryOperatorType.Negative;
                    break;
                case TokenId.BitwiseNot: // ~
                    Advance();
                    type = UnaryOperatorType.BitwiseNot;
                    break;
                default:
                    return false;
            }
        }

        NamedNode fc;
        if (!ParseLiteralExpression(out fc))
            return false;

        e = fc;
        // With no sign, fc is returned unwrapped; with -x it becomes a Negative UnaryExpression3
        // spanning from the sign to the end of x.
        if (type != UnaryOperatorType.Invalid)
        {
            var u = new UnaryExpression3(RangeFrom(startOff)) { Operand = e };
            u.SetOperatorType(type);
            e = u;
        }

        e.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads the size as an expression from ParseOrExpression, followed by an optional unit. Only
    /// KB, MB and GB are accepted here, while ParseSizeUnit also takes TB. For 10 MB,
    /// SizeExpression is 10 and the type is MB; 10 alone succeeds with no unit set.
    /// </summary>
    private bool ParseSizeSpecification(out SizeSpecNode n)
    {
        n = new SizeSpecNode(LookAheadToken.TextRange);

        SqlExpression v;
        if (!ParseOrExpression(out v))
            return false;
        n.SizeExpression = v;
        // The unit table decides whether a unit is present. If it flags a token that is not one of
        // the three cases below, the method returns false after the size expression has already
        // been consumed.
        if (size_unitSTARTS[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Kb:
                    Advance();
                    n.SetSizeSpecType(SizeSpecType.KB);
                    break;
                case TokenId.Mb:
                    Advance();
                    n.SetSizeSpecType(SizeSpecType.MB);
                    break;
                case TokenId.Gb:
                    Advance();
                    n.SetSizeSpecType(SizeSpecType.GB);
                    break;
                default: return false;
            }
        }
        n.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Maps a single unit keyword to SizeUnit without building a node or tracking offsets. On
    /// failure nothing is consumed and u stays Invalid, so callers can test either the return value
    /// or the Invalid value.
    /// </summary>
    private bool ParseSizeUnit(out SizeUnit u)
    {
        u = SizeUnit.Invalid;

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Kb:
                Advance();
                u = SizeUnit.kB;
                break;
            case TokenId.Mb:
                Advance();
                u = SizeUnit.MB;
                break;
            case TokenId.Gb:
                Advance();
                u = SizeUnit.GB;
                break;
            case TokenId.Tb:
                Advance();
                u = SizeUnit.TB;
                break;
            default:
                return false;
        }

        return true;
    }

    /// <summary>
    /// Parses one item of an option list, recursively. It accepts name = ( item, item, ... ), name
    /// = expression, a bare name, or a bare expression. For A = (B = 1, C = 2) the node has
    /// FirstChild A and two child nodes, each with a name in FirstChild and its literal in
    /// SecondChild. Each parenthesised list recurses, so nesting depth is bounded only by the call
    /// stack.
    /// </summary>
    private bool ParseOptionAssignment(out ChildBlockNode n)
    {
        n = new ChildBlockNode(LookAheadToken.TextRange);

        // An identifier is always taken as the option name here. If no = follows it, the item ends
        // after the name and any following tokens are left for the caller.
        if (AheadIsIdentifier())
        {
            SimpleName id;
            if (!ParseIdentifier2(out id))
                return false;
            n.FirstChild = id;
            if (GetLookAheadTokenKind() == TokenId.Equality) // =
            {
                Advance();
                if (GetLookAheadTokenKind() == TokenId.OpenParen) // (
                {
                    Advance();
                    ChildBlockNode i;
                    // The list holds one or more comma-separated items, each parsed by this same
                    // method, so an item may itself be a name = (...) list.
                    if (!ParseOptionAssignment(out i))
                        return false;
                    n.ChildNodes.Add(i);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        ChildBlockNode i2;
                        if (!ParseOptionAssignment(out i2))
                            return false;
                        n.ChildNodes.Add(i2);
                    }
                    // A missing close parenthesis fails the whole item, even though its earlier
                    // items were already added.
                    if (!TryConsumeToken(TokenId.CloseParen)) // )
                        return false;
                }
                else
                {
                    // Before the value is parsed, the lookahead must pass one of these
                    // expression-start checks; otherwise name = with no recognisable value fails.
                    if (scalar_expressionSTARTS[(int)LookAheadToken.Id] != 0 ||
                        AheadIsIdentifier() ||
                        AheadIsTableFunctionCall() ||
                        AheadIsExpressionStart() ||
                        AheadIsStatementKeyword() ||
                        AheadIsRankingFunctionCall())
                    {
                        SqlExpression se;
                        if (!ParseOrExpression(out se))
                            return false;
                        n.SecondChild = se;
                    }
                    else
                        return false;
                }
            }
        }
        else
        {
            // Same gate as after =; here it decides whether an item with no name can start at all.
            // A token that passes none of the checks fails with nothing consumed.
            if (scalar_expressionSTARTS[(int)LookAheadToken.Id] != 0 ||
                AheadIsIdentifier() ||
                AheadIsTableFunctionCall() ||
                AheadIsExpressionStart() ||
                AheadIsStatementKeyword() ||
                AheadIsRankingFunctionCall())
            {
                SqlExpression se;
                if (!ParseOrExpression(out se))
                    return false;
                n.SecondChild = se;
            }
            else
                return false;
        }
        // For a bare name the range ends at the name; for a list it ends at the closing
        // parenthesis.
        n.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Parses CASE input WHEN value THEN result ... [ELSE result] END. CASE is consumed without a
    /// check, so the caller must already have matched it. At least one WHEN/THEN pair is required,
    /// and the two lists are filled in step, so index i of each belongs to the same branch. CASE x
    /// WHEN 1 THEN 'a' WHEN 2 THEN 'b' ELSE 'c' END gives two entries in each list plus the ELSE
    /// result.
    /// </summary>
    private bool ParseSearchedCase(out CaseExpression2 n)
    {
        n = new CaseExpression2(LookAheadToken.TextRange);

        Advance(); // consume CASE

        SqlExpression inputExpression;
        if (!ParseOrExpression(out inputExpression))
            return false;
        n.ElseExpression = inputExpression;

        // The first pair is parsed outside the loop, so a CASE with no WHEN fails instead of
        // producing empty lists.
        if (!TryConsumeToken(TokenId.When))
            return false;
        SqlExpression firstWhen;
        if (!ParseOrExpression(out firstWhen))
            return false;
        n.WhenExpressions.Add(firstWhen);

        if (!TryConsumeToken(TokenId.Then))
            return false;
        SqlExpression firstThen;
        if (!ParseOrExpression(out firstThen))
            return false;
        n.ThenExpressions.Add(firstThen);

        // More pairs are read while WHEN follows; a WHEN without its THEN fails the whole
        // expression.
        while (GetLookAheadTokenKind() == TokenId.When)
        {
            Advance();
            SqlExpression whenExpression;
            if (!ParseOrExpression(out whenExpression))
                return false;
            n.WhenExpressions.Add(whenExpression);

            if (!TryConsumeToken(TokenId.Then))
                return false;
            SqlExpression thenExpression;
            if (!ParseOrExpression(out thenExpression))
                return false;
            n.ThenExpressions.Add(thenExpression);
        }
        if (GetLookAheadTokenKind() == TokenId.Else)
        {
            Advance();
            SqlExpression elseExpression;
            if (!ParseOrExpression(out elseExpression))
                return false;
            n.OperandExpression = elseExpression;
        }
        // END is mandatory, and the node's range then runs from CASE to END.
        if (!TryConsumeToken(TokenId.End))
            return false;

        n.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one rebuild option of the form KEYWORD = value and records which option it was;
    /// commas between options are left to the caller. The option type is set as soon as the keyword
    /// is consumed, so after a later failure the node already carries it. An unknown keyword
    /// returns false with nothing consumed.
    /// </summary>
    private bool ParseRebuildPartitionOption(out PartitionRebuildOptions n)
    {
        n = new PartitionRebuildOptions(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Sort_In_Tempdb:
            {
                Advance();
                n.SetSinglePartitionOption(SinglePartitionRebuildOptionType.SortInTempdb);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                OnOffOptionNode sortInTempDb;
                if (!ParseOnOffOption(out sortInTempDb))
                    return false;
                n.WaitAtLowPriority = sortInTempDb;
                break;
            }
            case TokenId.Online:
            {
                Advance();
                n.SetSinglePartitionOption(SinglePartitionRebuildOptionType.Online);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                // ONLINE takes OFF, or ON optionally followed by a parenthesised clause read by
                // ParseAbortAfterWaitStatement; any other value fails. OFF and a bare ON store no
                // value node.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Off:
                        Advance();
                        break;
                    case TokenId.On:
                        Advance();
                        // The parenthesis is optional, so ONLINE = ON can end at ON.
                        if (GetLookAheadTokenKind() == TokenId.OpenParen)
                        {
                            Advance();
                            AbortAfterWaitStatement lowPriority;
                            if (!ParseAbortAfterWaitStatement(out lowPriority))
                                return false;
                            n.DataCompression = lowPriority;
                            if (!TryConsumeToken(TokenId.CloseParen))
                                return false;
                        }
                        break;
                    default:
                        return false;
                }
                break;
            }
            case TokenId.Resumable:
            {
                Advance();
                n.SetSinglePartitionOption(SinglePartitionRebuildOptionType.Resumable);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                OnOffOptionNode resumable;
                if (!ParseOnOffOption(out resumable))
                    return false;
                n.MaxDop = resumable;
                break;
            }
            case TokenId.Max_Duration:
            {
                Advance();
                n.SetSinglePartitionOption(SinglePartitionRebuildOptionType.MaxDuration);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                SqlExpression duration;
                // The duration is a full expression. A MINUTES keyword after it is consumed but
                // not recorded, so MAX_DURATION = 30 and MAX_DURATION = 30 MINUTES give the same
                // node except for its end offset.
                if (!ParseOrExpression(out duration))
                    return false;
                n.PartitionNumber = duration;
                if (GetLookAheadTokenKind() == TokenId.Minutes)
                    Advance();
                break;
            }
            case TokenId.Maxdop:
            {
                Advance();
                n.SetSinglePartitionOption(SinglePartitionRebuildOptionType.Maxdop);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                NumericLiteral maxdop;
                // MAXDOP takes its value through ParseKeyword as a NumericLiteral, while
                // MAX_DURATION above accepts a full expression.
                if (!ParseKeyword(out maxdop))
                    return false;
                n.SortInTempDb = maxdop;
                break;
            }
            case TokenId.Data_Compression:
            {
                Advance();
                n.SetSinglePartitionOption(SinglePartitionRebuildOptionType.DataCompression);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                // Exactly one of five compression keywords must follow =, and the choice is stored
                // through SetCompressionType rather than as a child node.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.None:
                        Advance();
                        n.SetCompressionType(DataCompressionType.None);
                        break;
                    case TokenId.Row:
                        Advance();
                        n.SetCompressionType(DataCompressionType.Row);
                        break;
                    case TokenId.Page:
                        Advance();
                        n.SetCompressionType(DataCompressionType.Page);
                        break;
                    case TokenId.Columnstore:
                        Advance();
                        n.SetCompressionType(DataCompressionType.Columnstore);
                        break;
                    case TokenId.Columnstore_Archive:
                        Advance();
                        n.SetCompressionType(DataCompressionType.ColumnstoreArchive);
                        break;
                    default:
                        return false;
                }
                break;
            }
            case TokenId.Xml_Compression:
            {
                Advance();
                n.SetSinglePartitionOption(SinglePartitionRebuildOptionType.XmlCompression);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                OnOffOptionNode xmlCompression;
                if (!ParseOnOffOption(out xmlCompression))
                    return false;
                n.Resumable = xmlCompression;
                break;
            }
            default:
                return false;
        }
        n.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region ParserRulesDefinitions

    /// <summary>
    /// Dispatches on the lookahead keyword to the parser for that built-in function and returns its
    /// node as a TypedNodeBase. Each dispatched parser consumes its own keyword and arguments; only
    /// EXISTS is handled inline. Paired keywords such as PERCENTILE_CONT and PERCENTILE_DISC share
    /// one parser, because the keyword is still the lookahead when it is called. An unlisted
    /// keyword returns false with nothing consumed and n left null.
    /// </summary>
    private bool ParseFunctionCall(out TypedNodeBase n)
    {
        n = null;
        Token t;
        t = LookAheadToken;
        // startOff is used only by the inline EXISTS case, whose node is built here instead of by
        // a sub-parser.
        int startOff = t.StartOffset;

        TokenId tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            case TokenId.Cast:
                TypedPairNode castCall;
                if (!ParseCastExpression(out castCall))
                    return false;
                n = castCall;
                break;
            case TokenId.Contains:
                ContainsPredicate containsFunctionCall;
                if (!ParseContainsFunctionArguments(out containsFunctionCall))
                    return false;
                n = containsFunctionCall;
                break;
            case TokenId.Freetext:
                FreeTextFunctionNode freetextFunctionCall;
                if (!ParseFreeTextFunction(out freetextFunctionCall))
                    return false;
                n = freetextFunctionCall;
                break;
            case TokenId.Containstable:
                IndexDefinition2 containsFunctionTableExpression;
                if (!ParseContainsTableFunction(out containsFunctionTableExpression))
                    return false;
                n = containsFunctionTableExpression;
                break;
            case TokenId.Freetexttable:
                TableOptionsNode3 freetextFunctionTableExpression;
                if (!ParseFreeTextTableFunction(out freetextFunctionTableExpression))
                    return false;
                n = freetextFunctionTableExpression;
                break;
            case TokenId.Convert:
                PredicateExpression convertCall;
                if (!ParseConvertFunction(out convertCall))
                    return false;
                n = convertCall;
                break;
            case TokenId.Parse:
                HeadMiddleTailNode parseCall;
                if (!ParseParseFunction(out parseCall))
                    return false;
                n = parseCall;
                break;
            case TokenId.Try_Cast:
                HeadBodyNode tryCastCall;
                if (!ParseTryCastFunction(out tryCastCall))
                    return false;
                n = tryCastCall;
                break;
            case TokenId.Try_Convert:
                TryConvertFunction tryConvertCall;
                if (!ParseTryConvertFunction(out tryConvertCall))
                    return false;
                n = tryConvertCall;
                break;
            case TokenId.Try_Parse:
                JoinClause tryParseCall;
                if (!ParseTryParseFunction(out tryParseCall))
                    return false;
                n = tryParseCall;
                break;
            case TokenId.Left:
                BinaryTypedNode leftFunctionCall;
                if (!ParseLeftFunction(out leftFunctionCall))
                    return false;
                n = leftFunctionCall;
                break;
            case TokenId.Right:
                BinaryOperatorNode rightFunctionCall;
                if (!ParseRightFunction(out rightFunctionCall))
                    return false;
                n = rightFunctionCall;
                break;
            case TokenId.Identity:
                IdentityFunction2 identityFunctionCall;
                if (!ParseIdentityFunction(out identityFunctionCall))
                    return false;
                n = identityFunctionCall;
                break;
            case TokenId.Charindex:
                ChildFiveNode charIndexCall;
                if (!ParseCharIndexFunction(out charIndexCall))
                    return false;
                n = charIndexCall;
                break;
            case TokenId.Update:
                WrappedNode5 updateCall;
                if (!ParseUpdateFunction(out updateCall))
                    return false;
                n = updateCall;
                break;
            case TokenId.Percentile_Cont:
            case TokenId.Percentile_Disc:
                PercentileFunction percentileCall;
                if (!ParsePercentileFunction(out percentileCall))
                    return false;
                n = percentileCall;
                break;
            case TokenId.Approx_Percentile_Cont:
            case TokenId.Approx_Percentile_Disc:
                ApproxPercentileNode approxPercentileCall;
                if (!ParseApproxPercentileFunction(out approxPercentileCall))
                    return false;
                n = approxPercentileCall;
                break;
            case TokenId.Row_Number:
                AliasedNode rowNumberCall;
                if (!ParseRowNumberCall(out rowNumberCall))
                    return false;
                n = rowNumberCall;
                break;
            case TokenId.Rank:
                AstLeafNode rankCall;
                if (!ParseRankCall(out rankCall))
                    return false;
                n = rankCall;
                break;
            case TokenId.Dense_Rank:
                PlaceholderNode7 denseRankCall;
                if (!ParseDenseRankCall(out denseRankCall))
                    return false;
                n = denseRankCall;
                break;
            case TokenId.Ntile:
                WrappedOperandNode ntileCall;
                if (!ParseNtileCall(out ntileCall))
                    return false;
                n = ntileCall;
                break;
            case TokenId.Cume_Dist:
                SingleChildNode4 cumeDistCall;
                if (!ParseCumeDistCall(out cumeDistCall))
                    return false;
                n = cumeDistCall;
                break;
            case TokenId.First_Value:
                ComparisonNode2 firstValueCall;
                if (!ParseFirstValueCall(out firstValueCall))
                    return false;
                n = firstValueCall;
                break;
            case TokenId.Lag:
                ChildQuadNode lagCall;
                if (!ParseLagCall(out lagCall))
                    return false;
                n = lagCall;
                break;
            case TokenId.Last_Value:
                ColumnDefinitionNode5 lastValueCall;
                if (!ParseLastValueCall(out lastValueCall))
                    return false;
                n = lastValueCall;
                break;
            case TokenId.Lead:
                ScopedBlock leadCall;
                if (!ParseLeadCall(out leadCall))
                    return false;
                n = leadCall;
                break;
            case TokenId.Percent_Rank:
                ParenthesizedNode2 percentRankCall;
                if (!ParsePercentRankCall(out percentRankCall))
                    return false;
                n = percentRankCall;
                break;
            case TokenId.String_Agg:
                BinaryConditionNode stringAggCall;
                if (!ParseStringAggFunction(out stringAggCall))
                    return false;
                n = stringAggCall;
                break;
            case TokenId.Trim:
                TrimExpressionNode trimCall;
                if (!ParseTrimFunction(out trimCall))
                    return false;
                n = trimCall;
                break;
            // Parses EXISTS ( query ) directly: the subquery comes from ParseQueryTail, and both
            // parentheses are required. EXISTS (SELECT 1) gives a WrappedNode2 spanning from
            // EXISTS to the closing parenthesis, with the query as Inner2.
            case TokenId.Exists:
                Advance();
                if (!TryConsumeToken(TokenId.OpenParen))
                    return false;
                QueryExpressionNode aqe;
                if (!ParseQueryTail(out aqe))
                    return false;
                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
                // Token is the close parenthesis just consumed, so the range ends there.
                var exs = new WrappedNode2(new TextRange(startOff, Token.EndOffset));
                exs.Inner2 = aqe;
                n = exs;
                break;
            case TokenId.Next:
                ExpressionPairNode sequenceValueCall;
                if (!ParseNextValueFor(out sequenceValueCall))
                    return false;
                n = sequenceValueCall;
                break;
            case TokenId.DollarPartition:
                SubqueryStatement partitionFunctionCall;
                if (!ParsePartitionFunctionCall(out partitionFunctionCall))
                    return false;
                n = partitionFunctionCall;
                break;
            case TokenId.Isjson:
                ParenthesizedNode5 isjsonCall;
                if (!ParseIsJsonFunction(out isjsonCall))
                    return false;
                n = isjsonCall;
                break;
            case TokenId.Json_Object:
                EntryListNode jsonObjectCall;
                if (!ParseJsonObjectCall(out jsonObjectCall))
                    return false;
                n = jsonObjectCall;
                break;
            default:
                return false;
        }

        // Applied after every case, so each returned node ends at the last token consumed,
        // whichever parser built it.
        n.EndOffset = Token.EndOffset;
        return true;
    }
    #endregion
}
