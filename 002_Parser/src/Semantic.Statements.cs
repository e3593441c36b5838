using System.Collections.Generic;

using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.SqlServer;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Parses a declaration made of a name, an optional AS, a data type, an optional NOT NULL or
    /// NULL, and an optional = followed by an initial value. For example, tokens for a name, AS,
    /// int, = and 5 fill Identifier, DataType and Value, and leave nullability untouched. On a
    /// false return the out node is still non-null but only partly filled.
    /// </summary>
    private bool ParseTableSourceWithAlias(out DeclaredTypeNode dtn)
    {
        // The start token is captured before anything is consumed, so the node's range begins at
        // the name.
        Token dtn1 = LookAheadToken;

        dtn = new DeclaredTypeNode(dtn1.TextRange);

        if (!ParseTextKeyword(out SimpleName name))
        {
            return false;
        }

        dtn.Identifier = name;

        // AS is optional, so the forms with and without AS produce identical nodes.
        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
        }

        if (!ParseDataType(out DataTypeSpecifier dataType))
        {
            return false;
        }

        dtn.DataType = dataType;

        // Only NOT and NULL are examined here; any other token is left unconsumed and control
        // falls through to the check for an initial value.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Not:
                Advance();

                // NOT must be followed directly by NULL; NOT on its own fails the whole
                // declaration.
                if (!TryConsumeToken(TokenId.Null))
                {
                    return false;
                }

                dtn.SetIsNullable(true);
                break;
            case TokenId.Null:
                Advance();
                dtn.SetIsNullable(false);
                break;
        }

        // The Equality token introduces the value, and ParseOrExpression reads a full OR-level
        // expression, so something like a OR b is kept as one Value.
        if (GetLookAheadTokenKind() == TokenId.Equality)
        {
            Advance();

            if (!ParseOrExpression(out SqlExpression value))
            {
                return false;
            }

            dtn.Value = value;
        }

        // Token is the last consumed token, so the span ends at the value, the nullability keyword
        // or the type, whichever came last.
        dtn.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses one option: MEMORY_OPTIMIZED = ON|OFF, DURABILITY = SCHEMA_AND_DATA|SCHEMA_ONLY, or
    /// SYSTEM_VERSIONING = OFF|ON with an optional parenthesized list of temporal options. The
    /// chosen kind is recorded through SetOptionType before the rest of the option is validated, so
    /// a failed parse can still carry a kind.
    /// </summary>
    private bool ParseMemoryTableOption(out MemoryOptionNode mon)
    {
        Token mon1 = LookAheadToken;

        mon = new MemoryOptionNode(mon1.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Memory_Optimized:
                Advance();
                mon.SetOptionType(MemoryTableOptionType.MemoryOptimized);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // The ON/OFF value is parsed by ParseOnOffOption and stored in Size.
                if (!ParseOnOffOption(out OnOffOptionNode onOff))
                {
                    return false;
                }

                mon.Size = onOff;
                break;
            case TokenId.Durability:
                Advance();
                mon.SetOptionType(MemoryTableOptionType.Durability);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // Only these two durability keywords are accepted after the equals sign; any other
                // token fails.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Schema_And_Data:
                    case TokenId.Schema_Only:
                        Advance();
                        break;
                    default:
                        return false;
                }

                break;
            case TokenId.System_Versioning:
                Advance();
                mon.SetOptionType(MemoryTableOptionType.SetSystemVersioning);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Off:
                        Advance();
                        break;
                    case TokenId.On:
                        Advance();

                        // The parenthesized list is optional, so SYSTEM_VERSIONING = ON on its own
                        // is complete.
                        if (GetLookAheadTokenKind() == TokenId.OpenParen)
                        {
                            Advance();

                            if (!ParseTemporalTableOption(out PeriodDefinition pd1))
                            {
                                return false;
                            }

                            mon.Options.Add(pd1);

                            // Each comma triggers one more ParseTemporalTableOption call. For
                            // example, a list of two options separated by one comma leaves two
                            // entries in Options, in source order.
                            while (GetLookAheadTokenKind() == TokenId.Comma)
                            {
                                Advance();

                                if (!ParseTemporalTableOption(out PeriodDefinition pd2))
                                {
                                    return false;
                                }

                                mon.Options.Add(pd2);
                            }

                            // The list must close with a parenthesis; for example, a semicolon
                            // where it is expected fails the option.
                            if (!TryConsumeToken(TokenId.CloseParen))
                            {
                                return false;
                            }
                        }

                        break;
                    default:
                        return false;
                }

                break;
            // An unrecognized leading token fails before anything is consumed, so the cursor still
            // sits on that token.
            default:
                return false;
        }

        mon.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parse the <see cref="MergeAction"/> syntax.
    /// </summary>
    /// <param name="mam">The output MergeAction.</param>
    /// <returns>True if the parse succeeds, false if there is a syntax error.</returns>
    /// <remarks>
    /// Syntax:
    /// <code>
    /// &lt;merge_matched&gt; ::= 
    ///     { DELETE | UPDATE SET &lt; set_clause_item &gt; [ , ...n ] }
    /// 
    /// &lt;merge_matched&gt; ::= 
    ///     [ WHEN MATCHED [ AND &lt; search_condition &gt; ]
    ///     THEN { &lt; merge_matched &gt; } ]
    /// </code>
    /// </remarks>
    private bool ParseMergeAction(out MergeAction mam)
    {
        // The node starts at the DELETE or UPDATE keyword that selects the action.
        mam = new MergeAction(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Delete:
                Advance();
                mam.SetMatchedType(MergeMatchedType.Delete);
                break;
            case TokenId.Update:
                {
                    Advance();

                    // UPDATE must be followed immediately by SET.
                    if (!TryConsumeToken(TokenId.Set))
                    {
                        return false;
                    }

                    // At least one assignment is required. The matched type becomes Set only after
                    // the first assignment parses, so a failure here leaves the type unset.
                    if (!ParseCompoundAssignment(out AssignmentNode5 sci1))
                    {
                        return false;
                    }

                    mam.Actions.Add(sci1);
                    mam.SetMatchedType(MergeMatchedType.Set);

                    // Further assignments follow commas. For example, UPDATE SET a = 1, b = 2
                    // leaves two entries in Actions.
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseCompoundAssignment(out AssignmentNode5 sci2))
                        {
                            return false;
                        }

                        mam.Actions.Add(sci2);
                    }

                    break;
                }
            // Any other keyword fails without consuming it.
            default:
                return false;
        }

        mam.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parse the <see cref="MergeWhenClause"/> syntax.
    /// </summary>
    /// <param name="mraw">
    /// The output MergeWhenClause.
    /// </param>
    /// <returns>
    /// True if the parse succeeds, false if there is a syntax error.
    /// </returns>
    /// <remarks>
    /// Syntax:
    /// <code>
    /// &lt;merge_matched&gt; ::= 
    ///     [ WHEN MATCHED [ AND &lt;search_condition&gt; ]
    ///     THEN { &lt; merge_matched &gt; } ]
    /// </code>
    /// </remarks>
    private bool ParseMergeWhenClause(out MergeWhenClause mraw)
    {
        // The start token, normally WHEN, fixes where the clause's range begins.
        Token mraw1 = LookAheadToken;

        mraw = new MergeWhenClause(mraw1.TextRange);

        // The first token is consumed as WHEN without checking it, so callers must place the
        // cursor on WHEN.
        Advance();

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Matched:
                Advance();

                mraw.SetMatchType(MergeMatchType.Matched);

                // The optional AND search condition of a MATCHED clause is stored in ThenAction.
                if (GetLookAheadTokenKind() == TokenId.And)
                {
                    Advance();

                    if (!ParseOrExpression(out SqlExpression be))
                    {
                        return false;
                    }

                    mraw.ThenAction = be;
                }

                if (!TryConsumeToken(TokenId.Then))
                {
                    return false;
                }

                // One action is required after THEN.
                if (!ParseMergeAction(out MergeAction mam))
                {
                    return false;
                }

                mraw.MatchedActions.Add(mam);

                // More actions are read while the next token is DELETE or UPDATE. For example,
                // THEN UPDATE SET a = 1 DELETE yields two MatchedActions; the parser does not
                // limit how many are chained.
                while (GetLookAheadTokenKind() == TokenId.Delete
                    || GetLookAheadTokenKind() == TokenId.Update)
                {
                    if (!ParseMergeAction(out MergeAction ma))
                    {
                        return false;
                    }

                    mraw.MatchedActions.Add(ma);
                }

                break;
            // NOT must be followed by MATCHED.
            case TokenId.Not:
                Advance();

                if (!TryConsumeToken(TokenId.Matched))
                {
                    return false;
                }

                // NotMatchedByTarget is set before BY is examined. That way, a plain WHEN NOT
                // MATCHED and WHEN NOT MATCHED BY TARGET end with the same type.
                mraw.SetMatchType(MergeMatchType.NotMatchedByTarget);

                if (GetLookAheadTokenKind() == TokenId.By)
                {
                    Advance();

                    // After BY, only TARGET or SOURCE is accepted; SOURCE overrides the type set
                    // above, and any other token fails.
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Target:
                            Advance();
                            break;
                        case TokenId.Source:
                            Advance();
                            mraw.SetMatchType(MergeMatchType.NotMatchedBySource);
                            break;
                        default:
                            return false;
                    }
                }

                // The optional AND condition of a NOT MATCHED clause is stored in ElseAction, not
                // in ThenAction.
                if (GetLookAheadTokenKind() == TokenId.And)
                {
                    Advance();

                    if (!ParseOrExpression(out SqlExpression be))
                    {
                        return false;
                    }

                    mraw.ElseAction = be;
                }

                if (!TryConsumeToken(TokenId.Then))
                {
                    return false;
                }

                // The type decides the action grammar. BY TARGET (explicit or implied) takes an
                // INSERT action stored in Condition; BY SOURCE takes DELETE or UPDATE actions,
                // like a MATCHED clause.
                if (mraw.GetMatchType() == MergeMatchType.NotMatchedByTarget)
                {
                    if (!ParseMergeInsertAction(out MergeNotMatchedClause manmbt))
                    {
                        return false;
                    }

                    mraw.Condition = manmbt;
                }
                else
                {
                    if (!ParseMergeAction(out MergeAction mam2))
                    {
                        return false;
                    }

                    mraw.NotMatchedActions.Add(mam2);

                    // This loop chains further DELETE or UPDATE actions the same way as the
                    // MATCHED branch, but stores them in NotMatchedActions.
                    while (GetLookAheadTokenKind() == TokenId.Delete
                        || GetLookAheadTokenKind() == TokenId.Update)
                    {
                        if (!ParseMergeAction(out MergeAction ma))
                        {
                            return false;
                        }

                        mraw.NotMatchedActions.Add(ma);
                    }
                }

                break;
            default:
                return false;
        }

        // EndOffset falls on the last consumed token of the final action.
        mraw.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parse the <see cref="MergeNotMatchedClause"/> syntax.
    /// </summary>
    /// <param name="manmbt">
    /// The output MergeNotMatchedClause.
    /// </param>
    /// <returns>
    /// True if the parse succeeds, false if there is a syntax error.
    /// </returns>
    /// <remarks>
    /// Syntax:
    /// <code>
    /// &lt;merge_not_matched&gt; ::= 
    /// { 
    ///     INSERT [ ( column_list ) ] 
    ///     { VALUES ( values_list ) | DEFAULT VALUES } 
    /// } 
    /// </code>
    /// </remarks>
    private bool ParseMergeInsertAction(out MergeNotMatchedClause manmbt)
    {
        // The node starts at the INSERT keyword.
        manmbt = new MergeNotMatchedClause(LookAheadToken.TextRange);

        // The INSERT keyword is consumed without checking it, so the caller must already be
        // positioned on it.
        Advance();

        // The column list is optional; when present, it holds one or more multi-part names
        // separated by commas, and it must be closed.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode ci1))
            {
                return false;
            }

            manmbt.Columns.Add(ci1);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode ci2))
                {
                    return false;
                }

                manmbt.Columns.Add(ci2);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        // After the optional column list, exactly one of DEFAULT VALUES or VALUES ( ... ) must
        // follow.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Default:
                Advance();

                // DEFAULT must be followed by VALUES; the type is recorded only after both
                // keywords are consumed.
                if (!TryConsumeToken(TokenId.Values))
                {
                    return false;
                }

                manmbt.SetMergeNotMatchedType(MergeNotMatchedType.DefaultValues);
                break;
            case TokenId.Values:
                Advance();
                manmbt.SetMergeNotMatchedType(MergeNotMatchedType.Values);

                if (!TryConsumeToken(TokenId.OpenParen))
                {
                    return false;
                }

                // The value list goes into Actions. For example, INSERT (a, b) VALUES (1, 2) gives
                // two Columns and two Actions; the two counts are not compared here.
                if (!ParseExpressionList(out List<SqlExpression> sl1))
                {
                    return false;
                }

                manmbt.Actions.AddRange(sl1);

                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }

                break;
            default:
                return false;
        }

        manmbt.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parse the <see cref="MergeStatement8"/> syntax.
    /// </summary>
    /// <param name="ms">
    /// The output MergeStatement8.
    /// </param>
    /// <returns>
    /// True if the parse succeeds, false if there is a syntax error.
    /// </returns>
    /// <remarks>
    /// Syntax:
    /// <code>
    /// &lt;merge_specification&gt; ::= 
    /// {
    ///  [ top_clause ]    
    ///  [ INTO ] &lt;target_specification&gt; 
    ///  USING &lt;tableref&gt; ON &lt;search_condition&gt; 
    ///  &lt;match_conditions&gt; 
    ///  [ &lt;output_clause&gt; ]
    ///  &lt;mergeoption&gt; 
    /// }
    /// &lt;target_specification&gt; ::= [ database_name . schema_name . | schema_name. ] target_table [ [ AS ] table_alias]
    /// &lt;match_conditions&gt; ::= { &lt;merge_matched&gt; } [ n ] [ &lt;merge_not_matched&gt; ] 
    /// &lt;merge_matched&gt; ::= [ WHEN MATCHED [ AND &lt;search_condition&gt; ] THEN { &lt; merge_matched &gt; } ] 
    /// &lt;merge_matched&gt; ::= { DELETE | UPDATE SET &lt; set_clause_item &gt; [ ,...n ] }
    /// &lt;merge_not_matched&gt; ::= { INSERT [ ( column_list ) ] VALUES ( values_list ) | DEFAULT VALUES } 
    /// </code>
    /// </remarks>
    private bool ParseMergeStatement(out MergeStatement8 ms)
    {
        // The node starts at the MERGE keyword.
        Token ms1 = LookAheadToken;
        ms = new MergeStatement8(ms1.TextRange);

        // The leading keyword is consumed without checking it, so the caller must position the
        // cursor on MERGE.
        Advance();

        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            // A TOP clause is parsed only when TOP is next, and its node is stored in WhenMatched.
            if (!ParseTopClause(out ToggleOptionNode trf))
            {
                return false;
            }

            ms.WhenMatched = trf;
        }

        if (GetLookAheadTokenKind() == TokenId.Into)
        {
            Advance();
        }

        // The target name is required and is stored in Source.
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode sn))
        {
            return false;
        }

        ms.Source = sn;

        // Table hints introduced by WITH are parsed as a parenthesized option list and stored in
        // WhenNotMatched.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            if (!ParseParenthesizedOptionList(out WithOptions thl))
            {
                return false;
            }

            ms.WhenNotMatched = thl;
        }

        // If USING does not come next, an alias must: an optional AS followed by either an
        // identifier or a TempVar token. Anything else fails, so a bare AS before USING is
        // rejected.
        if (!AheadIsTokenSequence(TokenId.Using))
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }

            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier2(out SimpleName iove1))
                {
                    return false;
                }

                // The alias, from either branch, is stored in Subquery.
                ms.Subquery = iove1;
            }
            else if (GetLookAheadTokenKind() == TokenId.TempVar)
            {
                if (!ParseIdentifier3(out SimpleName iove2))
                {
                    return false;
                }

                ms.Subquery = iove2;
            }
            else
            {
                return false;
            }
        }

        if (!TryConsumeToken(TokenId.Using))
        {
            return false;
        }

        // The source after USING is a full table source and is stored in Predicate.
        if (!ParseTableSource(out TableSourceNode tr))
        {
            return false;
        }

        ms.Predicate = tr;

        if (!TryConsumeToken(TokenId.On))
        {
            return false;
        }

        // The ON search condition is stored in Alias.
        if (!ParseOrExpression(out SqlExpression be))
        {
            return false;
        }

        ms.Alias = be;

        // At least one WHEN clause is required. The first is parsed without checking for WHEN,
        // because ParseMergeWhenClause consumes whatever token comes next as that keyword.
        if (!ParseMergeWhenClause(out MergeWhenClause mmwc1))
        {
            return false;
        }

        ms.Actions.Add(mmwc1);

        // Further clauses are parsed while WHEN follows. Their number, kind and order are not
        // checked, so duplicate MATCHED clauses are accepted.
        while (GetLookAheadTokenKind() == TokenId.When)
        {
            if (!ParseMergeWhenClause(out MergeWhenClause mmwc2))
            {
                return false;
            }

            ms.Actions.Add(mmwc2);
        }

        // The trailing clauses are each checked once, in the fixed order FOR, OUTPUT, OPTION. A
        // clause written out of that order is left unconsumed and the method still returns true.
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            if (!ParseForClause(out ForClauseNode oh))
            {
                return false;
            }

            ms.Filter = oh;
        }

        if (GetLookAheadTokenKind() == TokenId.Output)
        {
            if (!ParseIntoClause(out MultiListNode oc))
            {
                return false;
            }

            // The OUTPUT clause, parsed by ParseIntoClause, is stored in Ordering.
            ms.Ordering = oc;
        }

        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            if (!ParseOptionClause(out OptionClause oc1))
            {
                return false;
            }

            ms.QueryOption = oc1;
        }

        // EndOffset covers the last clause that was parsed, whether that is a WHEN clause or a
        // trailing option.
        ms.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes the leading keyword, requires TO, then reads one or more backup devices separated
    /// by commas. For example, TO followed by two comma-separated devices leaves two Entries.
    /// </summary>
    private bool ParseListStatement(out EntriesNode entries)
    {
        entries = new EntriesNode(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.To))
        {
            return false;
        }

        // At least one device is required after TO.
        if (!ParseBackupDevice(out BackupDeviceNode device1))
        {
            return false;
        }

        entries.Entries.Add(device1);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseBackupDevice(out BackupDeviceNode device2))
            {
                return false;
            }

            entries.Entries.Add(device2);
        }

        entries.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses either ADD IP ( 'string' ) or PORT = number. The string goes to FirstOption and the
    /// number to SecondOption, so exactly one of the two is set on success.
    /// </summary>
    private bool ParseListenerChange(out ListenerOptionClause loc)
    {
        loc = new ListenerOptionClause(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Add:
                Advance();

                if (!TryConsumeToken(TokenId.Ip))
                {
                    return false;
                }

                // The option type is set before the parenthesis and string are validated, so a
                // failed parse can still report AddIp.
                loc.SetOptionType(ModifyListenerOptionType.AddIp);

                if (!TryConsumeToken(TokenId.OpenParen))
                {
                    return false;
                }

                if (!ParseStringLiteral(out QuotedStringLiteral address))
                {
                    return false;
                }

                loc.FirstOption = address;

                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }

                break;
            case TokenId.Port:
                Advance();
                loc.SetOptionType(ModifyListenerOptionType.Port);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // The port value is read through ParseKeyword as a NumericLiteral; a non-numeric
                // token fails.
                if (!ParseKeyword(out NumericLiteral port))
                {
                    return false;
                }

                loc.SecondOption = port;
                break;
            default:
                return false;
        }

        loc.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes the current token without checking it, wraps its text and range in a NamedLiteral,
    /// and always returns true. Callers must confirm that a MoneyLiteral token is next, as
    /// ParseLiteralExpression does.
    /// </summary>
    private bool ParseMoneyLiteral(out NamedLiteral nl)
    {
        Advance();

        nl = new NamedLiteral(TokenText, Token.TextRange);

        nl.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses two multi-part names joined by TO into First and Second. Nothing is advanced first,
    /// so the cursor must already sit on the first name.
    /// </summary>
    private bool ParseRangeExpression(out PairNode7 range)
    {
        range = new PairNode7(LookAheadToken.TextRange);

        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode first))
        {
            return false;
        }

        range.First = first;

        if (!TryConsumeToken(TokenId.To))
        {
            return false;
        }

        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode second))
        {
            return false;
        }

        range.Second = second;
        range.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes the function keyword, then requires exactly one parenthesized expression, stored in
    /// Operand. A second argument fails at the closing-parenthesis check because a comma is found
    /// instead.
    /// </summary>
    private bool ParseNtileCall(out WrappedOperandNode won)
    {
        won = new WrappedOperandNode(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseOrExpression(out SqlExpression operand))
        {
            return false;
        }

        won.Operand = operand;

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // The OVER clause is optional and is stored in Body when present.
        if (GetLookAheadTokenKind() == TokenId.Over)
        {
            if (!ParseOverClause(out FourPartNode overClause))
            {
                return false;
            }

            won.Body = overClause;
        }

        won.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes exactly one token of any kind and always succeeds; the node spans just that token.
    /// </summary>
    private bool ParseKeywordOption(out EmptyTypedNode etn)
    {
        etn = new EmptyTypedNode(LookAheadToken.TextRange);

        Advance();

        etn.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Dispatches on the literal token kind and returns the node typed as NamedNode. Integer, hex,
    /// real and money literals each use their own parser.
    /// </summary>
    private bool ParseLiteralExpression(out NamedNode literal)
    {
        // The out value starts null, and the default branch returns false with it still null, so
        // callers must not use it after a failure.
        literal = null;

        switch (GetLookAheadTokenKind())
        {
            case TokenId.IntegerLiteral:
                if (!ParseKeyword(out NumericLiteral integer))
                {
                    return false;
                }

                literal = integer;
                break;
            case TokenId.HexIntegerLiteral:
                // Hex integers are read through the ParseStringLiteral overload that produces a
                // NamedNode3, not through the numeric parser.
                if (!ParseStringLiteral(out NamedNode3 hex))
                {
                    return false;
                }

                literal = hex;
                break;
            case TokenId.RealLiteral:
                if (!ParseRealLiteral(out RealLiteral2 real))
                {
                    return false;
                }

                literal = real;
                break;
            case TokenId.MoneyLiteral:
                if (!ParseMoneyLiteral(out NamedLiteral money))
                {
                    return false;
                }

                literal = money;
                break;
            default:
                return false;
        }

        literal.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes the opening brace without checking it, then requires one of fn, d, t or ts followed
    /// by its operand and a closing brace. For example, an escape with d and a quoted string yields
    /// type Date with the string in RightOperand.
    /// </summary>
    private bool ParseOdbcLiteral(out OdbcExpressionNode oen)
    {
        oen = new OdbcExpressionNode(LookAheadToken.TextRange);

        Advance();

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Fn:
                Advance();
                oen.SetExpressionType(OdbcExpressionType.Function);

                // Only the function form stores into LeftOperand; the date, time and timestamp
                // forms store their string in RightOperand.
                if (!ParseQueryOptions(out QueryOptionsNode function))
                {
                    return false;
                }

                oen.LeftOperand = function;
                break;
            case TokenId.D:
                Advance();
                oen.SetExpressionType(OdbcExpressionType.Date);

                if (!ParseStringLiteral(out QuotedStringLiteral date))
                {
                    return false;
                }

                oen.RightOperand = date;
                break;
            case TokenId.T:
                Advance();
                oen.SetExpressionType(OdbcExpressionType.Time);

                if (!ParseStringLiteral(out QuotedStringLiteral time))
                {
                    return false;
                }

                oen.RightOperand = time;
                break;
            case TokenId.Ts:
                Advance();
                oen.SetExpressionType(OdbcExpressionType.TimeStamp);

                if (!ParseStringLiteral(out QuotedStringLiteral timeStamp))
                {
                    return false;
                }

                oen.RightOperand = timeStamp;
                break;
            default:
                return false;
        }

        // The closing brace is required after every form, so an escape missing it fails even when
        // its content parsed.
        if (!TryConsumeToken(TokenId.CloseBrace))
        {
            return false;
        }

        oen.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes OFFSET, reads the offset expression into Left, and requires ROW or ROWS, then
    /// handles an optional FETCH part. For example, OFFSET 10 ROWS FETCH NEXT 5 ROWS ONLY sets Left
    /// to 10 and Right to 5; without FETCH, Right stays unset.
    /// </summary>
    private bool ParseOffsetFetchClause(out OperandPairNode22 ofc)
    {
        ofc = new OperandPairNode22(LookAheadToken.TextRange);

        Advance();

        if (!ParseOrExpression(out SqlExpression offset))
        {
            return false;
        }

        ofc.Left = offset;

        // RowOrRowsTokens is indexed by token id, and a zero entry means the token is not accepted
        // here. This lets ROW and ROWS share one check instead of two comparisons.
        if (RowOrRowsTokens[(int)LookAheadToken.Id] == 0)
        {
            return false;
        }

        Advance();

        if (GetLookAheadTokenKind() == TokenId.Fetch)
        {
            Advance();

            // FirstOrNextTokens works the same way: a nonzero entry accepts FIRST or NEXT, which
            // are consumed but not recorded on the node.
            if (FirstOrNextTokens[(int)LookAheadToken.Id] == 0)
            {
                return false;
            }

            Advance();

            if (!ParseOrExpression(out SqlExpression fetch))
            {
                return false;
            }

            ofc.Right = fetch;

            if (RowOrRowsTokens[(int)LookAheadToken.Id] == 0)
            {
                return false;
            }

            Advance();

            // The fetch part must end with ONLY.
            if (!TryConsumeToken(TokenId.Only))
            {
                return false;
            }
        }

        ofc.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes the leading keyword, then takes either PRIMARY or an identifier as Upper, and an
    /// optional parenthesized identifier as Lower.
    /// </summary>
    private bool ParseKeyReference(out RangePairNode rpn)
    {
        rpn = new RangePairNode(LookAheadToken.TextRange);

        Advance();

        if (GetLookAheadTokenKind() == TokenId.Primary)
        {
            Advance();
            // PRIMARY is a keyword rather than an identifier, so its text and range are wrapped in
            // a SimpleName directly.
            rpn.Upper = new SimpleName(TokenText, Token.TextRange);
        }
        else if (AheadIsIdentifier())
        {
            if (!ParseIdentifier2(out SimpleName upper))
            {
                return false;
            }

            rpn.Upper = upper;
        }
        else
        {
            return false;
        }

        // The parenthesized part is optional but, when opened, must hold exactly one identifier
        // and a closing parenthesis.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (!ParseIdentifier2(out SimpleName lower))
            {
                return false;
            }

            rpn.Lower = lower;

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        rpn.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Accepts only ON or OFF and records which one it was; any other token fails without being
    /// consumed.
    /// </summary>
    private bool ParseOnOffOption(out OnOffOptionNode oon)
    {
        Token oon1 = LookAheadToken;

        oon = new OnOffOptionNode(oon1.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Off:
                Advance();
                oon.SetOnOff(OnOffType.Off);
                break;
            case TokenId.On:
                Advance();
                oon.SetOnOff(OnOffType.On);
                break;
            default:
                return false;
        }

        oon.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes the leading keyword, then dispatches on the next token. MASTER and SYMMETRIC go to
    /// their own parsers, which are entered with the cursor still on that keyword. Anything else is
    /// handed to ParseSecurityStatement when the token is marked in SecurityNameStartTokens or is
    /// an identifier.
    /// </summary>
    private bool ParseOpenStatement(out Statement stmt)
    {
        stmt = null;

        Advance();

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Master:
                if (!ParseMasterKeyStatement(out MasterKeyStatement masterKey))
                {
                    return false;
                }

                stmt = masterKey;
                break;
            case TokenId.Symmetric:
                if (!ParseSymmetricKeyStatement(out DecryptionClauseStatement symmetricKey))
                {
                    return false;
                }

                stmt = symmetricKey;
                break;
            default:
                // SecurityNameStartTokens is indexed by token id; a nonzero entry marks a token
                // that may begin a security name, and those are checked alongside plain
                // identifiers.
                if (SecurityNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
                {
                    if (!ParseSecurityStatement(out NegatableStatement security))
                    {
                        return false;
                    }

                    stmt = security;
                }
                else
                {
                    return false;
                }

                break;
        }

        // Every path that reaches this line has assigned stmt, so it is non-null here.
        stmt.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses an optional GLOBAL followed by a name, which can be an identifier, a LocalVar token
    /// or a TempVar token. The name is stored in Body, and GLOBAL is recorded through
    /// SetNegated(true).
    /// </summary>
    private bool ParseSecurityStatement(out NegatableStatement ns)
    {
        ns = new NegatableStatement(LookAheadToken.TextRange);

        if (GetLookAheadTokenKind() == TokenId.Global)
        {
            Advance();
            ns.SetNegated(true);
        }

        // Identifiers are tried before the switch, so the LocalVar and TempVar cases only apply to
        // tokens that AheadIsIdentifier rejects.
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier2(out SimpleName name))
            {
                return false;
            }

            ns.Body = name;
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                    if (!ParseTextKeyword(out SimpleName variable))
                    {
                        return false;
                    }

                    ns.Body = variable;
                    break;
                case TokenId.TempVar:
                    Advance();
                    // A TempVar token is consumed and wrapped in a SimpleName from its text and
                    // range, without a separate parser.
                    ns.Body = new SimpleName(TokenText, Token.TextRange);
                    break;
                default:
                    return false;
            }
        }

        ns.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes the leading keyword, then reads a parenthesized expression with an optional string,
    /// an optional WITH list of typed columns and an optional alias. For example, a call with an
    /// expression, a path string, WITH listing two columns, and AS t fills Name, Value, two Options
    /// and Owner.
    /// </summary>
    private bool ParseOpenRowsetClause(out TableOptionsNode5 orc)
    {
        orc = new TableOptionsNode5(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseOrExpression(out SqlExpression name))
        {
            return false;
        }

        orc.Name = name;

        // The second argument is optional; when a comma is present, it must be a quoted string,
        // stored in Value.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseStringLiteral(out QuotedStringLiteral value))
            {
                return false;
            }

            orc.Value = value;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // The WITH list needs at least one column definition, and each is parsed by
        // ParseColumnWithType.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            if (!TryConsumeToken(TokenId.OpenParen))
            {
                return false;
            }

            if (!ParseColumnWithType(out SelectClauseNode column1))
            {
                return false;
            }

            orc.Options.Add(column1);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseColumnWithType(out SelectClauseNode column2))
                {
                    return false;
                }

                orc.Options.Add(column2);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        // AheadIsAliasName decides whether an alias follows; AS is consumed only inside that
        // check, and the alias is stored in Owner.
        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }

            if (!ParseIdentifier2(out SimpleName alias))
            {
                return false;
            }

            orc.Owner = alias;
        }

        orc.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses a column name and data type, an optional quoted path stored in Filter, and an
    /// optional AS that must be followed by JSON.
    /// </summary>
    private bool ParseColumnWithType(out SelectClauseNode scn)
    {
        scn = new SelectClauseNode(LookAheadToken.TextRange);

        if (!ParseIdentifier2(out SimpleName name))
        {
            return false;
        }

        scn.Target = name;

        if (!ParseDataType(out DataTypeSpecifier dataType))
        {
            return false;
        }

        scn.Source = dataType;

        // The path is taken only when a StringLiteral token comes next; any other token is left
        // for the AS check.
        if (GetLookAheadTokenKind() == TokenId.StringLiteral)
        {
            if (!ParseStringLiteral(out QuotedStringLiteral path))
            {
                return false;
            }

            scn.Filter = path;
        }

        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Json))
            {
                return false;
            }
        }

        scn.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes the leading keyword, then requires a parenthesized multi-part name and a quoted
    /// string separated by one comma; they go to Source and Destination.
    /// </summary>
    private bool ParseTypedArgument(out PairedClauseNode pcn)
    {
        pcn = new PairedClauseNode(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode source))
        {
            return false;
        }

        pcn.Source = source;

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        if (!ParseStringLiteral(out QuotedStringLiteral destination))
        {
            return false;
        }

        pcn.Destination = destination;

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        pcn.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes the leading keyword and an opening parenthesis, then accepts one of two forms
    /// before the closing parenthesis. The first is a provider string, a connection string and
    /// either an object name or a query string. The second is BULK, a data-file string and then
    /// either FORMATFILE = 'file' with optional bulk options or one of SINGLE_BLOB, SINGLE_CLOB or
    /// SINGLE_NCLOB.
    /// </summary>
    private bool ParseOpenRowsetCall(out ScriptBlockNode sbn)
    {
        sbn = new ScriptBlockNode(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        switch (GetLookAheadTokenKind())
        {
            case TokenId.StringLiteral:
                if (!ParseStringLiteral(out QuotedStringLiteral provider))
                {
                    return false;
                }

                sbn.SecondPart = provider;

                if (!TryConsumeToken(TokenId.Comma))
                {
                    return false;
                }

                if (!ParseStringLiteral(out QuotedStringLiteral connection))
                {
                    return false;
                }

                sbn.ThirdPart = connection;

                if (!TryConsumeToken(TokenId.Comma))
                {
                    return false;
                }

                // The object-name branch is tried first, when the token is marked in
                // MultiPartNameStartTokens (indexed by token id, nonzero meaning accepted) or is
                // an identifier. A quoted query is tried only after that branch is ruled out.
                if (MultiPartNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
                {
                    if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode objectName))
                    {
                        return false;
                    }

                    sbn.Extra = objectName;
                }
                else if (GetLookAheadTokenKind() == TokenId.StringLiteral)
                {
                    if (!ParseStringLiteral(out QuotedStringLiteral query))
                    {
                        return false;
                    }

                    sbn.SixthPart = query;
                }
                else
                {
                    return false;
                }

                break;
            case TokenId.Bulk:
                Advance();

                if (!ParseStringLiteral(out QuotedStringLiteral dataFile))
                {
                    return false;
                }

                sbn.EighthPart = dataFile;

                if (!TryConsumeToken(TokenId.Comma))
                {
                    return false;
                }

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Formatfile:
                        Advance();

                        if (!TryConsumeToken(TokenId.Equality))
                        {
                            return false;
                        }

                        if (!ParseStringLiteral(out QuotedStringLiteral formatFile))
                        {
                            return false;
                        }

                        sbn.NinthPart = formatFile;

                        // Bulk options are read only after FORMATFILE, each introduced by a comma,
                        // and are collected in Items. For example, two comma-separated options
                        // after the format file give two Items.
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();

                            if (!ParseOpenRowsetBulkOption(out OpenRowsetBulkNode option))
                            {
                                return false;
                            }

                            sbn.Items.Add(option);
                        }

                        break;
                    case TokenId.Single_Blob:
                    case TokenId.Single_Clob:
                    case TokenId.Single_Nclob:
                        // The SINGLE_BLOB, SINGLE_CLOB and SINGLE_NCLOB keywords are consumed as a
                        // group; no options may follow them before the closing parenthesis.
                        Advance();
                        break;
                    default:
                        return false;
                }

                break;
            default:
                return false;
        }

        // Both forms must end with a closing parenthesis; EndOffset then covers it.
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        sbn.EndOffset = Token.EndOffset;

        return true;
    }
}
