/*
 * Recursive-descent routines that each read one grammar construct from the shared token cursor and
 * return it as a syntax node. `LookAheadToken` is the next unread token and `Token` is the last
 * one consumed. Every method builds its node from the lookahead range, moves the cursor with
 * `Advance` or `TryConsumeToken`, and hands sub-parts to sibling parsers. It returns false at the
 * first token that does not fit, leaving a partly filled node and a moved cursor. On success it
 * closes the node by copying `Token.EndOffset`. `ParseMergeStatement` drives
 * `ParseMergeWhenClause`, which drives `ParseMergeAction` and `ParseMergeInsertAction`, while
 * `ParseBulkInsertOptions`, `ParseOpenXml` and `ParseAlterStatement` each drive their own helpers.
 */
using Base = Parser.TSQL.Base;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead {
    /// <summary>
    /// Reads a name, an optional `AS`, a data type, an optional nullability marker and an optional
    /// `= expression`, in that fixed order. A token out of that order is left for the caller, not
    /// rejected here. For example, in `x int = 5` the identifier, type and value are stored and
    /// nullability is left unset.
    /// </summary>
    private bool ParseMergeSource(out DeclaredTypeNode result)
    {
        result = new DeclaredTypeNode(LookAheadToken.TextRange);
        SimpleName identifier;
        if (!ParseStringIdentifier(out identifier)) {
            return false;
        }
        result.Identifier = identifier;
        // `AS` is optional, so the data type may follow the name directly.
        if (GetLookAheadTokenKind() == Base.TokenId.As) {
            Advance();
        }
        DataTypeReference dataType;
        if (!ParseDataType(out dataType)) {
            return false;
        }
        result.DataType = dataType;
        // Only `NULL` or `NOT NULL` counts as a marker. A `NOT` that is not followed by `NULL`
        // fails the whole parse instead of being left for the caller.
        Base.TokenId nullability = GetLookAheadTokenKind();
        if (nullability == Base.TokenId.Null) {
            Advance();
            result.SetIsNullable(new System.Nullable<bool>(false));
        } else if (nullability == Base.TokenId.Not) {
            Advance();
            if (!TryConsumeToken(Base.TokenId.Null)) {
                return false;
            }
            result.SetIsNullable(new System.Nullable<bool>(true));
        }
        // The value is parsed with `ParseOrExpression`, the widest expression rule used in this
        // file, so `= a OR b` is taken as one value.
        if (GetLookAheadTokenKind() == Base.TokenId.Equality) {
            Advance();
            SqlExpression value;
            if (!ParseOrExpression(out value)) {
                return false;
            }
            result.Value = value;
        }
        // The end is the last token consumed, so the node spans exactly what was read, including
        // any optional parts.
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads one action, either `DELETE` or `UPDATE SET` followed by one or more comma-separated
    /// assignments. Any other token returns false without consuming anything, which lets callers
    /// loop while `DELETE` or `UPDATE` is ahead.
    /// </summary>
    private bool ParseMergeAction(out MergeAction result)
    {
        result = new MergeAction(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case Base.TokenId.Delete:
                Advance();
                result.SetMatchedType(Base.MergeMatchedType.Delete);
                break;
            case Base.TokenId.Update:
                Advance();
                if (!TryConsumeToken(Base.TokenId.Set)) {
                    return false;
                }
                AssignmentNode5 assignment;
                if (!ParseVariableAssignment(out assignment)) {
                    return false;
                }
                result.Actions.Add(assignment);
                result.SetMatchedType(Base.MergeMatchedType.Set);
                // Each comma must be followed by another assignment, so a trailing comma fails.
                // For example, `SET a = 1, b = 2` adds two entries to `Actions`.
                while (GetLookAheadTokenKind() == Base.TokenId.Comma) {
                    Advance();
                    AssignmentNode5 nextAssignment;
                    if (!ParseVariableAssignment(out nextAssignment)) {
                        return false;
                    }
                    result.Actions.Add(nextAssignment);
                }
                break;
            default:
                return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes the clause's leading token unconditionally, then branches on `MATCHED` or `NOT
    /// MATCHED`. `ParseMergeStatement` calls it once after the `ON` condition and then again only
    /// while `WHEN` is ahead. Each branch may take an `AND` condition, requires `THEN`, and then
    /// reads its actions.
    /// </summary>
    private bool ParseMergeWhenClause(out MergeWhenClause result)
    {
        result = new MergeWhenClause(LookAheadToken.TextRange);
        // The leading token is consumed without being checked; the keyword after it decides the
        // branch.
        Advance();
        Base.TokenId kind = GetLookAheadTokenKind();
        if (kind == Base.TokenId.Matched) {
            Advance();
            result.SetMatchType(Base.MergeMatchType.Matched);
            // The optional `AND` search condition is stored before `THEN` is required.
            if (GetLookAheadTokenKind() == Base.TokenId.And) {
                Advance();
                SqlExpression condition;
                if (!ParseOrExpression(out condition)) {
                    return false;
                }
                result.ThenAction = condition;
            }
            if (!TryConsumeToken(Base.TokenId.Then)) {
                return false;
            }
            // The do-while loop reads at least one action and keeps going while the next token
            // starts another. For example, `THEN UPDATE SET a = 1 DELETE` yields two
            // `MatchedActions`.
            Base.TokenId next;
            do {
                MergeAction action;
                if (!ParseMergeAction(out action)) {
                    return false;
                }
                result.MatchedActions.Add(action);
                next = GetLookAheadTokenKind();
            } while (next == Base.TokenId.Delete || next == Base.TokenId.Update);
        } else if (kind == Base.TokenId.Not) {
            // `NOT` must be followed by `MATCHED`. The match type starts as `NotMatchedByTarget`,
            // and only a later `BY SOURCE` changes it.
            Advance();
            if (!TryConsumeToken(Base.TokenId.Matched)) {
                return false;
            }
            result.SetMatchType(Base.MergeMatchType.NotMatchedByTarget);
            // `BY` must be followed by `SOURCE` or `TARGET`. `BY TARGET` keeps the default type,
            // and any other word after `BY` fails.
            if (GetLookAheadTokenKind() == Base.TokenId.By) {
                Advance();
                Base.TokenId byKind = GetLookAheadTokenKind();
                if (byKind == Base.TokenId.Source) {
                    Advance();
                    result.SetMatchType(Base.MergeMatchType.NotMatchedBySource);
                } else if (byKind == Base.TokenId.Target) {
                    Advance();
                } else {
                    return false;
                }
            }
            // This condition is stored in `ElseAction`, separately from the matched branch's
            // `ThenAction`.
            if (GetLookAheadTokenKind() == Base.TokenId.And) {
                Advance();
                SqlExpression condition;
                if (!ParseOrExpression(out condition)) {
                    return false;
                }
                result.ElseAction = condition;
            }
            if (!TryConsumeToken(Base.TokenId.Then)) {
                return false;
            }
            // The match type chooses the action grammar. By-target clauses take a single insert
            // action, while by-source clauses take the same repeating `DELETE`/`UPDATE` list as
            // the matched branch.
            if (result.GetMatchType() == Base.MergeMatchType.NotMatchedByTarget) {
                MergeNotMatchedClause insertAction;
                if (!ParseMergeInsertAction(out insertAction)) {
                    return false;
                }
                result.Condition = insertAction;
            } else {
                // Same loop as the matched branch, but it fills `NotMatchedActions`.
                Base.TokenId next;
                do {
                    MergeAction action;
                    if (!ParseMergeAction(out action)) {
                        return false;
                    }
                    result.NotMatchedActions.Add(action);
                    next = GetLookAheadTokenKind();
                } while (next == Base.TokenId.Delete || next == Base.TokenId.Update);
            }
        } else {
            return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes the action's leading keyword unchecked, then reads an optional parenthesised column
    /// list. After that it requires either `DEFAULT VALUES` or `VALUES (expression list)`.
    /// </summary>
    private bool ParseMergeInsertAction(out MergeNotMatchedClause result)
    {
        result = new MergeNotMatchedClause(LookAheadToken.TextRange);
        Advance();
        // The column list is optional. When present it needs at least one name, no trailing comma
        // and a closing parenthesis.
        if (GetLookAheadTokenKind() == Base.TokenId.OpenParen) {
            Advance();
            FullyQualifiedNameNode column;
            if (!ParseMultiPartIdentifier(out column)) {
                return false;
            }
            result.Columns.Add(column);
            while (GetLookAheadTokenKind() == Base.TokenId.Comma) {
                Advance();
                FullyQualifiedNameNode nextColumn;
                if (!ParseMultiPartIdentifier(out nextColumn)) {
                    return false;
                }
                result.Columns.Add(nextColumn);
            }
            if (!TryConsumeToken(Base.TokenId.CloseParen)) {
                return false;
            }
        }
        // Only these two forms are accepted. `DEFAULT` without `VALUES`, or any other token,
        // fails.
        switch (GetLookAheadTokenKind())
        {
            case Base.TokenId.Default:
                Advance();
                if (!TryConsumeToken(Base.TokenId.Values)) {
                    return false;
                }
                result.SetMergeNotMatchedType(Base.MergeNotMatchedType.DefaultValues);
                break;
            case Base.TokenId.Values:
                Advance();
                result.SetMergeNotMatchedType(Base.MergeNotMatchedType.Values);
                if (!TryConsumeToken(Base.TokenId.OpenParen)) {
                    return false;
                }
                // `ParseExpressionList` returns the expressions in order, and they are appended to
                // `Actions`. For example, `VALUES (1, @x)` adds two entries.
                System.Collections.Generic.List<SqlExpression> values;
                if (!ParseExpressionList(out values)) {
                    return false;
                }
                result.Actions.AddRange(values);
                if (!TryConsumeToken(Base.TokenId.CloseParen)) {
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
    /// Walks the clauses of the statement in a fixed order: optional `TOP`, optional `INTO`, the
    /// target name, optional `WITH` hints, the alias, `USING` source, `ON` condition, one or more
    /// `WHEN` clauses, then optional `FOR`, `OUTPUT` and `OPTION`. Because the trailing clauses are
    /// tested in that order, one written out of order is left unconsumed for the caller.
    /// </summary>
    private bool ParseMergeStatement(out MergeStatement8 result)
    {
        result = new MergeStatement8(LookAheadToken.TextRange);
        // Consumes the statement keyword without checking it; callers reach this method only at
        // that keyword.
        Advance();
        // The `TOP` part is handed to `ParseWithOptionStatement`, which starts at the `TOP` token
        // itself, so the token is not advanced over here.
        if (GetLookAheadTokenKind() == Base.TokenId.Top) {
            ToggleOptionNode top;
            if (!ParseWithOptionStatement(out top)) {
                return false;
            }
            result.WhenMatched = top;
        }
        // `INTO` is optional noise; the target name follows with or without it.
        if (GetLookAheadTokenKind() == Base.TokenId.Into) {
            Advance();
        }
        FullyQualifiedNameNode target;
        if (!ParseMultiPartIdentifier(out target)) {
            return false;
        }
        result.Source = target;
        // Table hints are parsed only when `WITH` is ahead.
        if (GetLookAheadTokenKind() == Base.TokenId.With) {
            WithOptions hints;
            if (!ParseWithTableHints(out hints)) {
                return false;
            }
            result.WhenNotMatched = hints;
        }
        // An alias is read only when `USING` does not already follow. It may be a plain identifier
        // or a temp variable, with an optional `AS`, and anything else fails.
        if (!AheadIsTokenSequence(Base.TokenId.Using)) {
            if (GetLookAheadTokenKind() == Base.TokenId.As) {
                Advance();
            }
            if (AheadIsIdentifier()) {
                SimpleName alias;
                if (!ParseIdentifier(out alias)) {
                    return false;
                }
                result.Subquery = alias;
            } else if (GetLookAheadTokenKind() == Base.TokenId.TempVar) {
                SimpleName tempAlias;
                if (!ParseTempVariableName(out tempAlias)) {
                    return false;
                }
                result.Subquery = tempAlias;
            } else {
                return false;
            }
        }
        // `USING`, a table source, `ON` and a search condition are all mandatory.
        if (!TryConsumeToken(Base.TokenId.Using)) {
            return false;
        }
        TableSourceNode source;
        if (!ParseJoinedTableSource(out source)) {
            return false;
        }
        result.Predicate = source;
        if (!TryConsumeToken(Base.TokenId.On)) {
            return false;
        }
        SqlExpression condition;
        if (!ParseOrExpression(out condition)) {
            return false;
        }
        result.Alias = condition;
        // At least one `WHEN` clause is required; the first call runs without checking that `WHEN`
        // is ahead.
        MergeWhenClause whenClause;
        if (!ParseMergeWhenClause(out whenClause)) {
            return false;
        }
        result.Actions.Add(whenClause);
        // Further clauses are read while `WHEN` is ahead, so the list ends at the first token that
        // is not `WHEN`.
        while (GetLookAheadTokenKind() == Base.TokenId.When) {
            MergeWhenClause nextWhenClause;
            if (!ParseMergeWhenClause(out nextWhenClause)) {
                return false;
            }
            result.Actions.Add(nextWhenClause);
        }
        // The `OUTPUT` clause is read by `ParseIntoClause` starting at the `OUTPUT` token, and the
        // result is stored in `Ordering`.
        if (GetLookAheadTokenKind() == Base.TokenId.For) {
            ForClauseNode forClause;
            if (!ParseForClause(out forClause)) {
                return false;
            }
            result.Filter = forClause;
        }
        if (GetLookAheadTokenKind() == Base.TokenId.Output) {
            MultiListNode outputClause;
            if (!ParseIntoClause(out outputClause)) {
                return false;
            }
            result.Ordering = outputClause;
        }
        if (GetLookAheadTokenKind() == Base.TokenId.Option) {
            Parser.TSQL.Base.Ast.OptionClause optionClause;
            if (!ParseOptionClause(out optionClause)) {
                return false;
            }
            result.QueryOption = optionClause;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes a leading keyword unchecked, requires `TO`, then collects one or more
    /// comma-separated backup devices into `Entries`.
    /// </summary>
    private bool ParseBackupDeviceList(out EntriesNode result)
    {
        result = new EntriesNode(LookAheadToken.TextRange);
        // Only the `TO` after the skipped keyword is validated here.
        Advance();
        if (!TryConsumeToken(Base.TokenId.To)) {
            return false;
        }
        BackupDeviceNode device;
        if (!ParseBackupDevice(out device)) {
            return false;
        }
        result.Entries.Add(device);
        // A trailing comma fails, because `ParseBackupDevice` must then succeed.
        while (GetLookAheadTokenKind() == Base.TokenId.Comma) {
            Advance();
            BackupDeviceNode nextDevice;
            if (!ParseBackupDevice(out nextDevice)) {
                return false;
            }
            result.Entries.Add(nextDevice);
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Accepts `ADD IP ('address')` or `PORT = number` and records which form was used with
    /// `SetOptionType`. Any other leading token fails without consuming input.
    /// </summary>
    private bool ParseListenerOption(out ListenerOptionClause result)
    {
        result = new ListenerOptionClause(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case Base.TokenId.Add:
                Advance();
                if (!TryConsumeToken(Base.TokenId.Ip)) {
                    return false;
                }
                result.SetOptionType(Base.ModifyListenerOptionType.AddIp);
                if (!TryConsumeToken(Base.TokenId.OpenParen)) {
                    return false;
                }
                QuotedStringLiteral address;
                if (!ParseStringLiteralOperand(out address)) {
                    return false;
                }
                result.FirstOption = address;
                if (!TryConsumeToken(Base.TokenId.CloseParen)) {
                    return false;
                }
                break;
            case Base.TokenId.Port:
                Advance();
                result.SetOptionType(Base.ModifyListenerOptionType.Port);
                if (!TryConsumeToken(Base.TokenId.Equality)) {
                    return false;
                }
                NumericLiteral port;
                if (!ParseNameLiteral(out port)) {
                    return false;
                }
                result.SecondOption = port;
                break;
            default:
                return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Always succeeds. It consumes the current money token and wraps its text and range, so
    /// callers must check the token kind first, as `ParseLiteral` does.
    /// </summary>
    private bool ParseMoneyLiteral(out NamedLiteral result)
    {
        Advance();
        // Built after `Advance`, so `TokenText` and `Token.TextRange` describe the consumed
        // literal, not the next token.
        result = new NamedLiteral(TokenText, Token.TextRange);
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads `name TO name` into `First` and `Second`. Both names may be multi-part.
    /// </summary>
    private bool ParseNameEquality(out PairNode7 result)
    {
        result = new PairNode7(LookAheadToken.TextRange);
        FullyQualifiedNameNode first;
        if (!ParseMultiPartIdentifier(out first)) {
            return false;
        }
        result.First = first;
        if (!TryConsumeToken(Base.TokenId.To)) {
            return false;
        }
        FullyQualifiedNameNode second;
        if (!ParseMultiPartIdentifier(out second)) {
            return false;
        }
        result.Second = second;
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes a leading keyword, then requires a parenthesised expression, with an optional
    /// `OVER` clause after it.
    /// </summary>
    private bool ParseFunctionCallOver(out WrappedOperandNode result)
    {
        result = new WrappedOperandNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Base.TokenId.OpenParen)) {
            return false;
        }
        SqlExpression operand;
        if (!ParseOrExpression(out operand)) {
            return false;
        }
        result.Operand = operand;
        if (!TryConsumeToken(Base.TokenId.CloseParen)) {
            return false;
        }
        // `OVER` is optional. When it is absent, `Body` stays unset and the node ends at the
        // closing parenthesis.
        if (GetLookAheadTokenKind() == Base.TokenId.Over) {
            FourPartNode overClause;
            if (!ParseOverClause(out overClause)) {
                return false;
            }
            result.Body = overClause;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Wraps exactly one token of any kind into a node and always succeeds. The caller decides
    /// which token is acceptable.
    /// </summary>
    private bool ParseSingleToken(out EmptyTypedNode result)
    {
        result = new EmptyTypedNode(LookAheadToken.TextRange);
        Advance();
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Dispatches on the lookahead token kind to the matching literal parser. Only integer, hex,
    /// real and money literals are accepted, and any other kind returns false with `result` still
    /// null.
    /// </summary>
    private bool ParseLiteral(out NamedNode result)
    {
        result = null;
        switch (GetLookAheadTokenKind())
        {
            case Base.TokenId.IntegerLiteral:
                NumericLiteral integerLiteral;
                if (!ParseNameLiteral(out integerLiteral)) {
                    return false;
                }
                result = integerLiteral;
                break;
            // This call resolves to a different `ParseLiteral` overload, chosen by the
            // `NamedNode3` out type, so it does not recurse into this method.
            case Base.TokenId.HexIntegerLiteral:
                NamedNode3 hexLiteral;
                if (!ParseLiteral(out hexLiteral)) {
                    return false;
                }
                result = hexLiteral;
                break;
            case Base.TokenId.RealLiteral:
                RealLiteral2 realLiteral;
                if (!ParseTextToken(out realLiteral)) {
                    return false;
                }
                result = realLiteral;
                break;
            case Base.TokenId.MoneyLiteral:
                NamedLiteral moneyLiteral;
                if (!ParseMoneyLiteral(out moneyLiteral)) {
                    return false;
                }
                result = moneyLiteral;
                break;
            // Returning here is what keeps the null `result` from reaching the `EndOffset`
            // assignment below.
            default:
                return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes the opening token, then reads `fn` with a function call, or `d`, `t` or `ts` with a
    /// string literal. It then requires `CloseBrace`. For example, `{d '2000-01-01'}` sets type
    /// `Date` and stores the string in `RightOperand`.
    /// </summary>
    private bool ParseOdbcLiteral(out OdbcExpressionNode result)
    {
        result = new OdbcExpressionNode(LookAheadToken.TextRange);
        // The token after the opening one selects the literal kind; an unknown letter fails before
        // the closing brace is checked.
        Advance();
        switch (GetLookAheadTokenKind())
        {
            case Base.TokenId.Fn:
                Advance();
                result.SetExpressionType(Base.OdbcExpressionType.Function);
                QueryOptionsNode function;
                if (!ParseQueryOptions(out function)) {
                    return false;
                }
                result.LeftOperand = function;
                break;
            case Base.TokenId.D:
                Advance();
                result.SetExpressionType(Base.OdbcExpressionType.Date);
                QuotedStringLiteral date;
                if (!ParseStringLiteralOperand(out date)) {
                    return false;
                }
                result.RightOperand = date;
                break;
            case Base.TokenId.T:
                Advance();
                result.SetExpressionType(Base.OdbcExpressionType.Time);
                QuotedStringLiteral time;
                if (!ParseStringLiteralOperand(out time)) {
                    return false;
                }
                result.RightOperand = time;
                break;
            case Base.TokenId.Ts:
                Advance();
                result.SetExpressionType(Base.OdbcExpressionType.TimeStamp);
                QuotedStringLiteral timeStamp;
                if (!ParseStringLiteralOperand(out timeStamp)) {
                    return false;
                }
                result.RightOperand = timeStamp;
                break;
            default:
                return false;
        }
        // Every branch must be closed by a brace; nothing else may follow the inner part.
        if (!TryConsumeToken(Base.TokenId.CloseBrace)) {
            return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes the leading keyword, reads the offset expression into `Left`, then requires `ROW`
    /// or `ROWS`. An optional `FETCH FIRST|NEXT expression ROW|ROWS ONLY` fills `Right`. For
    /// example, `OFFSET 10 ROWS FETCH NEXT 5 ROWS ONLY` gives Left = 10 and Right = 5, while
    /// `OFFSET 10 ROWS` alone leaves `Right` unset.
    /// </summary>
    private bool ParseOffsetFetch(out OperandPairNode22 result)
    {
        result = new OperandPairNode22(LookAheadToken.TextRange);
        Advance();
        SqlExpression offset;
        if (!ParseOrExpression(out offset)) {
            return false;
        }
        result.Left = offset;
        // `RowsKeywordTokens` is a lookup table indexed by token id, where a nonzero entry marks an
        // allowed token. This test accepts either spelling with a single check.
        if (RowsKeywordTokens[(int)LookAheadToken.Id] != 0) {
            Advance();
        } else {
            return false;
        }
        // Without `FETCH`, the node ends after the `ROW`/`ROWS` token.
        if (GetLookAheadTokenKind() == Base.TokenId.Fetch) {
            Advance();
            // `FirstNextKeywordTokens` works the same way as `RowsKeywordTokens`, accepting either
            // keyword after `FETCH`.
            if (FirstNextKeywordTokens[(int)LookAheadToken.Id] != 0) {
                Advance();
            } else {
                return false;
            }
            SqlExpression fetchCount;
            if (!ParseOrExpression(out fetchCount)) {
                return false;
            }
            result.Right = fetchCount;
            // The row keyword is required again after the fetch count, and then `ONLY` is
            // mandatory.
            if (RowsKeywordTokens[(int)LookAheadToken.Id] != 0) {
                Advance();
            } else {
                return false;
            }
            if (!TryConsumeToken(Base.TokenId.Only)) {
                return false;
            }
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Maps `ON` or `OFF` to the matching `OnOffType`. Any other token fails without being
    /// consumed.
    /// </summary>
    private bool ParseOnOffOption(out OnOffOptionNode result)
    {
        result = new OnOffOptionNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case Base.TokenId.Off:
                Advance();
                result.SetOnOff(Base.OnOffType.Off);
                break;
            case Base.TokenId.On:
                Advance();
                result.SetOnOff(Base.OnOffType.On);
                break;
            default:
                return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes the leading keyword, then picks a sub-parser. `MASTER` and `SYMMETRIC` go to their
    /// key statement parsers, and anything that can start a variable reference goes to
    /// `ParseVariableReference`.
    /// </summary>
    private bool ParseAlterStatement(out Parser.TSQL.Base.Ast.Statement result)
    {
        result = null;
        // The sub-parsers start at the token after the skipped keyword, so `MASTER` or `SYMMETRIC`
        // is left for them to consume.
        Advance();
        switch (GetLookAheadTokenKind())
        {
            case Base.TokenId.Master:
                MasterKeyStatement masterKey;
                if (!ParseMasterKeyStatement(out masterKey)) {
                    return false;
                }
                result = masterKey;
                break;
            case Base.TokenId.Symmetric:
                DecryptionClauseStatement symmetricKey;
                if (!ParseSymmetricKeyStatement(out symmetricKey)) {
                    return false;
                }
                result = symmetricKey;
                break;
            default:
                // The fallback is allowed when `VariableReferenceStartTokens` marks the token id,
                // or when the token is an identifier. Otherwise the statement fails with `result`
                // still null.
                if (VariableReferenceStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier()) {
                    NegatableStatement variableReference;
                    if (!ParseVariableReference(out variableReference)) {
                        return false;
                    }
                    result = variableReference;
                } else {
                    return false;
                }
                break;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads an optional `GLOBAL` prefix and then a name, which may be an identifier, a local
    /// variable or a temp variable. The prefix is recorded through `SetNegated(true)`.
    /// </summary>
    private bool ParseVariableReference(out NegatableStatement result)
    {
        result = new NegatableStatement(LookAheadToken.TextRange);
        // `GLOBAL` is consumed before the name check, so the name must follow it directly.
        if (GetLookAheadTokenKind() == Base.TokenId.Global) {
            Advance();
            result.SetNegated(true);
        }
        // The identifier test runs first, so the `switch` below is reached only for tokens that
        // `AheadIsIdentifier` rejects.
        if (AheadIsIdentifier()) {
            SimpleName name;
            if (!ParseIdentifier(out name)) {
                return false;
            }
            result.Body = name;
        } else {
            switch (GetLookAheadTokenKind())
            {
                case Base.TokenId.LocalVar:
                    SimpleName localVariable;
                    if (!ParseStringIdentifier(out localVariable)) {
                        return false;
                    }
                    result.Body = localVariable;
                    break;
                // A temp variable is taken as a single token, and its name node is built from the
                // consumed token's text and range.
                case Base.TokenId.TempVar:
                    Advance();
                    result.Body = new SimpleName(TokenText, Token.TextRange);
                    break;
                default:
                    return false;
            }
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    private bool ParseOpenXml(out TableOptionsNode5 result)
    {
        result = new TableOptionsNode5(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Base.TokenId.OpenParen)) {
            return false;
        }
        SqlExpression document;
        if (!ParseOrExpression(out document)) {
            return false;
        }
        result.Name = document;
        // The pattern string is optional; without a comma, only the document expression is stored.
        if (GetLookAheadTokenKind() == Base.TokenId.Comma) {
            Advance();
            QuotedStringLiteral rowPattern;
            if (!ParseStringLiteralOperand(out rowPattern)) {
                return false;
            }
            result.Value = rowPattern;
        }
        if (!TryConsumeToken(Base.TokenId.CloseParen)) {
            return false;
        }
        // When `WITH` is present, the schema must list at least one column with no trailing comma.
        if (GetLookAheadTokenKind() == Base.TokenId.With) {
            Advance();
            if (!TryConsumeToken(Base.TokenId.OpenParen)) {
                return false;
            }
            SelectClauseNode column;
            if (!ParseOpenXmlColumn(out column)) {
                return false;
            }
            result.Options.Add(column);
            while (GetLookAheadTokenKind() == Base.TokenId.Comma) {
                Advance();
                SelectClauseNode nextColumn;
                if (!ParseOpenXmlColumn(out nextColumn)) {
                    return false;
                }
                result.Options.Add(nextColumn);
            }
            if (!TryConsumeToken(Base.TokenId.CloseParen)) {
                return false;
            }
        }
        // The alias is read only when `AheadIsAliasName` accepts the lookahead token; `AS` is then
        // optional before the identifier.
        if (AheadIsAliasName()) {
            if (GetLookAheadTokenKind() == Base.TokenId.As) {
                Advance();
            }
            SimpleName alias;
            if (!ParseIdentifier(out alias)) {
                return false;
            }
            result.Owner = alias;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads a column name and a data type, then an optional path string and an optional `AS JSON`.
    /// `AS` without `JSON` fails.
    /// </summary>
    private bool ParseOpenXmlColumn(out SelectClauseNode result)
    {
        result = new SelectClauseNode(LookAheadToken.TextRange);
        SimpleName columnName;
        if (!ParseIdentifier(out columnName)) {
            return false;
        }
        result.Target = columnName;
        DataTypeReference columnType;
        if (!ParseDataType(out columnType)) {
            return false;
        }
        result.Source = columnType;
        // The path is optional and recognised only as a string literal token right after the type.
        if (GetLookAheadTokenKind() == Base.TokenId.StringLiteral) {
            QuotedStringLiteral path;
            if (!ParseStringLiteralOperand(out path)) {
                return false;
            }
            result.Filter = path;
        }
        if (GetLookAheadTokenKind() == Base.TokenId.As) {
            Advance();
            if (!TryConsumeToken(Base.TokenId.Json)) {
                return false;
            }
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes the leading keyword and requires `(name, 'string')`. The multi-part name goes to
    /// `Source` and the string to `Destination`; both parts are mandatory.
    /// </summary>
    private bool ParseOpenRowsetColumn(out PairedClauseNode result)
    {
        result = new PairedClauseNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Base.TokenId.OpenParen)) {
            return false;
        }
        FullyQualifiedNameNode server;
        if (!ParseMultiPartIdentifier(out server)) {
            return false;
        }
        result.Source = server;
        if (!TryConsumeToken(Base.TokenId.Comma)) {
            return false;
        }
        QuotedStringLiteral query;
        if (!ParseStringLiteralOperand(out query)) {
            return false;
        }
        result.Destination = query;
        if (!TryConsumeToken(Base.TokenId.CloseParen)) {
            return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes the leading keyword and an opening parenthesis, then takes one of two forms. The
    /// first is a provider string, a connection string and either an object name or a query string.
    /// The second is `BULK 'file',` followed by a format file with further options or one of the
    /// `SINGLE_*` keywords. A closing parenthesis must end either form.
    /// </summary>
    private bool ParseBulkInsertOptions(out ScriptBlockNode result)
    {
        result = new ScriptBlockNode(LookAheadToken.TextRange);
        // The leading keyword is not checked; only the parenthesis after it is.
        Advance();
        if (!TryConsumeToken(Base.TokenId.OpenParen)) {
            return false;
        }
        // The first token inside the parentheses picks the form: a string literal starts the
        // provider form, `BULK` the file form, and anything else fails.
        switch (GetLookAheadTokenKind())
        {
            case Base.TokenId.StringLiteral:
                QuotedStringLiteral provider;
                if (!ParseStringLiteralOperand(out provider)) {
                    return false;
                }
                result.SecondPart = provider;
                if (!TryConsumeToken(Base.TokenId.Comma)) {
                    return false;
                }
                QuotedStringLiteral connection;
                if (!ParseStringLiteralOperand(out connection)) {
                    return false;
                }
                result.ThirdPart = connection;
                if (!TryConsumeToken(Base.TokenId.Comma)) {
                    return false;
                }
                // The object-name test runs before the string test. A token accepted by
                // `ObjectNameStartTokens` or `AheadIsIdentifier` is therefore always read as a
                // name, going to `Extra`, while a query string goes to `SixthPart`.
                if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier()) {
                    FullyQualifiedNameNode objectName;
                    if (!ParseMultiPartIdentifier(out objectName)) {
                        return false;
                    }
                    result.Extra = objectName;
                } else if (GetLookAheadTokenKind() == Base.TokenId.StringLiteral) {
                    QuotedStringLiteral query;
                    if (!ParseStringLiteralOperand(out query)) {
                        return false;
                    }
                    result.SixthPart = query;
                } else {
                    return false;
                }
                break;
            // The data file string is required, followed by a comma, before the format choice.
            case Base.TokenId.Bulk:
                Advance();
                QuotedStringLiteral dataFile;
                if (!ParseStringLiteralOperand(out dataFile)) {
                    return false;
                }
                result.EighthPart = dataFile;
                if (!TryConsumeToken(Base.TokenId.Comma)) {
                    return false;
                }
                // After the comma, `FORMATFILE = 'file'` may take further options, while the
                // `SINGLE_BLOB`, `SINGLE_CLOB` and `SINGLE_NCLOB` forms consist of the keyword
                // alone.
                switch (GetLookAheadTokenKind())
                {
                    case Base.TokenId.Formatfile:
                        Advance();
                        if (!TryConsumeToken(Base.TokenId.Equality)) {
                            return false;
                        }
                        QuotedStringLiteral formatFile;
                        if (!ParseStringLiteralOperand(out formatFile)) {
                            return false;
                        }
                        result.NinthPart = formatFile;
                        // Each comma must start a valid bulk option, so a trailing comma before
                        // the closing parenthesis fails. Repeated options are not rejected; each
                        // one becomes its own `Items` entry.
                        while (GetLookAheadTokenKind() == Base.TokenId.Comma) {
                            Advance();
                            OpenRowsetBulkNode option;
                            if (!ParseOpenRowsetBulkOption(out option)) {
                                return false;
                            }
                            result.Items.Add(option);
                        }
                        break;
                    // These three keywords are consumed without storing anything on the node.
                    case Base.TokenId.Single_Blob:
                        Advance();
                        break;
                    case Base.TokenId.Single_Clob:
                        Advance();
                        break;
                    case Base.TokenId.Single_Nclob:
                        Advance();
                        break;
                    default:
                        return false;
                }
                break;
            default:
                return false;
        }
        if (!TryConsumeToken(Base.TokenId.CloseParen)) {
            return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads one bulk option, records its kind with `SetBulkOption`, then reads its value. Most
    /// options take `= 'string'` or `= expression`, while `ORDER` takes a parenthesised sort-column
    /// list with an optional `UNIQUE`. For example, `MAXERRORS = 10` sets kind `Maxerrors` and
    /// stores the expression in `FieldTerminator`.
    /// </summary>
    private bool ParseOpenRowsetBulkOption(out OpenRowsetBulkNode result)
    {
        result = new OpenRowsetBulkNode(LookAheadToken.TextRange);
        // Each case stores its value in the property named in that case. Callers reading the node
        // must pair the kind from `SetBulkOption` with that specific property.
        switch (GetLookAheadTokenKind())
        {
            case Base.TokenId.Datasource:
                Advance();
                result.SetBulkOption(Base.OpenRowsetBulkOptionType.Datasource);
                if (!TryConsumeToken(Base.TokenId.Equality)) {
                    return false;
                }
                QuotedStringLiteral dataSource;
                if (!ParseStringLiteralOperand(out dataSource)) {
                    return false;
                }
                result.Provider = dataSource;
                break;
            case Base.TokenId.Errorfile:
                Advance();
                result.SetBulkOption(Base.OpenRowsetBulkOptionType.Errorfile);
                if (!TryConsumeToken(Base.TokenId.Equality)) {
                    return false;
                }
                QuotedStringLiteral errorFile;
                if (!ParseStringLiteralOperand(out errorFile)) {
                    return false;
                }
                result.Format = errorFile;
                break;
            case Base.TokenId.Errorfile_Data_Source:
                Advance();
                result.SetBulkOption(Base.OpenRowsetBulkOptionType.ErrorfileDataSource);
                if (!TryConsumeToken(Base.TokenId.Equality)) {
                    return false;
                }
                QuotedStringLiteral errorFileDataSource;
                if (!ParseStringLiteralOperand(out errorFileDataSource)) {
                    return false;
                }
                result.Query = errorFileDataSource;
                break;
            case Base.TokenId.Maxerrors:
                Advance();
                result.SetBulkOption(Base.OpenRowsetBulkOptionType.Maxerrors);
                if (!TryConsumeToken(Base.TokenId.Equality)) {
                    return false;
                }
                SqlExpression maxErrors;
                if (!ParseOrExpression(out maxErrors)) {
                    return false;
                }
                result.FieldTerminator = maxErrors;
                break;
            case Base.TokenId.Firstrow:
                Advance();
                result.SetBulkOption(Base.OpenRowsetBulkOptionType.Firstrow);
                if (!TryConsumeToken(Base.TokenId.Equality)) {
                    return false;
                }
                SqlExpression firstRow;
                if (!ParseOrExpression(out firstRow)) {
                    return false;
                }
                result.Delimiter = firstRow;
                break;
            case Base.TokenId.Lastrow:
                Advance();
                result.SetBulkOption(Base.OpenRowsetBulkOptionType.Lastrow);
                if (!TryConsumeToken(Base.TokenId.Equality)) {
                    return false;
                }
                SqlExpression lastRow;
                if (!ParseOrExpression(out lastRow)) {
                    return false;
                }
                result.RowTerminator = lastRow;
                break;
            case Base.TokenId.Rows_Per_Batch:
                Advance();
                result.SetBulkOption(Base.OpenRowsetBulkOptionType.RowsPerBatch);
                if (!TryConsumeToken(Base.TokenId.Equality)) {
                    return false;
                }
                SqlExpression rowsPerBatch;
                if (!ParseOrExpression(out rowsPerBatch)) {
                    return false;
                }
                result.EscapeCharacter = rowsPerBatch;
                break;
            // `ORDER` needs at least one sort column in parentheses, with no trailing comma.
            case Base.TokenId.Order:
                Advance();
                result.SetBulkOption(Base.OpenRowsetBulkOptionType.Order);
                if (!TryConsumeToken(Base.TokenId.OpenParen)) {
                    return false;
                }
                ConstraintEntry sortColumn;
                if (!ParseSortColumn(out sortColumn)) {
                    return false;
                }
                result.Columns.Add(sortColumn);
                while (GetLookAheadTokenKind() == Base.TokenId.Comma) {
                    Advance();
                    ConstraintEntry nextSortColumn;
                    if (!ParseSortColumn(out nextSortColumn)) {
                        return false;
                    }
                    result.Columns.Add(nextSortColumn);
                }
                if (!TryConsumeToken(Base.TokenId.CloseParen)) {
                    return false;
                }
                // A trailing `UNIQUE` after the list is recorded through `SetHasHeader(true)`.
                if (GetLookAheadTokenKind() == Base.TokenId.Unique) {
                    Advance();
                    result.SetHasHeader(true);
                }
                break;
            case Base.TokenId.Codepage:
                Advance();
                result.SetBulkOption(Base.OpenRowsetBulkOptionType.Codepage);
                if (!TryConsumeToken(Base.TokenId.Equality)) {
                    return false;
                }
                QuotedStringLiteral codepage;
                if (!ParseStringLiteralOperand(out codepage)) {
                    return false;
                }
                result.DataSource = codepage;
                break;
            case Base.TokenId.Format:
                Advance();
                result.SetBulkOption(Base.OpenRowsetBulkOptionType.Format);
                if (!TryConsumeToken(Base.TokenId.Equality)) {
                    return false;
                }
                QuotedStringLiteral format;
                if (!ParseStringLiteralOperand(out format)) {
                    return false;
                }
                result.FirstRow = format;
                break;
            case Base.TokenId.Fieldquote:
                Advance();
                result.SetBulkOption(Base.OpenRowsetBulkOptionType.FieldQuote);
                if (!TryConsumeToken(Base.TokenId.Equality)) {
                    return false;
                }
                QuotedStringLiteral fieldQuote;
                if (!ParseStringLiteralOperand(out fieldQuote)) {
                    return false;
                }
                result.LastRow = fieldQuote;
                break;
            case Base.TokenId.Formatfile:
                Advance();
                result.SetBulkOption(Base.OpenRowsetBulkOptionType.FormatFile);
                if (!TryConsumeToken(Base.TokenId.Equality)) {
                    return false;
                }
                QuotedStringLiteral formatFile;
                if (!ParseStringLiteralOperand(out formatFile)) {
                    return false;
                }
                result.Codepage = formatFile;
                break;
            case Base.TokenId.Formatfile_Data_Source:
                Advance();
                result.SetBulkOption(Base.OpenRowsetBulkOptionType.FormatFileDataSource);
                if (!TryConsumeToken(Base.TokenId.Equality)) {
                    return false;
                }
                QuotedStringLiteral formatFileDataSource;
                if (!ParseStringLiteralOperand(out formatFileDataSource)) {
                    return false;
                }
                result.Provider = formatFileDataSource;
                break;
            // An unknown option keyword fails without being consumed, so the caller's comma loop
            // fails too.
            default:
                return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
}
