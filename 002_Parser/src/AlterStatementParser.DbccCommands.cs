/*
 * Parses the argument lists and WITH options of maintenance and diagnostic commands, with one
 * private method per command shape, each building one syntax node. Every command parser starts its
 * node at the lookahead's text range and consumes that keyword without checking its kind. It then
 * reads an optional or required parenthesized argument list with ParseOrExpression,
 * ParseIdentifier2 or ParseMultiPartIdentifier, then an optional WITH clause, and finally sets
 * EndOffset from Token. Option lists after WITH are read by small helpers that switch on one token
 * and return their own node, which the caller appends to the statement's list. All methods share
 * the reader's cursor through Advance and TryConsumeToken, and report malformed input by returning
 * false at the first unexpected token.
 */
using System;
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Reads an optional parenthesized operand, an optional keyword after a comma, and WITH options
    /// in a fixed order. For example, (t, REPAIR_FAST) WITH ALL_ERRORMSGS, NO_INFOMSGS stores t as
    /// Operand and consumes the rest. Without the parenthesis only the command keyword is consumed
    /// and the span covers just that keyword.
    /// </summary>
    private bool ParseDbccCheckAlloc(out SingleChildNode statement)
    {
        // The node starts at the command keyword still in lookahead, so the caller must have
        // positioned the reader there; the next Advance consumes it unchecked. On any false return
        // the caller still receives this partly filled node, because an out parameter must be
        // assigned.
        statement = new SingleChildNode(this.LookAheadToken.TextRange);

        this.Advance();

        // The WITH clause is only recognized inside this branch, after the closing parenthesis, so
        // a bare keyword followed by WITH leaves WITH unread for the caller.
        if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            this.Advance();

            if (!this.ParseOrExpression(out SqlExpression operand))
            {
                return false;
            }

            statement.Operand = operand;

            // Exactly one of four keywords may follow the comma, and any other token, including
            // another expression, fails. The matched keyword is consumed but not recorded, so the
            // node keeps only Operand.
            if (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                switch (this.GetLookAheadTokenKind())
                {
                    case TokenId.Noindex:
                        this.Advance();
                        break;

                    case TokenId.Repair_Allow_Data_Loss:
                        this.Advance();
                        break;

                    case TokenId.Repair_Fast:
                        this.Advance();
                        break;

                    case TokenId.Repair_Rebuild:
                        this.Advance();
                        break;

                    default:
                        return false;
                }
            }

            // Once the opening parenthesis was read, the closing one is required. For (t, NOINDEX
            // the method returns false after NOINDEX has already been consumed, so on failure the
            // reader has moved past part of the input.
            if (!this.TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }

            // WITH must start with ALL_ERRORMSGS, and each later option is tried once, in the
            // order NO_INFOMSGS, TABLOCK, ESTIMATEONLY, each behind its own comma. Options
            // therefore form a prefix of that order with none skipped: WITH ALL_ERRORMSGS, TABLOCK
            // fails, because the first comma demands NO_INFOMSGS.
            if (this.GetLookAheadTokenKind() == TokenId.With)
            {
                this.Advance();

                if (!this.TryConsumeToken(TokenId.All_Errormsgs))
                {
                    return false;
                }

                if (this.GetLookAheadTokenKind() == TokenId.Comma)
                {
                    this.Advance();

                    if (!this.TryConsumeToken(TokenId.No_Infomsgs))
                    {
                        return false;
                    }
                }

                if (this.GetLookAheadTokenKind() == TokenId.Comma)
                {
                    this.Advance();

                    if (!this.TryConsumeToken(TokenId.Tablock))
                    {
                        return false;
                    }
                }

                if (this.GetLookAheadTokenKind() == TokenId.Comma)
                {
                    this.Advance();

                    if (!this.TryConsumeToken(TokenId.Estimateonly))
                    {
                        return false;
                    }
                }
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads an optional parenthesized database expression into Value, then an optional WITH
    /// NO_INFOMSGS. Unlike ParseDbccCheckAlloc, WITH is checked whether or not the parenthesis was
    /// present, so both CHECKCATALOG WITH NO_INFOMSGS and CHECKCATALOG (db) are accepted.
    /// </summary>
    private bool ParseCheckCatalog(out ValueNode statement)
    {
        statement = new ValueNode(this.LookAheadToken.TextRange);

        this.Advance();

        if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            this.Advance();

            if (!this.ParseOrExpression(out SqlExpression databaseName))
            {
                return false;
            }

            statement.Value = databaseName;

            if (!this.TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.TryConsumeToken(TokenId.No_Infomsgs))
            {
                return false;
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads an optional parenthesized table or constraint expression, then a WITH clause that
    /// needs exactly one of ALL_CONSTRAINTS or ALL_ERRORMSGS, then at most one NO_INFOMSGS after a
    /// comma. A second comma after that is left in the lookahead for the caller.
    /// </summary>
    private bool ParseCheckConstraints(out CheckConstraintsStatement statement)
    {
        statement = new CheckConstraintsStatement(this.LookAheadToken.TextRange);

        this.Advance();

        if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            this.Advance();

            if (!this.ParseOrExpression(out SqlExpression tableOrConstraint))
            {
                return false;
            }

            statement.Target = tableOrConstraint;

            if (!this.TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            // Only the first option is free to choose between two keywords. WITH NO_INFOMSGS on
            // its own fails here, because NO_INFOMSGS is accepted only after the comma.
            switch (this.GetLookAheadTokenKind())
            {
                case TokenId.All_Constraints:
                    this.Advance();
                    break;

                case TokenId.All_Errormsgs:
                    this.Advance();
                    break;

                default:
                    return false;
            }

            if (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.TryConsumeToken(TokenId.No_Infomsgs))
                {
                    return false;
                }
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Has the same argument shape as ParseDbccCheckAlloc, with the database expression in Single, but
    /// the WITH options form an open list. ParseCheckDbOption is called once and again after each
    /// comma, and each result is appended to Items in source order. For (db) WITH PHYSICAL_ONLY,
    /// MAXDOP = 4, Items ends with two nodes, the second holding 4 as Inner.
    /// </summary>
    private bool ParseCheckDb(out ChildAndListNode statement)
    {
        statement = new ChildAndListNode(this.LookAheadToken.TextRange);

        this.Advance();

        if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            this.Advance();

            if (!this.ParseOrExpression(out SqlExpression databaseName))
            {
                return false;
            }

            statement.Single = databaseName;

            // As in ParseDbccCheckAlloc, one of four keywords may follow the comma, consumed without
            // being stored on the node.
            if (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                switch (this.GetLookAheadTokenKind())
                {
                    case TokenId.Noindex:
                        this.Advance();
                        break;

                    case TokenId.Repair_Allow_Data_Loss:
                        this.Advance();
                        break;

                    case TokenId.Repair_Fast:
                        this.Advance();
                        break;

                    case TokenId.Repair_Rebuild:
                        this.Advance();
                        break;

                    default:
                        return false;
                }
            }

            if (!this.TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            // WITH followed by a token that is not a known option fails here, so a WITH clause
            // never yields an empty Items list.
            if (!this.ParseCheckDbOption(out ParenthesizedNode4 parameters))
            {
                return false;
            }

            statement.Items.Add(parameters);

            // The loop stops at the first token that is not a comma. Repeats such as TABLOCK,
            // TABLOCK are accepted, since no option is compared against earlier ones.
            while (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.ParseCheckDbOption(out ParenthesizedNode4 parameters2))
                {
                    return false;
                }

                statement.Items.Add(parameters2);
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one CHECKDB option. Each flag keyword is consumed and the node records only its span.
    /// MAXDOP alone needs = and an expression, which is stored in Inner. An unknown token fails
    /// before anything is consumed, leaving the lookahead on it.
    /// </summary>
    private bool ParseCheckDbOption(out ParenthesizedNode4 parameter)
    {
        parameter = new ParenthesizedNode4(this.LookAheadToken.TextRange);

        switch (this.GetLookAheadTokenKind())
        {
            case TokenId.All_Errormsgs:
                this.Advance();
                break;

            case TokenId.Extended_Logical_Checks:
                this.Advance();
                break;

            case TokenId.No_Infomsgs:
                this.Advance();
                break;

            case TokenId.Tablock:
                this.Advance();
                break;

            case TokenId.Estimateonly:
                this.Advance();
                break;

            case TokenId.Physical_Only:
                this.Advance();
                break;

            case TokenId.Data_Purity:
                this.Advance();
                break;

            case TokenId.Maxdop:
                this.Advance();

                // The equals sign is mandatory, so MAXDOP 4 fails. The value is kept as a parsed
                // expression, with no range applied here.
                if (!this.TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!this.ParseOrExpression(out SqlExpression maxdop))
                {
                    return false;
                }

                parameter.Inner = maxdop;
                break;

            default:
                return false;
        }

        // Span
        parameter.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads an optional (filegroup [, NOINDEX]) with the filegroup expression in Head. Options
    /// after WITH are read by ParseCheckFilegroupOption and appended to Items, one per
    /// comma-separated entry.
    /// </summary>
    private bool ParseCheckFilegroup(out ListedNode statement)
    {
        statement = new ListedNode(this.LookAheadToken.TextRange);

        this.Advance();

        if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            this.Advance();

            if (!this.ParseOrExpression(out SqlExpression filegroupId))
            {
                return false;
            }

            statement.Head = filegroupId;

            // Only NOINDEX may follow the comma; the repair keywords that ParseCheckDb allows fail
            // here.
            if (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.TryConsumeToken(TokenId.Noindex))
                {
                    return false;
                }
            }

            if (!this.TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.ParseCheckFilegroupOption(out OptionNode parameters))
            {
                return false;
            }

            statement.Items.Add(parameters);

            while (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.ParseCheckFilegroupOption(out OptionNode parameters2))
                {
                    return false;
                }

                statement.Items.Add(parameters2);
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Accepts the option set of ParseCheckDbOption minus EXTENDED_LOGICAL_CHECKS and DATA_PURITY,
    /// so those two return false in this context. A MAXDOP value goes to Option.
    /// </summary>
    private bool ParseCheckFilegroupOption(out OptionNode parameter)
    {
        parameter = new OptionNode(this.LookAheadToken.TextRange);

        switch (this.GetLookAheadTokenKind())
        {
            case TokenId.All_Errormsgs:
                this.Advance();
                break;

            case TokenId.No_Infomsgs:
                this.Advance();
                break;

            case TokenId.Tablock:
                this.Advance();
                break;

            case TokenId.Estimateonly:
                this.Advance();
                break;

            case TokenId.Physical_Only:
                this.Advance();
                break;

            case TokenId.Maxdop:
                this.Advance();

                if (!this.TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!this.ParseOrExpression(out SqlExpression maxdop))
                {
                    return false;
                }

                parameter.Option = maxdop;
                break;

            default:
                return false;
        }

        // Span
        parameter.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// The parentheses and the table expression are required. After a comma comes either NORESEED
    /// or RESEED, and RESEED may carry a new value after a second comma. For ('t', RESEED, 10),
    /// Lower is 't' and Upper is 10; for ('t', RESEED) or ('t', NORESEED), Upper stays unset.
    /// </summary>
    private bool ParseCheckIdent(out RangeNode3 statement)
    {
        statement = new RangeNode3(this.LookAheadToken.TextRange);

        this.Advance();

        if (!this.TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!this.ParseOrExpression(out SqlExpression tableName))
        {
            return false;
        }

        statement.Lower = tableName;

        // A comma commits to a reseed keyword; any other token after it, including a plain value,
        // fails.
        if (this.GetLookAheadTokenKind() == TokenId.Comma)
        {
            this.Advance();

            switch (this.GetLookAheadTokenKind())
            {
                case TokenId.Noreseed:
                    this.Advance();
                    break;

                case TokenId.Reseed:
                    this.Advance();

                    // The value is optional, so only a comma directly after RESEED leads to
                    // reading an expression into Upper.
                    if (this.GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        this.Advance();

                        if (!this.ParseOrExpression(out SqlExpression newReseedValue))
                        {
                            return false;
                        }

                        statement.Upper = newReseedValue;
                    }

                    break;

                default:
                    return false;
            }
        }

        if (!this.TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.TryConsumeToken(TokenId.No_Infomsgs))
            {
                return false;
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Has the same shape as ParseCheckDb, but the target is read with ParseMultiPartIdentifier
    /// into Table rather than as a general expression. Options after WITH are read by
    /// ParseCheckAllocOption and collected in Columns.
    /// </summary>
    private bool ParseDbccCheckTable(out ColumnListClause statement)
    {
        statement = new ColumnListClause(this.LookAheadToken.TextRange);

        this.Advance();

        if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            this.Advance();

            if (!this.ParseMultiPartIdentifier(out FullyQualifiedNameNode table))
            {
                return false;
            }

            statement.Table = table;

            // As in ParseCheckDb, one of four keywords may follow the comma and is not stored.
            if (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                switch (this.GetLookAheadTokenKind())
                {
                    case TokenId.Noindex:
                        this.Advance();
                        break;

                    case TokenId.Repair_Allow_Data_Loss:
                        this.Advance();
                        break;

                    case TokenId.Repair_Fast:
                        this.Advance();
                        break;

                    case TokenId.Repair_Rebuild:
                        this.Advance();
                        break;

                    default:
                        return false;
                }
            }

            if (!this.TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.ParseCheckAllocOption(out ContentNode parameters))
            {
                return false;
            }

            statement.Columns.Add(parameters);

            while (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.ParseCheckAllocOption(out ContentNode parameters2))
                {
                    return false;
                }

                statement.Columns.Add(parameters2);
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Accepts the same eight options as ParseCheckDbOption and stores a MAXDOP value in Content.
    /// An unmatched token fails without being consumed.
    /// </summary>
    private bool ParseCheckAllocOption(out ContentNode parameter)
    {
        parameter = new ContentNode(this.LookAheadToken.TextRange);

        switch (this.GetLookAheadTokenKind())
        {
            case TokenId.All_Errormsgs:
                this.Advance();
                break;

            case TokenId.Extended_Logical_Checks:
                this.Advance();
                break;

            case TokenId.No_Infomsgs:
                this.Advance();
                break;

            case TokenId.Tablock:
                this.Advance();
                break;

            case TokenId.Estimateonly:
                this.Advance();
                break;

            case TokenId.Physical_Only:
                this.Advance();
                break;

            case TokenId.Data_Purity:
                this.Advance();
                break;

            case TokenId.Maxdop:
                this.Advance();

                if (!this.TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!this.ParseOrExpression(out SqlExpression maxdop))
                {
                    return false;
                }

                parameter.Content = maxdop;
                break;

            default:
                return false;
        }

        // Span
        parameter.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Two expressions are required inside the parentheses and a third is optional. (a, b) fills
    /// First and Second, (a, b, c) also fills Third, and (a) fails at the required comma.
    /// </summary>
    private bool ParseDbccCleanTable(out TriplePartNode statement)
    {
        statement = new TriplePartNode(this.LookAheadToken.TextRange);

        this.Advance();

        if (!this.TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!this.ParseOrExpression(out SqlExpression first))
        {
            return false;
        }

        statement.First = first;

        if (!this.TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        if (!this.ParseOrExpression(out SqlExpression second))
        {
            return false;
        }

        statement.Second = second;

        if (this.GetLookAheadTokenKind() == TokenId.Comma)
        {
            this.Advance();

            if (!this.ParseOrExpression(out SqlExpression third))
            {
                return false;
            }

            statement.Third = third;
        }

        if (!this.TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // Only NO_INFOMSGS is allowed after WITH, and only once.
        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.TryConsumeToken(TokenId.No_Infomsgs))
            {
                return false;
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Both database names are read with ParseIdentifier2, so they are names rather than
    /// expressions, and both are required: Start holds the source and End the target. WITH options
    /// from ParseCloneDatabaseOption are appended to Ranges, so (src, dst) WITH NO_STATISTICS,
    /// NO_QUERYSTORE gives two entries.
    /// </summary>
    private bool ParseCloneDatabase(out RangeClause statement)
    {
        statement = new RangeClause(this.LookAheadToken.TextRange);

        this.Advance();

        if (!this.TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!this.ParseIdentifier2(out SimpleName sourceDatabase))
        {
            return false;
        }

        statement.Start = sourceDatabase;

        if (!this.TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        if (!this.ParseIdentifier2(out SimpleName targetDatabase))
        {
            return false;
        }

        statement.End = targetDatabase;

        if (!this.TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.ParseCloneDatabaseOption(out PlaceholderNode4 parameters))
            {
                return false;
            }

            statement.Ranges.Add(parameters);

            while (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.ParseCloneDatabaseOption(out PlaceholderNode4 parameters2))
                {
                    return false;
                }

                statement.Ranges.Add(parameters2);
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Accepts five flag keywords, none of them taking a value. The node records only the span of
    /// the one matched, and repeats across calls are not rejected.
    /// </summary>
    private bool ParseCloneDatabaseOption(out PlaceholderNode4 parameter)
    {
        parameter = new PlaceholderNode4(this.LookAheadToken.TextRange);

        switch (this.GetLookAheadTokenKind())
        {
            case TokenId.No_Statistics:
                this.Advance();
                break;

            case TokenId.No_Querystore:
                this.Advance();
                break;

            case TokenId.Verify_Clonedb:
                this.Advance();
                break;

            case TokenId.Servicebroker:
                this.Advance();
                break;

            case TokenId.Backup_Clonedb:
                this.Advance();
                break;

            default:
                return false;
        }

        // Span
        parameter.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one required expression followed by up to two optional ones. The third is only looked
    /// for after the second was read, so (a, b, c) fills all three children and (a) fills only
    /// FirstChild. A fourth argument leaves a comma where the closing parenthesis is required,
    /// which fails.
    /// </summary>
    private bool ParseDbccDbReindex(out ThreeChildNode statement)
    {
        statement = new ThreeChildNode(this.LookAheadToken.TextRange);

        this.Advance();

        if (!this.TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!this.ParseOrExpression(out SqlExpression first))
        {
            return false;
        }

        statement.FirstChild = first;

        if (this.GetLookAheadTokenKind() == TokenId.Comma)
        {
            this.Advance();

            if (!this.ParseOrExpression(out SqlExpression second))
            {
                return false;
            }

            statement.SecondChild = second;

            if (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.ParseOrExpression(out SqlExpression third))
                {
                    return false;
                }

                statement.ThirdChild = third;
            }
        }

        if (!this.TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.TryConsumeToken(TokenId.No_Infomsgs))
            {
                return false;
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// The command takes no arguments, only an optional WITH NO_INFOMSGS. A parenthesis after the
    /// keyword is not read here and is left for the caller.
    /// </summary>
    private bool ParseDbccDropCleanBuffers(out PlaceholderNode8 statement)
    {
        statement = new PlaceholderNode8(this.LookAheadToken.TextRange);

        this.Advance();

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.TryConsumeToken(TokenId.No_Infomsgs))
            {
                return false;
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one optional parenthesized expression into Inner, then an optional WITH NO_INFOMSGS,
    /// which is checked whether or not the parenthesis was present.
    /// </summary>
    private bool ParseDbccFreeProcCache(out WrapperNode2 statement)
    {
        statement = new WrapperNode2(this.LookAheadToken.TextRange);

        this.Advance();

        if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            this.Advance();

            if (!this.ParseOrExpression(out SqlExpression inner))
            {
                return false;
            }

            statement.Inner = inner;

            if (!this.TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.TryConsumeToken(TokenId.No_Infomsgs))
            {
                return false;
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Follows the same grammar as ParseDbccDropCleanBuffers: the keyword, then only an optional WITH
    /// NO_INFOMSGS.
    /// </summary>
    private bool ParseDbccFreeSessionCache(out EmptyNode5 statement)
    {
        statement = new EmptyNode5(this.LookAheadToken.TextRange);

        this.Advance();

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.TryConsumeToken(TokenId.No_Infomsgs))
            {
                return false;
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// The first argument must be a string literal matching the resolved string, and the literal
    /// itself is not stored. An optional name after a comma goes to Head, and WITH options read by
    /// ParseRemoveOption are appended to Items.
    /// </summary>
    private bool ParseDbccFreeSystemCache(out CommonTableBlock statement)
    {
        statement = new CommonTableBlock(this.LookAheadToken.TextRange);

        this.Advance();

        if (!this.TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!this.ParseStringLiteral(out QuotedStringLiteral stringLiteral))
        {
            return false;
        }

        // ToUpperInvariant makes the match case-insensitive only for an upper-case resolved
        // string, since string != compares ordinally. A non-matching literal returns false after
        // the literal has already been consumed.
        if (stringLiteral.LiteralValue().ToUpperInvariant() != StringResolver.GetString(-322510090))
        {
            return false;
        }

        // The second argument is read with ParseIdentifier2, so it must be a name rather than an
        // expression.
        if (this.GetLookAheadTokenKind() == TokenId.Comma)
        {
            this.Advance();

            if (!this.ParseIdentifier2(out SimpleName head))
            {
                return false;
            }

            statement.Head = head;
        }

        if (!this.TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.ParseRemoveOption(out Marker parameters))
            {
                return false;
            }

            statement.Items.Add(parameters);

            while (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.ParseRemoveOption(out Marker parameters2))
                {
                    return false;
                }

                statement.Items.Add(parameters2);
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Only MARK_IN_USE_FOR_REMOVAL and NO_INFOMSGS are accepted. Through the caller's loop both
    /// may appear in either order, and repeats are not rejected.
    /// </summary>
    private bool ParseRemoveOption(out Marker parameter)
    {
        parameter = new Marker(this.LookAheadToken.TextRange);

        switch (this.GetLookAheadTokenKind())
        {
            case TokenId.Mark_In_Use_For_Removal:
                this.Advance();
                break;

            case TokenId.No_Infomsgs:
                this.Advance();
                break;

            default:
                return false;
        }

        // Span
        parameter.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads exactly one expression between required parentheses and keeps it in Clause. A comma
    /// inside the parentheses fails at the closing-parenthesis check.
    /// </summary>
    private bool ParseDbccHelp(out ListWrapperNode statement)
    {
        statement = new ListWrapperNode(this.LookAheadToken.TextRange);

        this.Advance();

        if (!this.TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!this.ParseOrExpression(out SqlExpression sessionId))
        {
            return false;
        }

        statement.Clause = sessionId;

        if (!this.TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.TryConsumeToken(TokenId.No_Infomsgs))
            {
                return false;
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one required and one optional expression: (a) sets First only, and (a, b) sets both.
    /// Anything after the second argument other than the closing parenthesis fails.
    /// </summary>
    private bool ParseDbccInputBuffer(out PairNode9 statement)
    {
        statement = new PairNode9(this.LookAheadToken.TextRange);

        this.Advance();

        if (!this.TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!this.ParseOrExpression(out SqlExpression first))
        {
            return false;
        }

        statement.First = first;

        if (this.GetLookAheadTokenKind() == TokenId.Comma)
        {
            this.Advance();

            if (!this.ParseOrExpression(out SqlExpression second))
            {
                return false;
            }

            statement.Second = second;
        }

        if (!this.TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.TryConsumeToken(TokenId.No_Infomsgs))
            {
                return false;
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads two required expressions and up to two optional ones. (a, b, c) fills three parts and
    /// (a, b, c, d) fills all four, because the fourth is only tried after a third was read. (a)
    /// fails at the required comma.
    /// </summary>
    private bool ParseDbccIndexDefrag(out FourPartNode2 statement)
    {
        statement = new FourPartNode2(this.LookAheadToken.TextRange);

        this.Advance();

        if (!this.TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!this.ParseOrExpression(out SqlExpression firstPart))
        {
            return false;
        }

        statement.FirstPart = firstPart;

        if (!this.TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        if (!this.ParseOrExpression(out SqlExpression secondPart))
        {
            return false;
        }

        statement.SecondPart = secondPart;

        if (this.GetLookAheadTokenKind() == TokenId.Comma)
        {
            this.Advance();

            if (!this.ParseOrExpression(out SqlExpression thirdPart))
            {
                return false;
            }

            statement.ThirdPart = thirdPart;

            if (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.ParseOrExpression(out SqlExpression fourthPart))
                {
                    return false;
                }

                statement.FourthPart = fourthPart;
            }
        }

        if (!this.TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.TryConsumeToken(TokenId.No_Infomsgs))
            {
                return false;
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Everything after the keyword is optional, but both trailing options are only looked for once
    /// a parenthesized target was read into Target.
    /// </summary>
    private bool ParseDbccOpenTran(out ChildWrapperNode2 statement)
    {
        statement = new ChildWrapperNode2(this.LookAheadToken.TextRange);

        this.Advance();

        if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            this.Advance();

            if (!this.ParseOrExpression(out SqlExpression target))
            {
                return false;
            }

            statement.Target = target;

            if (!this.TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }

            if (this.GetLookAheadTokenKind() == TokenId.With)
            {
                this.Advance();

                if (!this.TryConsumeToken(TokenId.Tableresults))
                {
                    return false;
                }
            }

            // This comma check runs whether or not WITH TABLERESULTS came first, so (x),
            // NO_INFOMSGS is accepted as well as (x) WITH TABLERESULTS, NO_INFOMSGS.
            if (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.TryConsumeToken(TokenId.No_Infomsgs))
                {
                    return false;
                }
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads a required Left and an optional Right after a comma, in the same shape as
    /// ParseDbccInputBuffer, then an optional WITH NO_INFOMSGS.
    /// </summary>
    private bool ParseDbccOutputBuffer(out ConditionPairNode statement)
    {
        statement = new ConditionPairNode(this.LookAheadToken.TextRange);

        this.Advance();

        if (!this.TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!this.ParseOrExpression(out SqlExpression left))
        {
            return false;
        }

        statement.Left = left;

        if (this.GetLookAheadTokenKind() == TokenId.Comma)
        {
            this.Advance();

            if (!this.ParseOrExpression(out SqlExpression right))
            {
                return false;
            }

            statement.Right = right;
        }

        if (!this.TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.TryConsumeToken(TokenId.No_Infomsgs))
            {
                return false;
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Follows the same grammar as ParseDbccDropCleanBuffers and builds an EmptyNode7.
    /// </summary>
    private bool ParseDbccProcCache(out EmptyNode7 statement)
    {
        statement = new EmptyNode7(this.LookAheadToken.TextRange);

        this.Advance();

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.TryConsumeToken(TokenId.No_Infomsgs))
            {
                return false;
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads an optional parenthesis with an expression in Head and, after a comma, a name read by
    /// ParseIdentifier2 into Tail. WITH options from ParseIndexOption are appended to Items, and
    /// WITH is checked even when no parenthesis was given.
    /// </summary>
    private bool ParseDbccShowContig(out ArgumentListNode statement)
    {
        statement = new ArgumentListNode(this.LookAheadToken.TextRange);

        this.Advance();

        if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            this.Advance();

            if (!this.ParseOrExpression(out SqlExpression head))
            {
                return false;
            }

            statement.Head = head;

            if (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.ParseIdentifier2(out SimpleName tail))
                {
                    return false;
                }

                statement.Tail = tail;
            }

            if (!this.TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.ParseIndexOption(out EmptyNode3 parameters))
            {
                return false;
            }

            statement.Items.Add(parameters);

            while (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.ParseIndexOption(out EmptyNode3 parameters2))
                {
                    return false;
                }

                statement.Items.Add(parameters2);
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Accepts five flag keywords with no values; anything else fails with the lookahead left in
    /// place.
    /// </summary>
    private bool ParseIndexOption(out EmptyNode3 parameter)
    {
        parameter = new EmptyNode3(this.LookAheadToken.TextRange);

        switch (this.GetLookAheadTokenKind())
        {
            case TokenId.All_Indexes:
                this.Advance();
                break;

            case TokenId.Tableresults:
                this.Advance();
                break;

            case TokenId.Fast:
                this.Advance();
                break;

            case TokenId.All_Levels:
                this.Advance();
                break;

            case TokenId.No_Infomsgs:
                this.Advance();
                break;

            default:
                return false;
        }

        // Span
        parameter.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Both names are required identifiers, with First holding the table and Second the target.
    /// After WITH, a leading NO_INFOMSGS is skipped and at least one section keyword must follow.
    /// WITH HISTOGRAM, STAT_HEADER gives two Items, and WITH NO_INFOMSGS alone fails.
    /// </summary>
    private bool ParseShowStatistics(out OperandPairNode2 statement)
    {
        statement = new OperandPairNode2(this.LookAheadToken.TextRange);

        this.Advance();

        if (!this.TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!this.ParseIdentifier2(out SimpleName tableName))
        {
            return false;
        }

        statement.First = tableName;

        if (!this.TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        if (!this.ParseIdentifier2(out SimpleName targetName))
        {
            return false;
        }

        statement.Second = targetName;

        if (!this.TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            // NO_INFOMSGS is consumed without a following comma, so the next token must itself be
            // a section keyword. With a comma in between, ParseStatisticsPart sees the comma and
            // fails.
            if (this.GetLookAheadTokenKind() == TokenId.No_Infomsgs)
            {
                this.Advance();
            }

            if (!this.ParseStatisticsPart(out PlaceholderNode10 parameters))
            {
                return false;
            }

            statement.Items.Add(parameters);

            while (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.ParseStatisticsPart(out PlaceholderNode10 parameters2))
                {
                    return false;
                }

                statement.Items.Add(parameters2);
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Accepts four section keywords. Anything else, including NO_INFOMSGS after a comma, fails.
    /// </summary>
    private bool ParseStatisticsPart(out PlaceholderNode10 parameter)
    {
        parameter = new PlaceholderNode10(this.LookAheadToken.TextRange);

        switch (this.GetLookAheadTokenKind())
        {
            case TokenId.Stat_Header:
                this.Advance();
                break;

            case TokenId.Density_Vector:
                this.Advance();
                break;

            case TokenId.Histogram:
                this.Advance();
                break;

            case TokenId.Stats_Stream:
                this.Advance();
                break;

            default:
                return false;
        }

        // Span
        parameter.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads a required first expression into Start, an optional second into End, and an optional
    /// mode keyword from TruncateModeTokens after another comma. A comma after the first argument
    /// is always read as an expression into End, so the mode keyword is taken from the third
    /// position, as in (a, b, m).
    /// </summary>
    private bool ParseDbccShrinkDatabase(out PairedListNode statement)
    {
        statement = new PairedListNode(this.LookAheadToken.TextRange);

        this.Advance();

        if (!this.TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!this.ParseOrExpression(out SqlExpression start))
        {
            return false;
        }

        statement.Start = start;

        if (this.GetLookAheadTokenKind() == TokenId.Comma)
        {
            this.Advance();

            if (!this.ParseOrExpression(out SqlExpression end))
            {
                return false;
            }

            statement.End = end;
        }

        if (this.GetLookAheadTokenKind() == TokenId.Comma)
        {
            this.Advance();

            // TruncateModeTokens is indexed by the numeric token id, and a nonzero byte admits the
            // token. The table therefore needs an entry for every TokenId value that can reach
            // this point. The accepted keyword is consumed but not stored.
            ReadOnlySpan<byte> truncateTokens = TruncateModeTokens;

            if (truncateTokens[(int)this.LookAheadToken.Id] != 0)
            {
                this.Advance();
            }
            else
            {
                return false;
            }
        }

        if (!this.TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            // Each option node is appended to Items in source order; the loop ends at the first
            // token that is not a comma.
            if (!this.ParsePageCheckOption(out EmptyNode6 parameters))
            {
                return false;
            }

            statement.Items.Add(parameters);

            while (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.ParsePageCheckOption(out EmptyNode6 parameters2))
                {
                    return false;
                }

                statement.Items.Add(parameters2);
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads a required file expression into Left, then an optional second argument: either
    /// EMPTYFILE, consumed and not stored, or a size expression in Right. An optional truncate mode
    /// and WITH options from ParseFileShrinkOption follow, the options going into Children. (f,
    /// 100) sets Right to 100, while (f, EMPTYFILE) leaves Right unset.
    /// </summary>
    private bool ParseFileShrink(out BinaryExpressionNode statement)
    {
        statement = new BinaryExpressionNode(this.LookAheadToken.TextRange);

        this.Advance();

        if (!this.TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!this.ParseOrExpression(out SqlExpression fileName))
        {
            return false;
        }

        statement.Left = fileName;

        if (this.GetLookAheadTokenKind() == TokenId.Comma)
        {
            this.Advance();

            // EMPTYFILE is tested before the expression gate, so it is never parsed as a size
            // expression.
            if (this.GetLookAheadTokenKind() == TokenId.Emptyfile)
            {
                this.Advance();
            }
            else
            {
                ReadOnlySpan<byte> expressionTokens = ExpressionStartTokens;

                // The second argument must look like the start of an expression: either a nonzero
                // ExpressionStartTokens byte for the token id or any of the five lookahead
                // predicates. Otherwise the method fails without consuming the token, instead of
                // leaving the error to ParseOrExpression.
                if (expressionTokens[(int)this.LookAheadToken.Id] != 0
                    || this.AheadIsIdentifier()
                    || this.AheadIsTableFunctionCall()
                    || this.AheadIsExpressionStart()
                    || this.AheadIsStatementKeyword()
                    || this.AheadIsRankingFunctionCall())
                {
                    if (!this.ParseOrExpression(out SqlExpression size))
                    {
                        return false;
                    }

                    statement.Right = size;
                }
                else
                {
                    return false;
                }
            }
        }

        // Unlike the first comma, this one admits only a truncate-mode keyword, so (f, 100, m) is
        // accepted but a size cannot appear in this position.
        if (this.GetLookAheadTokenKind() == TokenId.Comma)
        {
            this.Advance();

            ReadOnlySpan<byte> truncateTokens = TruncateModeTokens;

            if (truncateTokens[(int)this.LookAheadToken.Id] != 0)
            {
                this.Advance();
            }
            else
            {
                return false;
            }
        }

        if (!this.TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (this.GetLookAheadTokenKind() == TokenId.With)
        {
            this.Advance();

            if (!this.ParseFileShrinkOption(out ConstraintNode3 parameters))
            {
                return false;
            }

            // Children receives only WITH options; the file and size live in Left and Right.
            statement.Children.Add(parameters);

            while (this.GetLookAheadTokenKind() == TokenId.Comma)
            {
                this.Advance();

                if (!this.ParseFileShrinkOption(out ConstraintNode3 parameters2))
                {
                    return false;
                }

                statement.Children.Add(parameters2);
            }
        }

        // Span
        statement.EndOffset = this.Token.EndOffset;

        return true;
    }
}
