/*
 * Builds syntax tree nodes for Teradata DDL and stored-procedure statements by recursive descent,
 * as methods of a partial parser class. Each method creates its node from the look-ahead token's
 * text range and moves through the token stream with Advance and ExpectToken. It tests the current
 * token with PeekTokenKind, IsCurrentToken, predicate helpers and token-indexed start-set tables,
 * and hands sub-clauses to shared helpers such as ParseObjectName, ParseOrExpression and
 * ParseStatement. A method returns false at the first missing token or failed sub-clause, which
 * leaves a partly filled node in its out parameter. On success it sets EndOffset from
 * Token.EndOffset. The methods share only the stream position and the IsReplacing flag.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    /// <summary>
    /// Parses the body of a table definition as a fixed sequence of optional blocks. These are the
    /// prefix keywords plus TABLE (or a lone Ct token), the name, options, a parenthesized item
    /// list, USING, index options, trailing constraints, ON COMMIT, an AS source, and index options
    /// again. For example, "MULTISET VOLATILE TABLE t (a INT) ON COMMIT PRESERVE ROWS" sets the
    /// table type to Multiset, consumes VOLATILE, parses t, adds one item, skips USING and the
    /// index blocks, and sets OnCommitRows to Preserve. Blocks that appear out of this order are
    /// not consumed here.
    /// </summary>
    private bool ParseCreateTable(out CreateTableStatement5 node)
    {
        // The range starts at the first prefix keyword or at TABLE, because nothing has been
        // consumed yet.
        node = new CreateTableStatement5(LookAheadToken.TextRange);
        TokenId kind;

        // The start set is indexed by the token id, and a nonzero entry means this token can begin
        // the prefix-and-TABLE form. This requires the table to have an entry for every TokenId
        // value.
        if (GetCreateTableStartSet()[(int)LookAheadToken.Id] != 0)
        {
            kind = PeekTokenKind();
            if (kind is TokenId.Multiset or TokenId.Set)
            {
                switch (PeekTokenKind())
                {
                    case TokenId.Multiset:
                        Advance();
                        // The table type is set only when MULTISET or SET is present; otherwise
                        // the node keeps its initial value.
                        node.SetTableType(TableType.Multiset);
                        break;
                    case TokenId.Set:
                        Advance();
                        node.SetTableType(TableType.Set);
                        break;
                    default:
                        return false;
                }
            }

            kind = PeekTokenKind();
            if (kind is TokenId.Global or TokenId.Volatile)
            {
                switch (PeekTokenKind())
                {
                    case TokenId.Global:
                        Advance();
                        // GLOBAL is accepted only when TEMPORARY follows; the pair is consumed
                        // without changing the node.
                        if (!ExpectToken(TokenId.Temporary)) return false;
                        break;
                    case TokenId.Volatile:
                        Advance();
                        node.SetIsVolatile(true);
                        break;
                    default:
                        return false;
                }
            }

            if (PeekTokenKind() == TokenId.Foreign)
            {
                Advance();
                // The Foreign keyword also sets the flag passed to SetIsVolatile.
                node.SetIsVolatile(true);
            }
            // TRACE is consumed and not recorded.
            if (PeekTokenKind() == TokenId.Trace)
            {
                Advance();
            }
            // TABLE is required after any prefix keywords in this branch.
            if (!ExpectToken(TokenId.Table)) return false;
        }
        else if (PeekTokenKind() == TokenId.Ct)
        {
            // The Ct token stands in for both the prefix keywords and TABLE.
            if (!ExpectToken(TokenId.Ct)) return false;
        }
        else
        {
            return false;
        }

        if (!ParseObjectName(out QualifiedNameExpression tableName)) return false;
        node.TableName = tableName;

        // Because && binds tighter than ||, a comma continues the loop only when
        // IsTableOptionSeparator also holds. An option keyword continues it without a comma.
        while (IsTableOption() || IsCurrentToken(TokenId.Comma) && IsTableOptionSeparator())
        {
            // The comma is consumed first so that ParseTableOption starts on the option itself.
            if (PeekTokenKind() == TokenId.Comma) Advance();
            if (!ParseTableOption(out TableOption option)) return false;
            node.Attributes.Add(option);
        }

        if (PeekTokenKind() == TokenId.OpenParen)
        {
            Advance();
            // The item list is optional inside the parentheses, so "()" is accepted with no items,
            // since the closing paren is checked either way.
            if (GetTableItemStartSet()[(int)LookAheadToken.Id] != 0
                || IsCurrentToken(TokenId.UnicodeIdentifier)
                || IsCurrentToken(TokenId.Period)
                || IsCurrentToken(TokenId.OpenParen)
                || IsCurrentTokenPair(TokenId.Check, TokenId.OpenParen)
                || IsPlainColumnName()
                || IsTableConstraintStart()
                || IsTemporalModifier())
            {
                if (!ParseTableItem(out ColumnReference2 firstItem)) return false;
                node.Items.Add(firstItem);
                // Items continue for as long as TryConsumeConstraintSeparator succeeds; its result
                // alone ends the list.
                while (TryConsumeConstraintSeparator())
                {
                    if (!ParseTableItem(out ColumnReference2 nextItem)) return false;
                    node.Items.Add(nextItem);
                }
            }
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }

        // USING has two forms: a parenthesized list with optional commas that runs until ")", or a
        // bare sequence of options with no commas.
        if (PeekTokenKind() == TokenId.Using)
        {
            Advance();
            if (IsCurrentToken(TokenId.OpenParen))
            {
                Advance();
                kind = PeekTokenKind();
                if (kind is TokenId.Identifier or TokenId.QuotedIdentifier
                    || IsCurrentToken(TokenId.UnicodeIdentifier)
                    || IsPlainColumnName())
                {
                    if (!ParseUsingOption(out ExpressionListNode2 firstOption)) return false;
                    node.TableOptions.Add(firstOption);
                    // The loop ends only at ")", and a failing option returns false. Commas
                    // between options are optional, so "(a b, c)" gives three options.
                    while (!IsCurrentToken(TokenId.CloseParen))
                    {
                        if (PeekTokenKind() == TokenId.Comma) Advance();
                        if (!ParseUsingOption(out ExpressionListNode2 nextOption)) return false;
                        node.TableOptions.Add(nextOption);
                    }
                }
                // An empty "USING ()" is accepted with no options.
                if (!ExpectToken(TokenId.CloseParen)) return false;
            }
            else
            {
                kind = PeekTokenKind();
                if (kind is TokenId.Identifier or TokenId.QuotedIdentifier
                    || IsCurrentToken(TokenId.UnicodeIdentifier)
                    || IsPlainColumnName())
                {
                    if (!ParseUsingOption(out ExpressionListNode2 firstOption)) return false;
                    node.TableOptions.Add(firstOption);
                    // After the first bare option, only Identifier or QuotedIdentifier tokens
                    // continue the sequence, even though the first option may also start with a
                    // Unicode identifier or a plain column name.
                    while (IsCurrentToken(TokenId.Identifier) || IsCurrentToken(TokenId.QuotedIdentifier))
                    {
                        if (!ParseUsingOption(out ExpressionListNode2 nextOption)) return false;
                        node.TableOptions.Add(nextOption);
                    }
                }
                else
                {
                    // A bare USING with no option after it fails the whole statement.
                    return false;
                }
            }
        }

        // First index-option pass. Further clauses continue on a comma or on PRIMARY, UNIQUE,
        // INDEX, NO or PARTITION, so "PRIMARY INDEX (a) PARTITION BY x" needs no comma between its
        // parts.
        if (GetIndexOptionStartSet()[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseIndexOptions(out TableIndexOptions firstIndex)) return false;
            node.IndexOptions.Add(firstIndex);
            while (IsCurrentToken(TokenId.Comma)
                || IsCurrentToken(TokenId.Primary)
                || IsCurrentToken(TokenId.Unique)
                || IsCurrentToken(TokenId.Index)
                || IsCurrentToken(TokenId.No)
                || IsCurrentToken(TokenId.Partition))
            {
                if (PeekTokenKind() == TokenId.Comma) Advance();
                if (!ParseIndexOptions(out TableIndexOptions nextIndex)) return false;
                node.IndexOptions.Add(nextIndex);
            }
        }

        // Trailing constraints outside the parentheses go into the same Items list as the column
        // items, after them.
        if (IsCurrentToken(TokenId.Constraint) || IsCurrentToken(TokenId.References) || IsCurrentToken(TokenId.Normalize))
        {
            if (!ParseTableItem(out ColumnReference2 firstTrailing)) return false;
            node.Items.Add(firstTrailing);
            // Unlike the parenthesized list, trailing items must be separated by plain commas.
            while (IsCurrentToken(TokenId.Comma))
            {
                Advance();
                if (!ParseTableItem(out ColumnReference2 nextTrailing)) return false;
                node.Items.Add(nextTrailing);
            }
        }

        if (!ParseOnCommitRows(node)) return false;

        // AS takes either a parenthesized select, stored in Partition, or an object name, stored
        // in Owner; nothing else is accepted.
        if (PeekTokenKind() == TokenId.As)
        {
            Advance();
            if (PeekTokenKind() == TokenId.OpenParen)
            {
                Advance();
                if (!ParseSelectStatement(out SubqueryExpression query)) return false;
                node.Partition = query;
                if (!ExpectToken(TokenId.CloseParen)) return false;
            }
            else if (GetObjectNameStartSet()[(int)LookAheadToken.Id] != 0
                || IsCurrentToken(TokenId.UnicodeIdentifier)
                || IsPlainColumnName())
            {
                if (!ParseObjectName(out QualifiedNameExpression sourceName)) return false;
                node.Owner = sourceName;
            }
            else
            {
                return false;
            }

            if (PeekTokenKind() == TokenId.With)
            {
                Advance();
                // WITH sets the log flag to true and WITH NO resets it to false, and DATA is
                // required in both cases. For "AS t2 WITH NO DATA AND STATISTICS", Owner is t2,
                // the log flag ends false and the fallback flag is true.
                node.SetLogEnabled(true);
                if (PeekTokenKind() == TokenId.No)
                {
                    Advance();
                    node.SetLogEnabled(false);
                }
                if (!ExpectToken(TokenId.Data)) return false;
                if (PeekTokenKind() == TokenId.And)
                {
                    Advance();
                    if (!ExpectToken(TokenId.Statistics)) return false;
                    node.SetFallbackEnabled(true);
                }
            }
        }

        // Second index-option pass, so index clauses may come before or after the AS part. Both
        // passes append to the same IndexOptions list.
        if (GetIndexOptionStartSet()[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseIndexOptions(out TableIndexOptions firstIndex)) return false;
            node.IndexOptions.Add(firstIndex);
            while (IsCurrentToken(TokenId.Comma)
                || IsCurrentToken(TokenId.Primary)
                || IsCurrentToken(TokenId.Unique)
                || IsCurrentToken(TokenId.Index)
                || IsCurrentToken(TokenId.No)
                || IsCurrentToken(TokenId.Partition))
            {
                if (PeekTokenKind() == TokenId.Comma) Advance();
                if (!ParseIndexOptions(out TableIndexOptions nextIndex)) return false;
                node.IndexOptions.Add(nextIndex);
            }
        }

        // ON COMMIT may also come last, after the AS part and its index options.
        if (!ParseOnCommitRows(node)) return false;

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// ON COMMIT DELETE|PRESERVE ROWS into OnCommitRows; true with nothing consumed when ON is not
    /// next.
    /// </summary>
    private bool ParseOnCommitRows(CreateTableStatement5 node)
    {
        // ON must be followed by COMMIT, then DELETE or PRESERVE, then ROWS; any other word there
        // fails.
        if (PeekTokenKind() == TokenId.On)
        {
            Advance();
            if (!ExpectToken(TokenId.Commit)) return false;
            switch (PeekTokenKind())
            {
                case TokenId.Delete:
                    Advance();
                    node.SetOnCommitRows(OnCommitRowsType.Delete);
                    break;
                case TokenId.Preserve:
                    Advance();
                    node.SetOnCommitRows(OnCommitRowsType.Preserve);
                    break;
                default:
                    return false;
            }
            if (!ExpectToken(TokenId.Rows)) return false;
        }
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword, then FOR and a target name, then zero or more column groups
    /// for as long as an identifier follows.
    /// </summary>
    private bool ParseCreateView(out OptionedStatement node)
    {
        node = new OptionedStatement(LookAheadToken.TextRange);
        // The node gets the parser's IsReplacing flag, so the caller must set that flag for this
        // statement before the call.
        node.SetEnabled(IsReplacing);
        Advance();
        if (!ExpectToken(TokenId.For)) return false;
        if (!ParseObjectName(out QualifiedNameExpression target)) return false;
        node.Target = target;
        // The list ends at the first token that is not an Identifier or QuotedIdentifier, and an
        // empty list is accepted.
        while (IsCurrentToken(TokenId.Identifier) || IsCurrentToken(TokenId.QuotedIdentifier))
        {
            if (!ParseInsertColumns(out ListHolderNode item)) return false;
            node.Items.Add(item);
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a trigger in fixed order. The order is name, optional ENABLED or DISABLED, optional
    /// ORDER literal, required timing, optional temporal qualifier, required event, optional ON
    /// table, a second optional ORDER, REFERENCING, FOR EACH, WHEN, and then the body.
    /// </summary>
    private bool ParseCreateTrigger(out TriggerStatement3 node)
    {
        node = new TriggerStatement3(LookAheadToken.TextRange);
        TokenId kind;
        // FlagOne records IsReplacing as it was set by the caller.
        node.SetFlagOne(IsReplacing);
        Advance();

        if (!ParseObjectName(out QualifiedNameExpression triggerName)) return false;
        node.First = triggerName;

        kind = PeekTokenKind();
        if (kind is TokenId.Enabled or TokenId.Disabled)
        {
            switch (PeekTokenKind())
            {
                case TokenId.Enabled:
                    Advance();
                    node.SetEnabledKeyword(EnabledKw.Enabled);
                    break;
                case TokenId.Disabled:
                    Advance();
                    node.SetEnabledKeyword(EnabledKw.Disabled);
                    break;
                default:
                    return false;
            }
        }

        // An ORDER literal may appear here, stored in FirstOptions, and again after the ON table,
        // stored in SecondOptions; both may be present.
        if (PeekTokenKind() == TokenId.Order)
        {
            Advance();
            if (!ParseLiteral(out NamedNodeBase firstOrder)) return false;
            node.FirstOptions = firstOrder;
        }

        // Timing is required. INSTEAD must be followed by OF, giving InsteadOf.
        switch (PeekTokenKind())
        {
            case TokenId.After:
                Advance();
                node.SetTiming(TriggerTiming.After);
                break;
            case TokenId.Before:
                Advance();
                node.SetTiming(TriggerTiming.Before);
                break;
            case TokenId.Instead:
                Advance();
                if (!ExpectToken(TokenId.Of)) return false;
                node.SetTiming(TriggerTiming.InsteadOf);
                break;
            default:
                return false;
        }

        // Inside a temporal modifier, the qualifier and the dimension are each optional.
        // "SEQUENCED VALIDTIME" sets both, while "VALIDTIME" alone sets only the dimension.
        if (IsTemporalModifier())
        {
            if (GetTemporalQualifierStartSet()[(int)LookAheadToken.Id] != 0)
            {
                switch (PeekTokenKind())
                {
                    case TokenId.Current:
                        Advance();
                        node.SetTemporalKind(TemporalQualifierKind.Current);
                        break;
                    case TokenId.Nonsequenced:
                        Advance();
                        node.SetTemporalKind(TemporalQualifierKind.Nonsequenced);
                        break;
                    case TokenId.Sequenced:
                        Advance();
                        node.SetTemporalKind(TemporalQualifierKind.Sequenced);
                        break;
                    default:
                        return false;
                }
            }

            kind = PeekTokenKind();
            if (kind is TokenId.Transactiontime or TokenId.Validtime)
            {
                switch (PeekTokenKind())
                {
                    case TokenId.Transactiontime:
                        Advance();
                        node.SetTemporalDimension(TemporalDim.Transactiontime);
                        break;
                    case TokenId.Validtime:
                        Advance();
                        node.SetTemporalDimension(TemporalDim.Validtime);
                        break;
                    default:
                        return false;
                }
            }
        }

        // The event is required. Only UPDATE may take "OF c1, c2", and those column names go into
        // Conditions.
        switch (PeekTokenKind())
        {
            case TokenId.Insert:
                Advance();
                node.SetTriggerEvent(TriggerEvent.Insert);
                break;
            case TokenId.Update:
                Advance();
                node.SetTriggerEvent(TriggerEvent.Update);
                if (PeekTokenKind() == TokenId.Of)
                {
                    Advance();
                    if (!ParseObjectName(out IdentifierNode firstColumn)) return false;
                    node.Conditions.Add(firstColumn);
                    while (PeekTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseObjectName(out IdentifierNode nextColumn)) return false;
                        node.Conditions.Add(nextColumn);
                    }
                }
                break;
            case TokenId.Delete:
                Advance();
                node.SetTriggerEvent(TriggerEvent.Delete);
                break;
            default:
                return false;
        }

        if (PeekTokenKind() == TokenId.On)
        {
            Advance();
            if (!ParseObjectName(out QualifiedNameExpression tableName)) return false;
            node.Second = tableName;
        }

        if (PeekTokenKind() == TokenId.Order)
        {
            Advance();
            if (!ParseLiteral(out NamedNodeBase secondOrder)) return false;
            node.SecondOptions = secondOrder;
        }

        if (PeekTokenKind() == TokenId.Referencing)
        {
            Advance();
            // Old and New start a reference. An identifier also starts one unless the token is FOR
            // or WHEN, which begin the next clauses.
            while (IsCurrentToken(TokenId.Old)
                || IsCurrentToken(TokenId.New)
                || (IsCurrentToken(TokenId.Identifier) || IsCurrentToken(TokenId.QuotedIdentifier))
                    && !IsCurrentToken(TokenId.For) && !IsCurrentToken(TokenId.When))
            {
                if (!ParseTriggerReference(out TriggerReferenceNode reference)) return false;
                node.Actions.Add(reference);
            }
        }

        // FOR must be followed by EACH and then ROW or STATEMENT.
        if (PeekTokenKind() == TokenId.For)
        {
            Advance();
            if (!ExpectToken(TokenId.Each)) return false;
            switch (PeekTokenKind())
            {
                case TokenId.Row:
                    Advance();
                    node.SetForEach(TriggerForEach.Row);
                    break;
                case TokenId.Statement:
                    Advance();
                    node.SetForEach(TriggerForEach.Statement);
                    break;
                default:
                    return false;
            }
        }

        // The WHEN condition must be in parentheses.
        if (PeekTokenKind() == TokenId.When)
        {
            Advance();
            if (!ExpectToken(TokenId.OpenParen)) return false;
            if (!ParseOrExpression(out Expression condition)) return false;
            node.Condition = condition;
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }

        // The body takes one of three forms: "( s1; s2 )", "BEGIN [ATOMIC] [(] s1; s2 [)] END", or
        // a single statement.
        kind = PeekTokenKind();
        if (kind == TokenId.OpenParen)
        {
            Advance();
            node.SetBodyForm(BodyForm.Paren);
            if (!ParseStatement2(out Statement firstStatement)) return false;
            node.Body.Add(firstStatement);
            // After each semicolon, a statement is parsed only if bitmask A says the token can
            // start one. This means "(s1; s2;)" is accepted and yields two statements.
            while (PeekTokenKind() == TokenId.Semicolon)
            {
                Advance();
                if (GetKeywordBitmaskA()[(int)LookAheadToken.Id] != 0)
                {
                    if (!ParseStatement2(out Statement nextStatement)) return false;
                    node.Body.Add(nextStatement);
                }
            }
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }
        else if (kind == TokenId.Begin)
        {
            Advance();
            node.SetBodyForm(BodyForm.Begin);
            if (IsCurrentToken(TokenId.Atomic))
            {
                // The ATOMIC token is consumed through ParseObjectName and the name is discarded;
                // only FlagTwo records it.
                if (!ParseObjectName(out IdentifierNode _)) return false;
                node.SetFlagTwo(true);
            }
            // An open paren after BEGIN sets FlagThree. The close paren before END is optional and
            // is checked separately, so the two need not match.
            if (IsCurrentToken(TokenId.OpenParen))
            {
                Advance();
                node.SetFlagThree(true);
            }
            // A first statement is optional, so "BEGIN END" yields an empty body.
            if (GetKeywordBitmaskA()[(int)LookAheadToken.Id] != 0)
            {
                if (!ParseStatement2(out Statement firstStatement)) return false;
                node.Body.Add(firstStatement);
            }
            while (IsCurrentToken(TokenId.Semicolon))
            {
                Advance();
                if (GetKeywordBitmaskA()[(int)LookAheadToken.Id] != 0)
                {
                    if (!ParseStatement2(out Statement nextStatement)) return false;
                    node.Body.Add(nextStatement);
                }
            }
            if (IsCurrentToken(TokenId.CloseParen))
            {
                Advance();
            }
            if (!ExpectToken(TokenId.End)) return false;
        }
        else
        {
            // The single-statement form fails unless the look-ahead can start a statement.
            if (GetKeywordBitmaskA()[(int)LookAheadToken.Id] == 0) return false;
            if (!ParseStatement2(out Statement singleStatement)) return false;
            node.Body.Add(singleStatement);
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword, a type name and AS. It then parses one of three shapes: VARRAY
    /// with ranges and an element type, a base type with optional ARRAY bounds, or a parenthesized
    /// attribute list. After that come optional DEFAULT, [NOT] INSTANTIABLE, [NOT] FINAL and method
    /// specifications.
    /// </summary>
    private bool ParseColumnDefinition(out ArrayStatement node)
    {
        node = new ArrayStatement(LookAheadToken.TextRange);
        Advance();
        if (!ParseObjectName(out QualifiedNameExpression typeName)) return false;
        node.Target = typeName;
        if (!ExpectToken(TokenId.As)) return false;

        if (IsCurrentToken(TokenId.Varray))
        {
            Advance();
            node.SetKeyword(ArrayKeyword.Varray);
            if (!ExpectToken(TokenId.OpenParen)) return false;
            // VARRAY needs at least one parenthesized range, and extra "(...)" groups add more
            // entries to Constraints.
            if (!ParseNumericRange(out FlaggedPairNode firstRange)) return false;
            node.Constraints.Add(firstRange);
            if (!ExpectToken(TokenId.CloseParen)) return false;
            while (IsCurrentToken(TokenId.OpenParen))
            {
                Advance();
                if (!ParseNumericRange(out FlaggedPairNode nextRange)) return false;
                node.Constraints.Add(nextRange);
                if (!ExpectToken(TokenId.CloseParen)) return false;
            }
            if (PeekTokenKind() == TokenId.Of)
            {
                Advance();
                // OF before the element type is optional and sets the Declared flag.
                node.SetDeclared(true);
            }
            if (!ParseDataType(out DataTypeNode2 elementType)) return false;
            node.Detail = elementType;
        }
        else if (GetParseTable28()[(int)LookAheadToken.Id] != 0
            || (IsCurrentToken(TokenId.Identifier) || IsCurrentToken(TokenId.QuotedIdentifier) || IsPlainColumnName())
                && (!IsColumnAttribute() && !IsCurrentToken(TokenId.Overriding)))
        {
            // This path is taken when table 28 flags the token, or when an identifier is neither a
            // column attribute nor OVERRIDING.
            if (!ParseDataType(out DataTypeNode2 baseType)) return false;
            node.Detail = baseType;
            if (PeekTokenKind() == TokenId.Array)
            {
                Advance();
                node.SetKeyword(ArrayKeyword.Array);
                // Each "[...]" after ARRAY adds one range, so "ARRAY[a][b]" gives two. ARRAY with
                // no brackets is accepted with no constraints.
                while (PeekTokenKind() == TokenId.OpenBracket)
                {
                    Advance();
                    if (!ParseNumericRange(out FlaggedPairNode range)) return false;
                    node.Constraints.Add(range);
                    if (!ExpectToken(TokenId.CloseBracket)) return false;
                }
            }
        }
        else if (PeekTokenKind() == TokenId.OpenParen)
        {
            Advance();
            // The attribute list needs at least one entry, separated by commas.
            if (!TryParseTargetClause(out ColumnDefinitionNode3 firstColumn)) return false;
            node.Columns.Add(firstColumn);
            while (PeekTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!TryParseTargetClause(out ColumnDefinitionNode3 nextColumn)) return false;
                node.Columns.Add(nextColumn);
            }
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }
        else
        {
            return false;
        }

        // DEFAULT NULL sets the Constant flag, and any other accepted start stores an expression
        // in Value. DEFAULT followed by neither fails.
        if (IsCurrentToken(TokenId.Default))
        {
            Advance();
            if (PeekTokenKind() == TokenId.Null)
            {
                Advance();
                node.SetConstant(true);
            }
            else if (GetParseTable05()[(int)LookAheadToken.Id] != 0
                || IsCurrentToken(TokenId.Minus)
                || IsCurrentToken(TokenId.UnicodeIdentifier)
                || IsPlainColumnName()
                || IsSelectItemStart()
                || IsSubqueryStart())
            {
                if (!ParseOrExpression(out Expression value)) return false;
                node.Value = value;
            }
            else
            {
                return false;
            }
        }

        // NOT INSTANTIABLE sets both the Indexed and Nullable flags, while INSTANTIABLE alone sets
        // only Nullable.
        if (IsCurrentToken(TokenId.Instantiable) || IsCurrentTokenPair(TokenId.Not, TokenId.Instantiable))
        {
            if (PeekTokenKind() == TokenId.Not)
            {
                Advance();
                node.SetIndexed(true);
            }
            if (!ExpectToken(TokenId.Instantiable)) return false;
            node.SetNullable(true);
        }

        // NOT FINAL sets both the Default and Unique flags, while FINAL alone sets only Unique.
        if (IsCurrentToken(TokenId.Final) || IsCurrentTokenPair(TokenId.Not, TokenId.Final))
        {
            if (PeekTokenKind() == TokenId.Not)
            {
                Advance();
                node.SetDefault(true);
            }
            if (!ExpectToken(TokenId.Final)) return false;
            node.SetUnique(true);
        }

        // A comma is not consumed here, so ParseConstraintDefinition gets it as its first token.
        while (IsCurrentToken(TokenId.Comma)
            || IsCurrentToken(TokenId.Method)
            || IsCurrentToken(TokenId.Instance)
            || IsCurrentToken(TokenId.Constructor))
        {
            if (!ParseConstraintDefinition(out ConstraintDefinition modifier)) return false;
            node.Modifiers.Add(modifier);
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads the object kind from USER, DATABASE, ROLE, PROFILE or EXTERNAL ROLE, then parses the
    /// name, an optional FROM owner and optional AS settings.
    /// </summary>
    private bool ParseCreateUserObject(out UserObjectStatement node)
    {
        node = new UserObjectStatement(LookAheadToken.TextRange);
        switch (PeekTokenKind())
        {
            case TokenId.User:
                Advance();
                node.SetKind(UserObjectKind.User);
                break;
            case TokenId.Database:
                Advance();
                node.SetKind(UserObjectKind.Database);
                break;
            case TokenId.Role:
                Advance();
                node.SetKind(UserObjectKind.Role);
                break;
            case TokenId.Profile:
                Advance();
                node.SetKind(UserObjectKind.Profile);
                break;
            default:
                if (IsCurrentToken(TokenId.External))
                {
                    Advance();
                    if (!ExpectToken(TokenId.Role)) return false;
                    // EXTERNAL ROLE is stored as the plain Role kind, so the node does not tell it
                    // apart from ROLE.
                    node.SetKind(UserObjectKind.Role);
                }
                else
                {
                    return false;
                }
                break;
        }

        if (!ParseObjectName(out QualifiedNameExpression name)) return false;
        node.Name = name;

        if (PeekTokenKind() == TokenId.From)
        {
            Advance();
            if (!ParseObjectName(out QualifiedNameExpression owner)) return false;
            node.Owner = owner;
        }

        if (PeekTokenKind() == TokenId.As)
        {
            Advance();
            // The settings loop runs while bitmask C, a Unicode identifier or a plain column name
            // matches. A comma is consumed only when that test has already accepted it as the
            // current token.
            while (GetKeywordBitmaskC()[(int)LookAheadToken.Id] != 0
                || IsCurrentToken(TokenId.UnicodeIdentifier)
                || IsPlainColumnName())
            {
                if (PeekTokenKind() == TokenId.Comma) Advance();
                if (!ParseDatabaseOption(out DatabaseOptions option)) return false;
                node.Members.Add(option);
            }
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword and a name stored in Left. If ROOT follows, a second name is
    /// stored in Right.
    /// </summary>
    private bool ParseCreateRoot(out TwoOperandStatement node)
    {
        node = new TwoOperandStatement(LookAheadToken.TextRange);
        Advance();
        if (!ParseObjectName(out QualifiedNameExpression left)) return false;
        node.Left = left;
        if (PeekTokenKind() == TokenId.Root)
        {
            Advance();
            if (!ParseObjectName(out QualifiedNameExpression right)) return false;
            node.Right = right;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword and stores the following name token in Literal.
    /// </summary>
    private bool ParseDrop(out DateTimeLiteralExpression node)
    {
        node = new DateTimeLiteralExpression(LookAheadToken.TextRange);
        Advance();
        if (!ParseNameToken(out StringLiteral2 literal)) return false;
        node.Literal = literal;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Requires DECLARE, a name and CONDITION. A FOR clause, if present, is parsed to consume its
    /// tokens and its result is discarded.
    /// </summary>
    private bool ParseLocking(out AssignmentStatement4 node)
    {
        node = new AssignmentStatement4(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Declare)) return false;
        if (!ParseObjectName(out IdentifierNode name)) return false;
        node.Name = name;
        if (!ExpectToken(TokenId.Condition)) return false;
        if (PeekTokenKind() == TokenId.For)
        {
            Advance();
            if (!ParseHandlerCondition(out HandlerClause _)) return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a cursor declaration: DECLARE, a name, optional NO and SCROLL, CURSOR, an optional
    /// WITH or WITHOUT part, then FOR and either a query or a name. Only the name, the query and
    /// the FOR name reach the node.
    /// </summary>
    private bool ParseCreateProcedure(out TeradataTripleStatement node)
    {
        node = new TeradataTripleStatement(LookAheadToken.TextRange);
        TokenId kind;

        if (!ExpectToken(TokenId.Declare)) return false;
        if (!ParseObjectName(out IdentifierNode head)) return false;
        node.Head = head;

        if (IsCurrentToken(TokenId.No)) Advance();
        if (IsCurrentToken(TokenId.Scroll)) Advance();
        if (!ExpectToken(TokenId.Cursor)) return false;

        if (IsCurrentToken(TokenId.With) || IsCurrentToken(TokenId.Without))
        {
            if (IsCurrentToken(TokenId.With))
            {
                Advance();
            }
            else
            {
                // The WITHOUT token is consumed through ParseObjectName, so it passes only if it
                // meets the name tests just below; otherwise the statement fails.
                kind = PeekTokenKind();
                if (kind is TokenId.Identifier or TokenId.QuotedIdentifier
                    || IsCurrentToken(TokenId.UnicodeIdentifier)
                    || IsPlainColumnName())
                {
                    if (!ParseObjectName(out IdentifierNode _)) return false;
                }
                else
                {
                    return false;
                }
            }
            // RETURN, ONLY and "TO name" are each optional and consumed without changing the node.
            if (IsCurrentToken(TokenId.Return)) Advance();
            if (IsCurrentToken(TokenId.Only)) Advance();
            if (IsCurrentToken(TokenId.To))
            {
                Advance();
                if (!ParseObjectName(out IdentifierNode _)) return false;
            }
        }

        if (!ExpectToken(TokenId.For)) return false;

        // A query start after FOR fills Middle. Otherwise a name fills Tail, so exactly one of the
        // two is set on success.
        if (IsCurrentToken(TokenId.Select)
            || IsCurrentToken(TokenId.With)
            || IsCurrentToken(TokenId.OpenParen)
            || IsCurrentToken(TokenId.Sel))
        {
            if (!ParseStatement(out Statement middle)) return false;
            node.Middle = middle;
        }
        else
        {
            kind = PeekTokenKind();
            if (kind is TokenId.Identifier or TokenId.QuotedIdentifier
                || IsCurrentToken(TokenId.UnicodeIdentifier)
                || IsPlainColumnName())
            {
                if (!ParseObjectName(out IdentifierNode tail)) return false;
                node.Tail = tail;
            }
            else
            {
                return false;
            }
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword and then one or more comma-separated entries, each parsed by
    /// the ParseColumnDefinition overload that yields a ComplexReferenceNode.
    /// </summary>
    private bool ParseGrant(out StatementBlockNode2 node)
    {
        node = new StatementBlockNode2(LookAheadToken.TextRange);
        Advance();
        if (!ParseColumnDefinition(out ComplexReferenceNode first)) return false;
        node.Statements.Add(first);
        while (IsCurrentToken(TokenId.Comma))
        {
            Advance();
            if (!ParseColumnDefinition(out ComplexReferenceNode next)) return false;
            node.Statements.Add(next);
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword. A parenthesized expression after it is optional, and without
    /// one Inner stays unset.
    /// </summary>
    private bool ParseOptionClause(out WrappedExpression node)
    {
        node = new WrappedExpression(LookAheadToken.TextRange);
        Advance();
        if (PeekTokenKind() == TokenId.OpenParen)
        {
            Advance();
            if (!ParseOrExpression(out Expression inner)) return false;
            node.Inner = inner;
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword, then a condition, DO, and statements until
    /// IsConditionalKeyword holds. Semicolons between statements are optional.
    /// </summary>
    private bool ParseLoop(out BlockStatementNode node)
    {
        node = new BlockStatementNode(LookAheadToken.TextRange);
        Advance();
        if (!ParseOrExpression(out Expression condition)) return false;
        node.Condition = condition;
        if (!ExpectToken(TokenId.Do)) return false;
        // The closing keyword is left unconsumed for the caller, and a body with no statements is
        // accepted if that keyword follows DO at once.
        while (!IsConditionalKeyword())
        {
            if (!ParseStatement(out Statement statement)) return false;
            node.Statements.Add(statement);
            if (PeekTokenKind() == TokenId.Semicolon) Advance();
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// With IMMEDIATE, the Flagged mark is set and the following expression is stored in
    /// ReturnValue. Otherwise a name is required, followed optionally by USING and comma-separated
    /// argument expressions.
    /// </summary>
    private bool ParseExecute(out CallStatement node)
    {
        node = new CallStatement(LookAheadToken.TextRange);
        Advance();
        if (IsCurrentToken(TokenId.Immediate))
        {
            Advance();
            node.SetFlagged(true);
            if (!ParseOrExpression(out Expression statementText)) return false;
            node.ReturnValue = statementText;
        }
        else
        {
            TokenId kind = PeekTokenKind();
            if (kind is TokenId.Identifier or TokenId.QuotedIdentifier
                || IsCurrentToken(TokenId.UnicodeIdentifier)
                || IsPlainColumnName())
            {
                if (!ParseObjectName(out IdentifierNode procedureName)) return false;
                node.ProcedureName = procedureName;
                if (PeekTokenKind() == TokenId.Using)
                {
                    Advance();
                    if (!ParseOrExpression(out Expression firstArgument)) return false;
                    node.Arguments.Add(firstArgument);
                    while (PeekTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseOrExpression(out Expression nextArgument)) return false;
                        node.Arguments.Add(nextArgument);
                    }
                }
            }
            else
            {
                return false;
            }
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword and then requires a select statement in parentheses, stored in
    /// Query.
    /// </summary>
    private bool ParseSetSession(out SelectWrapperStatement node)
    {
        node = new SelectWrapperStatement(LookAheadToken.TextRange);
        Advance();
        if (!ExpectToken(TokenId.OpenParen)) return false;
        if (!ParseSelectStatement(out SubqueryExpression query)) return false;
        node.Query = query;
        if (!ExpectToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
