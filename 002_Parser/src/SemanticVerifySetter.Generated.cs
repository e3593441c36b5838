/*
 * Parses the argument and option clauses that follow a DBCC command keyword, with one method per
 * clause shape, each building its own syntax node. Every method starts its node at the look-ahead
 * token and advances past it. It then reads required tokens with TryConsumeToken, and optional
 * ones with a GetLookAheadTokenKind test followed by Advance. Argument values come from
 * ParseOrExpression, ParseIdentifier, ParseMultiPartIdentifier or ParseStringLiteralOperand, and
 * WITH lists go to per-option helpers that each accept one keyword and return a node the parent
 * adds to its list. A method returns false at the first token that breaks its grammar; on success
 * it sets the node's end offset from Token, so the span covers the whole clause.
 */
using Parser.TSQL.Base;
internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// Accepts the command, an optional single parenthesised expression stored in Value, and an
    /// optional WITH NO_INFOMSGS. For example, "(db) WITH NO_INFOMSGS" succeeds with Value set to
    /// db, while "WITH ALL_ERRORMSGS" returns false because NO_INFOMSGS is the only keyword allowed
    /// after WITH.
    /// </summary>
    private bool ParseCheckAllocOptions(out ValueNode leftParenStatementFragment)
    {
        // The node is created before the first Advance so its range starts at the command keyword;
        // every method below keeps this same order.
        leftParenStatementFragment = new ValueNode(LookAheadToken.TextRange);

        // Consumed without any kind check, so the look-ahead must already be on the command
        // keyword when this method is called.
        Advance(); // command

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance(); // open paren

            SqlExpression valueExpression;
            // On failure the method returns at once: the command and open paren stay consumed and
            // the node is left with only the parts parsed so far, a pattern shared by every method
            // here.
            if (!ParseOrExpression(out valueExpression)) return false;
            leftParenStatementFragment.Value = valueExpression;

            // A missing close paren fails the whole clause even though the expression itself
            // parsed.
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        // Reached only after every part that is present has parsed; Token is read after the last
        // Advance, so the span ends at the final consumed token.
        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The WITH part must start with exactly one of ALL_CONSTRAINTS or ALL_ERRORMSGS, optionally
    /// followed by ", NO_INFOMSGS". For example, "WITH ALL_ERRORMSGS, NO_INFOMSGS" passes, while
    /// "WITH NO_INFOMSGS" alone fails at the switch. The chosen keyword is consumed but the node
    /// keeps no field for it; only Target is filled.
    /// </summary>
    private bool ParseCheckCatalogOptions(out CheckConstraintsStatement leftParenStatementFragment)
    {
        leftParenStatementFragment = new CheckConstraintsStatement(LookAheadToken.TextRange);

        Advance(); // command

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance(); // open paren

            SqlExpression targetExpression;
            if (!ParseOrExpression(out targetExpression)) return false;
            leftParenStatementFragment.Target = targetExpression;

            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            // The order is fixed: one of these two keywords must come first, so NO_INFOMSGS can
            // appear only as the second item.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.All_Constraints:
                case TokenId.All_Errormsgs:
                    Advance();
                    break;
                default:
                    return false;
            }

            // At most one extra item is read; after NO_INFOMSGS no further comma is consumed, so a
            // second comma is left for the caller.
            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
            }
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The parenthesised part holds the table expression, stored in Single, and optionally one
    /// NOINDEX or REPAIR keyword. The WITH part is a comma-separated list of one or more options,
    /// each parsed by ParseCheckTableOption and added to Items in source order. Tracing "(t,
    /// REPAIR_FAST) WITH TABLOCK, MAXDOP = 4": Single is t, REPAIR_FAST is consumed, and Items gets
    /// two nodes, the second holding 4 in Inner.
    /// </summary>
    private bool ParseCheckTableOptions(out ChildAndListNode leftParenStatementFragment)
    {
        leftParenStatementFragment = new ChildAndListNode(LookAheadToken.TextRange);

        Advance(); // command

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance(); // open paren

            SqlExpression tableExpression;
            if (!ParseOrExpression(out tableExpression)) return false;
            leftParenStatementFragment.Single = tableExpression;

            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                // Exactly one keyword must follow the comma; a comma with nothing valid after it
                // returns false. The keyword is only consumed, and the node records no choice.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Noindex:
                    case TokenId.Repair_Allow_Data_Loss:
                    case TokenId.Repair_Fast:
                    case TokenId.Repair_Rebuild:
                        Advance();
                        break;
                    default:
                        return false;
                }
            }

            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            ParenthesizedNode4 option;
            // At least one option must follow WITH; a WITH followed by anything outside the
            // helper's switch returns false.
            if (!ParseCheckTableOption(out option)) return false;
            leftParenStatementFragment.Items.Add(option);

            // The loop stops at the first token that is not a comma. A trailing comma, as in "WITH
            // TABLOCK," at the end of input, makes the next helper call fail and the whole clause
            // return false.
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                ParenthesizedNode4 nextOption;
                if (!ParseCheckTableOption(out nextOption)) return false;
                leftParenStatementFragment.Items.Add(nextOption);
            }
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts a single option: either one of seven bare keywords, which leaves Inner unset, or
    /// MAXDOP = expression, whose value goes to Inner. Nothing tracks which options were already
    /// seen, so a repeated keyword is accepted by the list loop.
    /// </summary>
    private bool ParseCheckTableOption(out ParenthesizedNode4 leftParenStatementFragment)
    {
        leftParenStatementFragment = new ParenthesizedNode4(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.All_Errormsgs:
            case TokenId.Extended_Logical_Checks:
            case TokenId.No_Infomsgs:
            case TokenId.Tablock:
            case TokenId.Estimateonly:
            case TokenId.Physical_Only:
            case TokenId.Data_Purity:
                Advance();
                break;
            case TokenId.Maxdop:
                {
                    Advance(); // Maxdop

                    // The equals sign is required: "MAXDOP 4" returns false after MAXDOP has
                    // already been consumed.
                    if (!TryConsumeToken(TokenId.Equality)) return false;

                    SqlExpression maxDopExpression;
                    if (!ParseOrExpression(out maxDopExpression)) return false;
                    leftParenStatementFragment.Inner = maxDopExpression;
                    break;
                }
            default:
                return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Has the same shape as ParseCheckTableOptions, with two differences. The parenthesised part
    /// allows only NOINDEX after the comma, with the database expression going to Head. The WITH
    /// options come from ParseCheckDbOption, which has no EXTENDED_LOGICAL_CHECKS or DATA_PURITY
    /// case.
    /// </summary>
    private bool ParseCheckDbOptions(out ListedNode leftParenStatementFragment)
    {
        leftParenStatementFragment = new ListedNode(LookAheadToken.TextRange);

        Advance(); // command

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance(); // open paren

            SqlExpression databaseNameExpression;
            if (!ParseOrExpression(out databaseNameExpression)) return false;
            leftParenStatementFragment.Head = databaseNameExpression;

            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                // For example, "(db, REPAIR_FAST)" returns false here because NOINDEX is the only
                // token accepted after the comma.
                if (!TryConsumeToken(TokenId.Noindex)) return false;
            }

            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            OptionNode option;
            if (!ParseCheckDbOption(out option)) return false;
            leftParenStatementFragment.Items.Add(option);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                OptionNode nextOption;
                if (!ParseCheckDbOption(out nextOption)) return false;
                leftParenStatementFragment.Items.Add(nextOption);
            }
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts five bare keywords, which leave Option unset, or MAXDOP = expression, which stores
    /// the expression in Option. Any other token, including EXTENDED_LOGICAL_CHECKS, returns false.
    /// </summary>
    private bool ParseCheckDbOption(out OptionNode leftParenStatementFragment)
    {
        leftParenStatementFragment = new OptionNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.All_Errormsgs:
            case TokenId.No_Infomsgs:
            case TokenId.Tablock:
            case TokenId.Estimateonly:
            case TokenId.Physical_Only:
                Advance();
                break;
            case TokenId.Maxdop:
                {
                    Advance(); // Maxdop

                    if (!TryConsumeToken(TokenId.Equality)) return false;

                    SqlExpression maxDopExpression;
                    if (!ParseOrExpression(out maxDopExpression)) return false;
                    leftParenStatementFragment.Option = maxDopExpression;
                    break;
                }
            default:
                return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The parentheses are required and hold the table expression, stored in Lower, optionally
    /// followed by NORESEED or RESEED. RESEED may carry its own value, stored in Upper. "(t,
    /// RESEED, 10)" fills Lower with t and Upper with 10, and "(t, RESEED)" leaves Upper unset.
    /// </summary>
    private bool ParseCheckIdentOptions(out RangeNode3 leftParenStatementFragment)
    {
        leftParenStatementFragment = new RangeNode3(LookAheadToken.TextRange);

        Advance(); // command

        // Unlike the optional-paren methods above, a command with no open paren returns false
        // here.
        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        SqlExpression tableExpression;
        if (!ParseOrExpression(out tableExpression)) return false;
        leftParenStatementFragment.Lower = tableExpression;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance(); // comma

            switch (GetLookAheadTokenKind())
            {
                case TokenId.Noreseed:
                    Advance(); // Noreseed
                    break;
                case TokenId.Reseed:
                    Advance(); // Reseed

                    // Only RESEED may carry a value. With "(t, NORESEED, 10)", NORESEED is
                    // consumed, the comma is not, and the close-paren check below returns false.
                    if (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance(); // comma

                        SqlExpression reseedExpression;
                        if (!ParseOrExpression(out reseedExpression)) return false;
                        leftParenStatementFragment.Upper = reseedExpression;
                    }
                    break;
                default:
                    return false;
            }
        }

        // WITH NO_INFOMSGS is allowed only after the close paren, never inside the argument list.
        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Follows the grammar of ParseCheckTableOptions, but the first argument is read with
    /// ParseMultiPartIdentifier into Table instead of ParseOrExpression. What is accepted there
    /// depends on that parser. The options go to Columns through ParseCheckTableListOption.
    /// </summary>
    private bool ParseCheckTableListOptions(out ColumnListClause leftParenStatementFragment)
    {
        leftParenStatementFragment = new ColumnListClause(LookAheadToken.TextRange);

        Advance(); // command

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance(); // open paren

            FullyQualifiedNameNode tableName;
            if (!ParseMultiPartIdentifier(out tableName)) return false;
            leftParenStatementFragment.Table = tableName;

            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Noindex:
                    case TokenId.Repair_Allow_Data_Loss:
                    case TokenId.Repair_Fast:
                    case TokenId.Repair_Rebuild:
                        // As in ParseCheckTableOptions, the NOINDEX or REPAIR keyword is consumed
                        // without being recorded.
                        Advance();
                        break;
                    default:
                        return false;
                }
            }

            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            ContentNode option;
            if (!ParseCheckTableListOption(out option)) return false;
            // One option is required after WITH; later options follow commas and keep their source
            // order in Columns.
            leftParenStatementFragment.Columns.Add(option);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                ContentNode nextOption;
                if (!ParseCheckTableListOption(out nextOption)) return false;
                leftParenStatementFragment.Columns.Add(nextOption);
            }
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts the same seven bare keywords and MAXDOP = expression as ParseCheckTableOption, but
    /// stores the MAXDOP value in Content. Any other token returns false without advancing.
    /// </summary>
    private bool ParseCheckTableListOption(out ContentNode leftParenStatementFragment)
    {
        leftParenStatementFragment = new ContentNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.All_Errormsgs:
            case TokenId.Extended_Logical_Checks:
            case TokenId.No_Infomsgs:
            case TokenId.Tablock:
            case TokenId.Estimateonly:
            case TokenId.Physical_Only:
            case TokenId.Data_Purity:
                Advance();
                break;
            case TokenId.Maxdop:
                {
                    Advance(); // Maxdop

                    if (!TryConsumeToken(TokenId.Equality)) return false;

                    SqlExpression maxDopExpression;
                    if (!ParseOrExpression(out maxDopExpression)) return false;
                    leftParenStatementFragment.Content = maxDopExpression;
                    break;
                }
            default:
                return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The parentheses must hold two expressions and may hold a third, stored in First, Second and
    /// Third. "(a, b)" fills First and Second, "(a)" fails at the required comma, and "(a, b, c,
    /// d)" fails at the close paren because no fourth argument is read.
    /// </summary>
    private bool ParseRangeOptions(out TriplePartNode leftParenStatementFragment)
    {
        leftParenStatementFragment = new TriplePartNode(LookAheadToken.TextRange);

        Advance(); // command

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        SqlExpression firstExpression;
        if (!ParseOrExpression(out firstExpression)) return false;
        leftParenStatementFragment.First = firstExpression;

        if (!TryConsumeToken(TokenId.Comma)) return false;

        SqlExpression secondExpression;
        if (!ParseOrExpression(out secondExpression)) return false;
        leftParenStatementFragment.Second = secondExpression;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance(); // comma

            SqlExpression thirdExpression;
            if (!ParseOrExpression(out thirdExpression)) return false;
            leftParenStatementFragment.Third = thirdExpression;
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The parentheses must hold exactly two identifiers, stored in Start and End. An optional WITH
    /// list of one or more ParseStatsOption nodes is added to Ranges in order.
    /// </summary>
    private bool ParseStatisticsOptions(out RangeClause leftParenStatementFragment)
    {
        leftParenStatementFragment = new RangeClause(LookAheadToken.TextRange);

        Advance(); // command

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        SimpleName sourceName;
        if (!ParseIdentifier(out sourceName)) return false;
        leftParenStatementFragment.Start = sourceName;

        // The comma is required, so a single identifier in the parentheses returns false.
        if (!TryConsumeToken(TokenId.Comma)) return false;

        SimpleName targetName;
        if (!ParseIdentifier(out targetName)) return false;
        leftParenStatementFragment.End = targetName;

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            PlaceholderNode4 option;
            if (!ParseStatsOption(out option)) return false;
            leftParenStatementFragment.Ranges.Add(option);

            // Each further option needs a preceding comma; two keywords with no comma between them
            // leave the second one for the caller.
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                PlaceholderNode4 nextOption;
                if (!ParseStatsOption(out nextOption)) return false;
                leftParenStatementFragment.Ranges.Add(nextOption);
            }
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts one of five bare keywords, none of which carries a value, so the node records only
    /// its span. Any other token returns false.
    /// </summary>
    private bool ParseStatsOption(out PlaceholderNode4 leftParenStatementFragment)
    {
        leftParenStatementFragment = new PlaceholderNode4(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.No_Statistics:
            case TokenId.No_Querystore:
            case TokenId.Verify_Clonedb:
            case TokenId.Servicebroker:
            case TokenId.Backup_Clonedb:
                Advance();
                break;
            default:
                return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Takes one to three expressions in required parentheses, stored in FirstChild, SecondChild
    /// and ThirdChild. The checks are nested, so a third argument is read only after a second. For
    /// example, "(db, 10, x)" fills all three children, while "(db)" fills only FirstChild.
    /// </summary>
    private bool ParseShrinkOptions(out ThreeChildNode leftParenStatementFragment)
    {
        leftParenStatementFragment = new ThreeChildNode(LookAheadToken.TextRange);

        Advance(); // command

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        SqlExpression firstExpression;
        if (!ParseOrExpression(out firstExpression)) return false;
        leftParenStatementFragment.FirstChild = firstExpression;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance(); // comma

            SqlExpression secondExpression;
            if (!ParseOrExpression(out secondExpression)) return false;
            leftParenStatementFragment.SecondChild = secondExpression;

            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                SqlExpression thirdExpression;
                if (!ParseOrExpression(out thirdExpression)) return false;
                leftParenStatementFragment.ThirdChild = thirdExpression;
            }
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts the command and an optional WITH NO_INFOMSGS, and reads no arguments. An open paren
    /// after the command is not consumed; the method still returns true and leaves that paren for
    /// the caller.
    /// </summary>
    private bool ParseNoArgOptions(out PlaceholderNode8 leftParenStatementFragment)
    {
        leftParenStatementFragment = new PlaceholderNode8(LookAheadToken.TextRange);

        Advance(); // command

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Has the same grammar as ParseCheckAllocOptions: an optional single parenthesised expression
    /// stored in Inner, then an optional WITH NO_INFOMSGS.
    /// </summary>
    private bool ParseOptionalParenOptions(out WrapperNode2 leftParenStatementFragment)
    {
        leftParenStatementFragment = new WrapperNode2(LookAheadToken.TextRange);

        Advance(); // command

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance(); // open paren

            SqlExpression innerExpression;
            if (!ParseOrExpression(out innerExpression)) return false;
            leftParenStatementFragment.Inner = innerExpression;

            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Has the same grammar as ParseNoArgOptions, building an EmptyNode5 whose span covers the
    /// command and any WITH NO_INFOMSGS.
    /// </summary>
    private bool ParseFlagOnlyOptions(out EmptyNode5 leftParenStatementFragment)
    {
        leftParenStatementFragment = new EmptyNode5(LookAheadToken.TextRange);

        Advance(); // command

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The parentheses must start with a string literal that equals a fixed text, optionally
    /// followed by a comma and an identifier stored in Head. After the close paren comes an
    /// optional WITH list of ParseInUseOption nodes, added to Items in order.
    /// </summary>
    private bool ParseKeyedOptions(out CommonTableBlock leftParenStatementFragment)
    {
        leftParenStatementFragment = new CommonTableBlock(LookAheadToken.TextRange);
        QuotedStringLiteral keyLiteral = null;

        Advance(); // command

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        // The literal must come first; its value is checked below but never stored in the node.
        if (!ParseStringLiteralOperand(out keyLiteral)) return false;

        // The literal is upper-cased with the invariant culture, then compared by ordinal string
        // inequality with the text StringResolver returns. Any other literal returns false after
        // the command, paren and literal have been consumed.
        if (keyLiteral.LiteralValue().ToUpperInvariant() != StringResolver.GetString(-322510090)) return false;

        // The identifier is optional; without the comma, the close paren must follow the literal
        // directly.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance(); // comma

            SimpleName name;
            if (!ParseIdentifier(out name)) return false;
            leftParenStatementFragment.Head = name;
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            Marker option;
            // At least one option must follow WITH; each later option needs a preceding comma.
            if (!ParseInUseOption(out option)) return false;
            leftParenStatementFragment.Items.Add(option);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                Marker nextOption;
                if (!ParseInUseOption(out nextOption)) return false;
                leftParenStatementFragment.Items.Add(nextOption);
            }
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts MARK_IN_USE_FOR_REMOVAL or NO_INFOMSGS as one bare keyword; any other token returns
    /// false without advancing.
    /// </summary>
    private bool ParseInUseOption(out Marker leftParenStatementFragment)
    {
        leftParenStatementFragment = new Marker(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Mark_In_Use_For_Removal:
            case TokenId.No_Infomsgs:
                Advance();
                break;
            default:
                return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The parentheses are required and must hold exactly one expression, stored in Clause,
    /// followed by an optional WITH NO_INFOMSGS. "()" fails inside ParseOrExpression, and "(a, b)"
    /// fails at the close paren.
    /// </summary>
    private bool ParseFreeProcCacheOptions(out ListWrapperNode leftParenStatementFragment)
    {
        leftParenStatementFragment = new ListWrapperNode(LookAheadToken.TextRange);

        Advance(); // command

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        SqlExpression clauseExpression;
        if (!ParseOrExpression(out clauseExpression)) return false;
        leftParenStatementFragment.Clause = clauseExpression;

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The parentheses are required and hold one expression, stored in First, plus an optional
    /// second one, stored in Second. For example, "(a)" leaves Second unset, while "(a, b, c)"
    /// returns false at the close paren.
    /// </summary>
    private bool ParseTwoArgOptions(out PairNode9 leftParenStatementFragment)
    {
        leftParenStatementFragment = new PairNode9(LookAheadToken.TextRange);

        Advance(); // command

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        SqlExpression firstExpression;
        if (!ParseOrExpression(out firstExpression)) return false;
        leftParenStatementFragment.First = firstExpression;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance(); // comma

            SqlExpression secondExpression;
            if (!ParseOrExpression(out secondExpression)) return false;
            leftParenStatementFragment.Second = secondExpression;
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Takes two required expressions and up to two more, stored in FirstPart through FourthPart.
    /// The checks are nested, so FourthPart is read only after ThirdPart. For example, "(a, b, c)"
    /// fills three parts, while "(a)" fails at the required comma.
    /// </summary>
    private bool ParseThreeArgOptions(out FourPartNode2 leftParenStatementFragment)
    {
        leftParenStatementFragment = new FourPartNode2(LookAheadToken.TextRange);

        Advance(); // command

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        SqlExpression firstExpression;
        if (!ParseOrExpression(out firstExpression)) return false;
        leftParenStatementFragment.FirstPart = firstExpression;

        if (!TryConsumeToken(TokenId.Comma)) return false;

        SqlExpression secondExpression;
        if (!ParseOrExpression(out secondExpression)) return false;
        leftParenStatementFragment.SecondPart = secondExpression;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance(); // comma

            SqlExpression thirdExpression;
            if (!ParseOrExpression(out thirdExpression)) return false;
            leftParenStatementFragment.ThirdPart = thirdExpression;

            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                SqlExpression fourthExpression;
                if (!ParseOrExpression(out fourthExpression)) return false;
                leftParenStatementFragment.FourthPart = fourthExpression;
            }
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads an optional parenthesised expression, stored in Target. The trailing options are read
    /// only when those parentheses were present.
    /// </summary>
    private bool ParseFileGroupOptions(out ChildWrapperNode2 leftParenStatementFragment)
    {
        leftParenStatementFragment = new ChildWrapperNode2(LookAheadToken.TextRange);

        Advance(); // command

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance(); // open paren

            SqlExpression targetExpression;
            if (!ParseOrExpression(out targetExpression)) return false;
            leftParenStatementFragment.Target = targetExpression;

            if (!TryConsumeToken(TokenId.CloseParen)) return false;

            // Without the parentheses the method returns true right after the command, and any
            // WITH that follows is left for the caller.
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                Advance(); // With

                // After WITH only TABLERESULTS is accepted; NO_INFOMSGS can come only through the
                // comma branch below.
                if (!TryConsumeToken(TokenId.Tableresults)) return false;
            }

            // This comma test does not depend on WITH, so both "(x), NO_INFOMSGS" and "(x) WITH
            // TABLERESULTS, NO_INFOMSGS" are accepted.
            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
            }
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The parentheses are required and hold one expression, stored in Left, plus an optional
    /// second one, stored in Right. An optional WITH NO_INFOMSGS follows. Tracing "(db, 5) WITH
    /// NO_INFOMSGS": Left is db and Right is 5.
    /// </summary>
    private bool ParseCompactOptions(out ConditionPairNode leftParenStatementFragment)
    {
        leftParenStatementFragment = new ConditionPairNode(LookAheadToken.TextRange);

        Advance(); // command

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        SqlExpression leftExpression;
        if (!ParseOrExpression(out leftExpression)) return false;
        leftParenStatementFragment.Left = leftExpression;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance(); // comma

            SqlExpression rightExpression;
            if (!ParseOrExpression(out rightExpression)) return false;
            leftParenStatementFragment.Right = rightExpression;
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Has the same grammar as ParseNoArgOptions: the command and an optional WITH NO_INFOMSGS,
    /// building an EmptyNode7.
    /// </summary>
    private bool ParseSimpleWithOptions(out EmptyNode7 leftParenStatementFragment)
    {
        leftParenStatementFragment = new EmptyNode7(LookAheadToken.TextRange);

        Advance(); // command

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The optional parentheses hold an expression, stored in Head, and may add an identifier after
    /// a comma, stored in Tail. An optional WITH list of ParseDbccTraceOption nodes is added to
    /// Items in order.
    /// </summary>
    private bool ParseDbccTraceOptions(out ArgumentListNode leftParenStatementFragment)
    {
        leftParenStatementFragment = new ArgumentListNode(LookAheadToken.TextRange);

        Advance(); // command

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance(); // open paren

            SqlExpression headExpression;
            if (!ParseOrExpression(out headExpression)) return false;
            leftParenStatementFragment.Head = headExpression;

            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                SimpleName tailName;
                // The second argument must be an identifier, unlike the first, which may be any
                // expression that ParseOrExpression accepts.
                if (!ParseIdentifier(out tailName)) return false;
                leftParenStatementFragment.Tail = tailName;
            }

            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            EmptyNode3 option;
            if (!ParseDbccTraceOption(out option)) return false;
            leftParenStatementFragment.Items.Add(option);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                EmptyNode3 nextOption;
                if (!ParseDbccTraceOption(out nextOption)) return false;
                leftParenStatementFragment.Items.Add(nextOption);
            }
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts one of five bare keywords with no value; any other token, including a trailing
    /// comma's successor, returns false.
    /// </summary>
    private bool ParseDbccTraceOption(out EmptyNode3 leftParenStatementFragment)
    {
        leftParenStatementFragment = new EmptyNode3(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.All_Indexes:
            case TokenId.Tableresults:
            case TokenId.Fast:
            case TokenId.All_Levels:
            case TokenId.No_Infomsgs:
                Advance();
                break;
            default:
                return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The parentheses must hold two identifiers, stored in First and Second. The WITH part may
    /// begin with NO_INFOMSGS, but at least one ParseStatOption item is required after it.
    /// </summary>
    private bool ParseUpdateStatsOptions(out OperandPairNode2 leftParenStatementFragment)
    {
        leftParenStatementFragment = new OperandPairNode2(LookAheadToken.TextRange);

        Advance(); // command

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        SimpleName tableName;
        if (!ParseIdentifier(out tableName)) return false;
        leftParenStatementFragment.First = tableName;

        if (!TryConsumeToken(TokenId.Comma)) return false;

        SimpleName targetName;
        if (!ParseIdentifier(out targetName)) return false;
        leftParenStatementFragment.Second = targetName;

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            // NO_INFOMSGS is not followed by a comma here. For example, "WITH NO_INFOMSGS
            // HISTOGRAM" parses one option, while "WITH NO_INFOMSGS, HISTOGRAM" fails because the
            // comma reaches ParseStatOption.
            if (GetLookAheadTokenKind() == TokenId.No_Infomsgs)
            {
                Advance(); // No_Infomsgs
            }

            PlaceholderNode10 option;
            // This option is required, so "WITH NO_INFOMSGS" alone or a bare WITH returns false.
            if (!ParseStatOption(out option)) return false;
            leftParenStatementFragment.Items.Add(option);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                PlaceholderNode10 nextOption;
                if (!ParseStatOption(out nextOption)) return false;
                leftParenStatementFragment.Items.Add(nextOption);
            }
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts one of four bare keywords; the node carries only its span.
    /// </summary>
    private bool ParseStatOption(out PlaceholderNode10 leftParenStatementFragment)
    {
        leftParenStatementFragment = new PlaceholderNode10(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Stat_Header:
            case TokenId.Density_Vector:
            case TokenId.Histogram:
            case TokenId.Stats_Stream:
                Advance();
                break;
            default:
                return false;
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The parentheses hold a required expression (Start), an optional expression (End) and an
    /// optional truncate keyword. A WITH list parsed by ParseDbccListOption may follow, with its
    /// items added to Items in order.
    /// </summary>
    private bool ParseDbccOptionList(out PairedListNode leftParenStatementFragment)
    {
        leftParenStatementFragment = new PairedListNode(LookAheadToken.TextRange);

        Advance(); // command

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        SqlExpression startExpression;
        if (!ParseOrExpression(out startExpression)) return false;
        leftParenStatementFragment.Start = startExpression;

        // A comma after the first argument is always taken as the start of a second expression.
        // The truncate keyword can therefore only come third: "(a, b, X)" reaches it, while "(a,
        // X)" hands X to ParseOrExpression.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance(); // comma

            SqlExpression endExpression;
            if (!ParseOrExpression(out endExpression)) return false;
            leftParenStatementFragment.End = endExpression;
        }

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance(); // comma

            System.ReadOnlySpan<byte> truncateTokens = TruncateOptionTokens;
            // The look-ahead's Id indexes the TruncateOptionTokens byte table, and a nonzero entry
            // marks an accepted token. The token is consumed but not stored.
            if (truncateTokens[(int)LookAheadToken.Id] != 0)
            {
                Advance(); // truncate option
            }
            else
            {
                return false;
            }
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            // One option is required after WITH; later options each follow a comma.
            EmptyNode6 option;
            if (!ParseDbccListOption(out option)) return false;
            leftParenStatementFragment.Items.Add(option);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                EmptyNode6 nextOption;
                if (!ParseDbccListOption(out nextOption)) return false;
                leftParenStatementFragment.Items.Add(nextOption);
            }
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The parentheses hold a required file expression (Left), then after a comma either EMPTYFILE
    /// or a size expression (Right). An optional truncate keyword may follow, then an optional WITH
    /// list of ParseDbccFileOption nodes, which are added to Children in order.
    /// </summary>
    private bool ParseDbccFileOptions(out BinaryExpressionNode leftParenStatementFragment)
    {
        leftParenStatementFragment = new BinaryExpressionNode(LookAheadToken.TextRange);

        Advance(); // command

        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        SqlExpression fileExpression;
        if (!ParseOrExpression(out fileExpression)) return false;
        leftParenStatementFragment.Left = fileExpression;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance(); // comma

            // EMPTYFILE is tested before the expression check, so it is always taken as the
            // keyword and leaves Right unset.
            if (GetLookAheadTokenKind() == TokenId.Emptyfile)
            {
                Advance(); // Emptyfile
            }
            else
            {
                System.ReadOnlySpan<byte> expressionStartTokens = ExpressionStartTokens;
                // The expression is parsed only when the look-ahead can start one. Either the
                // ExpressionStartTokens entry for its Id is nonzero, or one of the AheadIs
                // predicates holds, and these are evaluated only when the table entry is zero.
                // Otherwise the clause returns false.
                if (expressionStartTokens[(int)LookAheadToken.Id] != 0
                    || AheadIsIdentifier()
                    || AheadIsTableFunctionCall()
                    || AheadIsExpressionStart()
                    || AheadIsStatementKeyword()
                    || AheadIsRankingFunctionCall())
                {
                    SqlExpression targetSizeExpression;
                    if (!ParseOrExpression(out targetSizeExpression)) return false;
                    leftParenStatementFragment.Right = targetSizeExpression;
                }
                else
                {
                    return false;
                }
            }
        }

        // As in ParseDbccOptionList, this comma can only be seen after a second argument, because
        // the first comma test already consumes any comma that follows the file expression.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance(); // comma

            System.ReadOnlySpan<byte> truncateTokens = TruncateOptionTokens;
            if (truncateTokens[(int)LookAheadToken.Id] != 0)
            {
                Advance(); // truncate option
            }
            else
            {
                return false;
            }
        }

        // A fourth item, or a second truncate keyword, fails here because only one truncate
        // keyword is read.
        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // With

            ConstraintNode3 option;
            if (!ParseDbccFileOption(out option)) return false;
            // Options added here keep their source order; the loop ends at the first token that is
            // not a comma.
            leftParenStatementFragment.Children.Add(option);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // comma

                ConstraintNode3 nextOption;
                if (!ParseDbccFileOption(out nextOption)) return false;
                leftParenStatementFragment.Children.Add(nextOption);
            }
        }

        leftParenStatementFragment.EndOffset = Token.EndOffset;
        return true;
    }
}
