/*
 * Recursive-descent routines turn the tokens of ALTER-style T-SQL clauses into syntax nodes, one
 * routine per grammar rule. Each routine builds its output node from the lookahead token's range
 * before it reads anything, so the out parameter is set even when parsing fails. Routines test the
 * next token with GetLookAheadTokenKind or a first-set table indexed by token id, and consume
 * tokens with Advance or TryConsumeToken. Any false result from a nested routine is passed
 * straight back to the caller, and tokens already consumed stay consumed; only ParseTableItem
 * rewinds with GoToOffset. EndOffset is written from Token.EndOffset only on success, after all
 * children are read, so a parent's range always ends at or after its last child.
 */
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    /// <summary>
    /// Reads an audit name and then one or more audit clauses with no separator between them, each
    /// parsed by ParseAlterServerAuditItem. The first clause is required, so a name on its own
    /// fails. Later clauses are read while the lookahead token's entry in AuditItemFirstSet is
    /// non-zero. The loop therefore stops at the first token that cannot start a clause and leaves
    /// that token for the caller.
    /// </summary>
    private bool ParseAlterServerAudit(out NameAndListStatement item)
    {
        Parser.Base.Token token = LookAheadToken;
        item = new NameAndListStatement(token.TextRange);

        if (!ParseIdentifier2(out SimpleName name))
        {
            return false;
        }

        item.Name = name;

        if (!ParseAlterServerAuditItem(out ServerAuditSpecNode item0))
        {
            return false;
        }

        item.Items.Add(item0);

        while (AuditItemFirstSet[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseAlterServerAuditItem(out ServerAuditSpecNode item1))
            {
                return false;
            }

            item.Items.Add(item1);
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one option inside TO FILE ( ... ), always in the form keyword = value: FILEPATH,
    /// MAXSIZE, MAX_ROLLOVER_FILES, MAX_FILES or RESERVE_DISK_SPACE. The option type is set as soon
    /// as the keyword is consumed, before the = and the value are checked. Any other lookahead
    /// fails before anything is consumed.
    /// </summary>
    private bool ParseAlterServerAuditFileOption(out AlterServerAuditFileOption item)
    {
        item = new AlterServerAuditFileOption(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
        case TokenId.Filepath:
            Advance();

            item.SetOptionType(AlterServerAuditFileOptionType.FilePath);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // FILEPATH accepts only a quoted string literal; an identifier or a number fails here.
            if (!ParseStringLiteral(out QuotedStringLiteral filePath))
            {
                return false;
            }

            item.Settings = filePath;

            break;

        case TokenId.Maxsize:
            Advance();

            item.SetOptionType(AlterServerAuditFileOptionType.MaxSize);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // MAXSIZE takes a general expression followed by a required size-unit token. For
            // MAXSIZE = 100 MB the expression is 100, and MB must have a non-zero entry in
            // SizeUnitFirstSet.
            if (!ParseBooleanExpression(out SqlExpression maxSize))
            {
                return false;
            }

            item.FilePath = maxSize;

            // The unit token is only consumed; no child node is made for it, so a missing or
            // unknown unit fails the whole option.
            if (SizeUnitFirstSet[(int)LookAheadToken.Id] != 0)
            {
                Advance();
            }
            else
            {
                return false;
            }

            break;

        case TokenId.Max_Rollover_Files:
            Advance();

            item.SetOptionType(AlterServerAuditFileOptionType.MaxRolloverFiles);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // MAX_ROLLOVER_FILES accepts either an integer literal or UNLIMITED. A value is stored
            // only for the integer form; for UNLIMITED the keyword is consumed and nothing is
            // assigned.
            switch (GetLookAheadTokenKind())
            {
            case TokenId.IntegerLiteral:

                if (!ParseTokenValue(out NumericLiteral maxRolloverFiles))
                {
                    return false;
                }

                item.MaxFiles = maxRolloverFiles;

                break;

            case TokenId.Unlimited:
                Advance();

                break;

            default:

                return false;
            }

            break;

        case TokenId.Max_Files:
            Advance();

            item.SetOptionType(AlterServerAuditFileOptionType.MaxFiles);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // MAX_FILES reads its literal through ParseTokenValue without first testing the token
            // kind, so whether a non-integer token is accepted depends on ParseTokenValue alone.
            if (!ParseTokenValue(out NumericLiteral maxFiles))
            {
                return false;
            }

            item.MaxSize = maxFiles;

            break;

        case TokenId.Reserve_Disk_Space:
            Advance();

            item.SetOptionType(AlterServerAuditFileOptionType.ReserveDiskSpace);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // RESERVE_DISK_SPACE hands the value to ParseOnOffOption and keeps its node.
            if (!ParseOnOffOption(out OnOffOptionNode reserveDiskSpace))
            {
                return false;
            }

            item.ReserveDiskSpace = reserveDiskSpace;

            break;

        default:
            return false;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one audit clause, chosen by its leading keyword: a TO target, a WITH option list, a
    /// WHERE predicate, REMOVE WHERE, or MODIFY NAME = name. Each branch consumes its keyword
    /// before it sets the item type. A keyword that starts none of these fails without consuming
    /// anything. ParseAlterServerAudit calls this routine repeatedly, so every branch must stop
    /// exactly at the end of its own clause.
    /// </summary>
    private bool ParseAlterServerAuditItem(out ServerAuditSpecNode item)
    {
        item = new ServerAuditSpecNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
        case TokenId.To:
            Advance();

            // After TO, only FILE, APPLICATION_LOG, SECURITY_LOG and URL are accepted. The last
            // three are single keywords with nothing after them.
            switch (GetLookAheadTokenKind())
            {
            case TokenId.File:
                Advance();

                item.SetItemType(AlterServerAuditItemType.ToFile);

                // TO FILE needs parentheses holding a comma-separated list of at least one file
                // option. For example, TO FILE (FILEPATH = 'x', MAXSIZE = 10 MB) adds two entries
                // to Details. A trailing comma fails, because each comma requires another option.
                if (!TryConsumeToken(TokenId.OpenParen))
                {
                    return false;
                }

                AlterServerAuditFileOption fileOption;

                if (!ParseAlterServerAuditFileOption(out fileOption))
                {
                    return false;
                }

                item.Details.Add(fileOption);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (!ParseAlterServerAuditFileOption(out AlterServerAuditFileOption fileOption2))
                    {
                        return false;
                    }

                    item.Details.Add(fileOption2);
                }

                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }

                break;

            case TokenId.Application_Log:
                Advance();

                item.SetItemType(AlterServerAuditItemType.ToApplicationLog);

                break;

            case TokenId.Security_Log:
                Advance();

                item.SetItemType(AlterServerAuditItemType.ToSecurityLog);

                break;

            case TokenId.Url:
                Advance();

                item.SetItemType(AlterServerAuditItemType.ToUrl);

                break;

            default:
                return false;
            }

            break;

        // WITH ( ... ) has the same shape as TO FILE: at least one audit option, separated by
        // commas, each added to Items.
        case TokenId.With:
            Advance();

            item.SetItemType(AlterServerAuditItemType.WithAuditOptions);

            if (!TryConsumeToken(TokenId.OpenParen))
            {
                return false;
            }

            AuditOptionClause auditOptions;

            if (!ParseAuditOption(out auditOptions))
            {
                return false;
            }

            item.Items.Add(auditOptions);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseAuditOption(out AuditOptionClause auditOptions2))
                {
                    return false;
                }

                item.Items.Add(auditOptions2);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }

            break;

        // WHERE takes a full boolean expression as the filter predicate and stores it as the
        // target.
        case TokenId.Where:
            Advance();

            item.SetItemType(AlterServerAuditItemType.Where);

            if (!ParseBooleanExpression(out SqlExpression predicateExpression))
            {
                return false;
            }

            item.Target = predicateExpression;

            break;

        // REMOVE must be followed by WHERE. The item type is set only after that check passes,
        // unlike the TO and WITH branches.
        case TokenId.Remove:
            Advance();

            if (!TryConsumeToken(TokenId.Where))
            {
                return false;
            }

            item.SetItemType(AlterServerAuditItemType.RemoveWhere);

            break;

        // MODIFY must be followed by NAME and =, and then by the new audit name, which is stored
        // as Principal.
        case TokenId.Modify:
            Advance();

            if (!TryConsumeToken(TokenId.Name))
            {
                return false;
            }

            item.SetItemType(AlterServerAuditItemType.ModifyName);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            if (!ParseIdentifier2(out SimpleName modifyName))
            {
                return false;
            }

            item.Principal = modifyName;

            break;

        default:
            return false;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses ADD ( name ) or DROP ( name ) for an audit specification. The keyword selects the
    /// item type, and the single identifier inside the parentheses becomes the detail. The
    /// parentheses are required and hold exactly one name, so ADD (a, b) fails at the comma,
    /// because the closing parenthesis is then required.
    /// </summary>
    private bool ParseAlterServerAuditSpecificationItem(out AlterServerAuditSpecificationItem item)
    {
        item = new AlterServerAuditSpecificationItem(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
        case TokenId.Add:

            Advance();

            item.SetItemType(AlterServerAuditSpecificationItemType.Add);

            break;

        case TokenId.Drop:

            Advance();

            item.SetItemType(AlterServerAuditSpecificationItemType.Drop);

            break;

        default:

            return false;
        }

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseIdentifier2(out SimpleName groupName))
        {
            return false;
        }

        item.Detail = groupName;

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips its first token without checking it, reads the role name, and then expects one action.
    /// The action is ADD or DROP followed by the Login token and a name, or WITH NAME = new name.
    /// Each action stores its second name in a different node slot: ADD uses SecondNode, DROP uses
    /// ThirdNode and WITH NAME uses FourthNode. A consumer must read the slot that matches the role
    /// type.
    /// </summary>
    private bool ParseAlterServerRole(out AlterServerRoleStatement item)
    {
        Parser.Base.Token token = LookAheadToken;
        item = new AlterServerRoleStatement(token.TextRange);

        Advance();

        if (!ParseIdentifier2(out SimpleName role))
        {
            return false;
        }

        item.FirstNode = role;

        switch (GetLookAheadTokenKind())
        {
        case TokenId.Add:

            Advance();

            item.SetRoleType(AlterServerRoleType.AddMember);

            if (!TryConsumeToken(TokenId.Login))
            {
                return false;
            }

            if (!ParseIdentifier2(out SimpleName loginName_add))
            {
                return false;
            }

            item.SecondNode = loginName_add;

            break;

        case TokenId.Drop:

            Advance();

            item.SetRoleType(AlterServerRoleType.DropMember);

            if (!TryConsumeToken(TokenId.Login))
            {
                return false;
            }

            if (!ParseIdentifier2(out SimpleName loginName_drop))
            {
                return false;
            }

            item.ThirdNode = loginName_drop;

            break;

        case TokenId.With:

            Advance();

            // For the WITH branch the type is set only after NAME is found, so WITH followed by
            // anything else fails with no type set.
            if (!TryConsumeToken(TokenId.Name))
            {
                return false;
            }

            item.SetRoleType(AlterServerRoleType.WithName);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            if (!ParseIdentifier2(out SimpleName newName))
            {
                return false;
            }

            item.FourthNode = newName;

            break;

        default:

            return false;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a service name, then an optional ON QUEUE clause with a multipart queue name, then an
    /// optional parenthesized list of ADD or DROP CONTRACT options. Both parts are optional, so a
    /// bare name succeeds. The order is fixed: if the list comes before ON QUEUE, the list is
    /// parsed and the ON token is left for the caller.
    /// </summary>
    private bool ParseAlterService(out InsertStatement3 item)
    {
        item = new InsertStatement3(LookAheadToken.TextRange);

        if (!ParseIdentifier2(out SimpleName serviceName))
        {
            return false;
        }

        item.InsertTarget = serviceName;

        if (GetLookAheadTokenKind() == TokenId.On)
        {
            Advance();

            // ON must be followed by QUEUE; the queue name may be multipart, such as dbo.q,
            // through ParseMultipartName.
            if (!TryConsumeToken(TokenId.Queue))
            {
                return false;
            }

            if (!ParseMultipartName(out FullyQualifiedNameNode queueName))
            {
                return false;
            }

            item.InsertSource = queueName;
        }

        // Once the opening parenthesis is seen, at least one option is required, so an empty ()
        // fails at the closing parenthesis.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (!ParseAlterServiceOption(out AlterServiceOptionNode option0))
            {
                return false;
            }

            item.InsertValues.Add(option0);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseAlterServiceOption(out AlterServiceOptionNode option1))
                {
                    return false;
                }

                item.InsertValues.Add(option1);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips its first token without checking it and requires KEY. It then takes either [FORCE]
    /// REGENERATE or WITH followed by NEW_ACCOUNT or OLD_ACCOUNT settings. Any other token after
    /// KEY fails.
    /// </summary>
    private bool ParseAlterServiceMasterKey(out AlterServiceMasterKeyStatement item)
    {
        Parser.Base.Token token = LookAheadToken;
        item = new AlterServiceMasterKeyStatement(token.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Key))
        {
            return false;
        }

        TokenId tokenKind = GetLookAheadTokenKind();

        switch (tokenKind)
        {
        // FORCE and REGENERATE share one path. FORCE is consumed only if it is present, and
        // REGENERATE is then required. Both REGENERATE and FORCE REGENERATE therefore set the same
        // Regenerate action.
        case TokenId.Force:
        case TokenId.Regenerate:

            if (GetLookAheadTokenKind() == TokenId.Force)
            {
                Advance();
            }

            if (!TryConsumeToken(TokenId.Regenerate))
            {
                return false;
            }

            item.SetKeyAction(AlterServiceMasterKeyType.Regenerate);

            break;

        case TokenId.With:
            Advance();

            switch (GetLookAheadTokenKind())
            {
            // NEW_ACCOUNT = 'string' may be followed directly by NEW_PASSWORD = 'string', with no
            // comma between them. The account string goes to KeyOne and the password string to
            // KeyFour.
            case TokenId.New_Account:
                Advance();

                item.SetKeyAction(AlterServiceMasterKeyType.WithNewAccount);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringLiteral(out QuotedStringLiteral newAccount))
                {
                    return false;
                }

                item.KeyOne = newAccount;

                if (GetLookAheadTokenKind() == TokenId.New_Password)
                {
                    Advance();

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseStringLiteral(out QuotedStringLiteral newPassword))
                    {
                        return false;
                    }

                    item.KeyFour = newPassword;
                }

                break;

            // OLD_ACCOUNT follows the same shape with an optional OLD_PASSWORD, using KeyTwo for
            // the account and KeyThree for the password.
            case TokenId.Old_Account:
                Advance();

                item.SetKeyAction(AlterServiceMasterKeyType.WithOldAccount);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringLiteral(out QuotedStringLiteral oldAccount))
                {
                    return false;
                }

                item.KeyTwo = oldAccount;

                if (GetLookAheadTokenKind() == TokenId.Old_Password)
                {
                    Advance();

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseStringLiteral(out QuotedStringLiteral oldPassword))
                    {
                        return false;
                    }

                    item.KeyThree = oldPassword;
                }

                break;

            default:

                return false;
            }

            break;

        default:
            return false;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses ADD CONTRACT name or DROP CONTRACT name for the service list. CONTRACT is required
    /// after either keyword, and the option type is set only after it is found. The contract name
    /// is stored as Setting.
    /// </summary>
    private bool ParseAlterServiceOption(out AlterServiceOptionNode item)
    {
        item = new AlterServiceOptionNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
        case TokenId.Add:
            Advance();

            if (!TryConsumeToken(TokenId.Contract))
            {
                return false;
            }

            item.SetOptionType(AlterServiceOptionType.AddContract);

            if (!ParseIdentifier2(out SimpleName addContract))
            {
                return false;
            }

            item.Setting = addContract;

            break;

        case TokenId.Drop:
            Advance();

            if (!TryConsumeToken(TokenId.Contract))
            {
                return false;
            }

            item.SetOptionType(AlterServiceOptionType.DropContract);

            if (!ParseIdentifier2(out SimpleName dropContract))
            {
                return false;
            }

            item.Setting = dropContract;

            break;

        default:
            return false;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a column name, an optional new data type with size arguments, and then column
    /// options, table constraints and column constraints. These come in that fixed order and each
    /// group is optional, so a bare column name succeeds.
    /// </summary>
    private bool ParseAlterColumn(out AlterColumnPrecisionNode item)
    {
        Parser.Base.Token token = LookAheadToken;
        item = new AlterColumnPrecisionNode(token.TextRange);

        if (!ParseIdentifier2(out SimpleName columnName))
        {
            return false;
        }

        item.OldTypeNode = columnName;

        // A data type is attempted when either the first-set entry or AheadIsDataTypeName accepts
        // the lookahead; without a type, the size arguments are skipped entirely.
        if (DataTypeFirstSet[(int)LookAheadToken.Id] != 0 || AheadIsDataTypeName())
        {
            if (!TryParseTypeName(out SimpleName dataType))
            {
                return false;
            }

            item.NewTypeNode = dataType;

            // The change type starts as None and is refined as arguments are read. DECIMAL(10, 2)
            // moves from None to Precision after 10, then to PrecisionScale after 2. VARCHAR(MAX)
            // becomes Max. An identifier in the parentheses, as in XML(coll), becomes
            // XmlSchemaCollection.
            item.SetChangeType(AlterColumnPrecisionType.None);

            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();

                switch (GetLookAheadTokenKind())
                {
                case TokenId.IntegerLiteral:

                    if (!ParseTokenValue(out NumericLiteral precision))
                    {
                        return false;
                    }

                    item.PrecisionNode = precision;

                    item.SetChangeType(AlterColumnPrecisionType.Precision);

                    if (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        // The scale after the comma is read by ParseTokenValue without testing the
                        // token kind first.
                        if (!ParseTokenValue(out NumericLiteral scale))
                        {
                            return false;
                        }

                        item.ScaleNode = scale;

                        item.SetChangeType(AlterColumnPrecisionType.PrecisionScale);
                    }

                    break;

                case TokenId.Max:
                    Advance();

                    item.SetChangeType(AlterColumnPrecisionType.Max);

                    break;

                default:

                    // Any identifier is accepted here as a schema collection name. Other tokens,
                    // such as a string literal, fail before the closing parenthesis is checked.
                    if (AheadIsIdentifier())
                    {
                        if (!ParseIdentifier2(out SimpleName schemaCollection))
                        {
                            return false;
                        }

                        item.CollationNode = schemaCollection;

                        item.SetChangeType(AlterColumnPrecisionType.XmlSchemaCollection);
                    }
                    else
                    {
                        return false;
                    }

                    break;
                }

                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
            }
        }

        // Column options repeat with no separator. Each one starts with a token in
        // ColumnOptionFirstSet, a CONSTRAINT name DEFAULT sequence, a bare DEFAULT, or a special
        // keyword sequence. The do-while repeats the same test, so once the group is entered at
        // least one option is parsed.
        if (ColumnOptionFirstSet[(int)LookAheadToken.Id] != 0
            || AheadIsTokenSequence(TokenId.Constraint, TokenId.Identifier, TokenId.Default)
            || AheadIsTokenSequence(TokenId.Default)
            || AheadIsSpecialKeywordSequence())
        {
            do
            {
                if (!ParseColumnOption(out AlterColumnNode columnOption))
                {
                    return false;
                }

                item.ColumnOptions.Add(columnOption);
            }
            while (ColumnOptionFirstSet[(int)LookAheadToken.Id] != 0
                || AheadIsTokenSequence(TokenId.Constraint, TokenId.Identifier, TokenId.Default)
                || AheadIsTokenSequence(TokenId.Default)
                || AheadIsSpecialKeywordSequence());
        }

        // Table constraints are separated by commas and entered only on a first-set match. A comma
        // that does not follow a constraint is left for the caller.
        if (TableConstraintFirstSet[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseTableConstraint(out ColumnDefinition2 default0))
            {
                return false;
            }

            item.Defaults.Add(default0);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseTableConstraint(out ColumnDefinition2 default1))
                {
                    return false;
                }

                item.Defaults.Add(default1);
            }
        }

        // Column constraints come last and repeat with no separator until the lookahead has a zero
        // entry in ColumnConstraintFirstSet.
        while (ColumnConstraintFirstSet[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseColumnConstraint(out AlterColumnNode2 columnConstraint))
            {
                return false;
            }

            item.Constraints.Add(columnConstraint);
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Decides which kind of table element comes next and dispatches to its routine: a constraint,
    /// a column set, a PERIOD definition, a column definition or a computed column. The tests run
    /// in that order. A token in ConstraintFirstSet is therefore always parsed as a constraint, and
    /// PERIOD is tested before the identifier branch. Each outcome stores its node in its own slot
    /// and sets the matching TableItemType.
    /// </summary>
    private bool ParseTableItem(out WrapperNode6 item)
    {
        Parser.Base.Token token = LookAheadToken;
        item = new WrapperNode6(token.TextRange);

        int offset;

        if (ConstraintFirstSet[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseConstraintDefinition(out AlterTableConstraint constraint))
            {
                return false;
            }

            item.Definition = constraint;

            item.SetTableItemType(TableItemType.Constraint);
        }
        else if (AheadIsSpecialSuffix())
        {
            if (!ParseColumnSet(out UnaryWrapperNode columnSetDefinition))
            {
                return false;
            }

            item.Inner = columnSetDefinition;

            item.SetTableItemType(TableItemType.ColumnSet);
        }
        else if (GetLookAheadTokenKind() == TokenId.Period)
        {
            if (!ParsePeriodDefinition(out PairNode10 periodForSystemTime))
            {
                return false;
            }

            item.Extra = periodForSystemTime;

            item.SetTableItemType(TableItemType.PeriodForSystemTime);
        }
        else if (AheadIsIdentifier())
        {
            // An identifier can start either a column definition or a computed column. The name is
            // parsed here only to look at the token after it, and GoToOffset then rewinds, so the
            // chosen routine reads the name again from its start. Without the rewind that routine
            // would begin after the name and misread the element.
            offset = Offset;

            if (!ParseIdentifier2(out SimpleName name))
            {
                return false;
            }

            // For example, in Price MONEY a type name follows the identifier, so the element is
            // parsed as a column definition with its type.
            bool isColumnDefinition = AheadIsDataTypeName();

            GoToOffset(offset);

            if (isColumnDefinition)
            {
                if (!ParseColumnDefinition(out ClauseListNode2 columnDefinition))
                {
                    return false;
                }

                item.Options = columnDefinition;

                item.SetTableItemType(TableItemType.ColumnDefinition);
            }
            else if (AheadIsIdentifier())
            {
                if (!ParseComputedColumn(out MultiClauseNode computedColumnDefinition))
                {
                    return false;
                }

                item.CheckClause = computedColumnDefinition;

                item.SetTableItemType(TableItemType.Computed);
            }
            else
            {
                return false;
            }
        }
        else
        {
            return false;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips its first token without checking it, reads the user name, and requires WITH followed
    /// by one or more comma-separated user settings. For example, WITH NAME = b, DEFAULT_SCHEMA = s
    /// adds two entries to Items. A trailing comma fails, because each comma requires another
    /// setting.
    /// </summary>
    private bool ParseAlterUser(out BlockStatement5 statement)
    {
        statement = new BlockStatement5(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier2(out SimpleName name))
        {
            return false;
        }

        statement.Header = name;

        if (!TryConsumeToken(TokenId.With))
        {
            return false;
        }

        if (!ParseAlterUserItem(out AlterUserNode newStatement))
        {
            return false;
        }

        statement.Items.Add(newStatement);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseAlterUserItem(out AlterUserNode nextStatement))
            {
                return false;
            }

            statement.Items.Add(nextStatement);
        }

        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one user setting in the form keyword = value. The item type is set right after the
    /// keyword, and each kind stores its value in a different slot.
    /// </summary>
    private bool ParseAlterUserItem(out AlterUserNode item)
    {
        item = new AlterUserNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
        case TokenId.Name:
            Advance();

            item.SetUserItemType(AlterUserItemType.Name);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            if (!ParseIdentifier2(out SimpleName newName))
            {
                return false;
            }

            item.Login = newName;

            break;

        case TokenId.Default_Schema:
            Advance();

            item.SetUserItemType(AlterUserItemType.DefaultSchema);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // DEFAULT_SCHEMA takes a name or NULL, and the identifier test runs first. For NULL no
            // schema node is stored, so only the item type marks the setting.
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier2(out SimpleName defaultSchema))
                {
                    return false;
                }

                item.Password = defaultSchema;
            }
            else if (GetLookAheadTokenKind() == TokenId.Null)
            {
                if (!TryConsumeToken(TokenId.Null))
                {
                    return false;
                }
            }
            else
            {
                return false;
            }

            break;

        case TokenId.Login:
            Advance();

            item.SetUserItemType(AlterUserItemType.Login);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // LOGIN takes a qualified name through ParseQualifiedName, unlike the single-part
            // names used by the other settings.
            if (!ParseQualifiedName(out OperandWrapperNode login))
            {
                return false;
            }

            item.Clause = login;

            break;

        case TokenId.Password:
            Advance();

            item.SetUserItemType(AlterUserItemType.Password);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            if (!ParseStringLiteral(out QuotedStringLiteral password))
            {
                return false;
            }

            item.Roles = password;

            // PASSWORD may be followed directly by OLD_PASSWORD = 'string', with no comma between
            // them. A comma at this point instead starts the next setting in ParseAlterUser.
            if (GetLookAheadTokenKind() == TokenId.Old_Password)
            {
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringLiteral(out QuotedStringLiteral oldPassword))
                {
                    return false;
                }

                item.Defaults = oldPassword;
            }

            break;

        case TokenId.Default_Language:
            Advance();

            item.SetUserItemType(AlterUserItemType.DefaultLanguage);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // NONE is tested first, so a lookahead of NONE is always taken as the keyword and
            // never as a language name. NONE leaves the Name slot unassigned.
            if (GetLookAheadTokenKind() == TokenId.None)
            {
                Advance();
            }
            else if (AheadIsIdentifier())
            {
                if (!ParseIdentifier2(out SimpleName defaultLanguage))
                {
                    return false;
                }

                item.Name = defaultLanguage;
            }
            else
            {
                return false;
            }

            break;

        case TokenId.Allow_Encrypted_Value_Modifications:
            Advance();

            item.SetUserItemType(AlterUserItemType.AllowEncryptedValueModifications);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // ALLOW_ENCRYPTED_VALUE_MODIFICATIONS takes an on/off value through ParseOnOffOption.
            if (!ParseOnOffOption(out OnOffOptionNode added))
            {
                return false;
            }

            item.Options = added;

            break;

        default:
            return false;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips its first token without checking it, requires GROUP and the group name, and then
    /// accepts two optional parts in fixed order. These are WITH ( settings ) and USING followed by
    /// a pool name or DEFAULT. If USING comes before WITH, the WITH token is left for the caller.
    /// </summary>
    private bool ParseAlterWorkloadGroup(out IfStatement2 item)
    {
        item = new IfStatement2(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Group))
        {
            return false;
        }

        if (!ParseIdentifier2(out SimpleName groupName))
        {
            return false;
        }

        item.Condition = groupName;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            // After WITH the parentheses must hold at least one setting, separated by commas; each
            // setting is added to Branches.
            if (!TryConsumeToken(TokenId.OpenParen))
            {
                return false;
            }

            if (!ParseWorkloadGroupItem(out AlterWorkloadGroupItemNode parameter0))
            {
                return false;
            }

            item.Branches.Add(parameter0);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseWorkloadGroupItem(out AlterWorkloadGroupItemNode parameter1))
                {
                    return false;
                }

                item.Branches.Add(parameter1);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        if (GetLookAheadTokenKind() == TokenId.Using)
        {
            Advance();

            // The pool name is stored in Body only when it is an identifier. DEFAULT is consumed
            // with no node stored, and any other token after USING fails.
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier2(out SimpleName poolName))
                {
                    return false;
                }

                item.Body = poolName;
            }
            else if (GetLookAheadTokenKind() == TokenId.Default)
            {
                if (!TryConsumeToken(TokenId.Default))
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one workload group setting in the form keyword = value. IMPORTANCE accepts any single
    /// token with a non-zero ImportanceFirstSet entry and only consumes it. Every other setting
    /// parses a general expression and stores it in its own slot, from First to Fifth. The setting
    /// chosen is known from the item type.
    /// </summary>
    private bool ParseWorkloadGroupItem(out AlterWorkloadGroupItemNode item)
    {
        item = new AlterWorkloadGroupItemNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
        case TokenId.Importance:
            Advance();

            item.SetItemType(AlterWorkloadGroupItemType.Importance);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            if (ImportanceFirstSet[(int)LookAheadToken.Id] != 0)
            {
                Advance();
            }
            else
            {
                return false;
            }

            break;

        case TokenId.Request_Max_Memory_Grant_Percent:
            Advance();

            item.SetItemType(AlterWorkloadGroupItemType.RequestMaxMemoryGrantPercent);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // Any expression that ParseBooleanExpression accepts is stored as it is, so
            // REQUEST_MAX_MEMORY_GRANT_PERCENT = 25 and an expression such as 10 + 15 both succeed
            // here.
            if (!ParseBooleanExpression(out SqlExpression memoryGrantPercent))
            {
                return false;
            }

            item.Fourth = memoryGrantPercent;

            break;

        case TokenId.Request_Max_Cpu_Time_Sec:
            Advance();

            item.SetItemType(AlterWorkloadGroupItemType.RequestMaxCpuTimeSec);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            if (!ParseBooleanExpression(out SqlExpression cpuTime))
            {
                return false;
            }

            item.Third = cpuTime;

            break;

        case TokenId.Request_Memory_Grant_Timeout_Sec:
            Advance();

            item.SetItemType(AlterWorkloadGroupItemType.RequestMemoryGrantTimeoutSec);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            if (!ParseBooleanExpression(out SqlExpression grantTimeout))
            {
                return false;
            }

            item.Fifth = grantTimeout;

            break;

        case TokenId.Max_Dop:
            Advance();

            item.SetItemType(AlterWorkloadGroupItemType.MaxDop);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            if (!ParseBooleanExpression(out SqlExpression maxDop))
            {
                return false;
            }

            item.Second = maxDop;

            break;

        case TokenId.Group_Max_Requests:
            Advance();

            item.SetItemType(AlterWorkloadGroupItemType.GroupMaxRequests);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            if (!ParseBooleanExpression(out SqlExpression maxRequests))
            {
                return false;
            }

            item.First = maxRequests;

            break;

        default:
            return false;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one identifier. It fails when the input is at its end or when the lookahead is an
    /// operator or punctuation; in those cases the out node is the one built from the lookahead
    /// range. On success that node is replaced by the one SimpleName.ReadNextIdentifier returns,
    /// and its EndOffset is then set.
    /// </summary>
    private bool ParseIdentifier(out SimpleName item)
    {
        item = new SimpleName(LookAheadToken.TextRange);
        if (IsAtEnd)
        {
            return false;
        }

        if (AheadIsOperatorOrPunctuation())
        {
            return false;
        }

        item = SimpleName.ReadNextIdentifier(this);

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips its first token without checking it, then requires EDGE or NODE and records which one
    /// it found. Any other token fails after the first token has already been consumed.
    /// </summary>
    private bool ParseGraphType(out GraphTypeNode item)
    {
        Parser.Base.Token token = LookAheadToken;
        item = new GraphTypeNode(token.TextRange);

        Advance();

        switch (GetLookAheadTokenKind())
        {
        case TokenId.Edge:
            Advance();

            item.SetGraphType(GraphType.Edge);

            break;

        case TokenId.Node:
            Advance();

            item.SetGraphType(GraphType.Node);

            break;

        default:
            return false;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one assembly option: PERMISSION_SET = SAFE, EXTERNAL_ACCESS or UNSAFE; VISIBILITY =
    /// ON or OFF; or UNCHECKED DATA. Any other leading token fails before anything is consumed.
    /// </summary>
    private bool ParseAssemblyOption(out AssemblyOptionNode item)
    {
        item = new AssemblyOptionNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
        case TokenId.Permission_Set:
            Advance();

            item.SetOptionType(AssemblyOptionType.PermissionSet);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // Exactly one of the three permission keywords must follow the =, and it is consumed.
            switch (GetLookAheadTokenKind())
            {
            case TokenId.Safe:
                Advance();

                break;

            case TokenId.External_Access:
                Advance();

                break;

            case TokenId.Unsafe:
                Advance();

                break;

            default:

                return false;
            }

            break;

        case TokenId.Visibility:
            Advance();

            item.SetOptionType(AssemblyOptionType.Visibility);

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            if (!ParseOnOffOption(out OnOffOptionNode onOff))
            {
                return false;
            }

            item.Option = onOff;

            break;

        // UNCHECKED must be followed by DATA, and the option type is set only after both keywords
        // are read.
        case TokenId.Unchecked:
            Advance();

            if (!TryConsumeToken(TokenId.Data))
            {
                return false;
            }

            item.SetOptionType(AssemblyOptionType.UncheckedData);

            break;

        default:
            return false;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one key option: ALGORITHM = one of the RSA keywords, PROVIDER_KEY_NAME = 'string', or
    /// CREATION_DISPOSITION = CREATE_NEW or OPEN_EXISTING. Only the PROVIDER_KEY_NAME form attaches
    /// a child expression. Any other leading token, or an unlisted value keyword, fails.
    /// </summary>
    private bool ParseKeyOption(out SingleExpressionNode2 item)
    {
        item = new SingleExpressionNode2(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
        case TokenId.Algorithm:
            Advance();

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // Exactly one of the listed RSA keywords is accepted after the = and consumed; any
            // other token fails.
            switch (GetLookAheadTokenKind())
            {
            case TokenId.Rsa_4096:
                Advance();

                break;

            case TokenId.Rsa_3072:
                Advance();

                break;

            case TokenId.Rsa_2048:
                Advance();

                break;

            case TokenId.Rsa_1024:
                Advance();

                break;

            case TokenId.Rsa_512:
                Advance();

                break;

            default:

                return false;
            }

            break;

        case TokenId.Provider_Key_Name:
            Advance();

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            if (!ParseStringLiteral(out QuotedStringLiteral providerKeyName))
            {
                return false;
            }

            item.Expression = providerKeyName;

            break;

        case TokenId.Creation_Disposition:
            Advance();

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // Only CREATE_NEW and OPEN_EXISTING are accepted here, and the one found is consumed.
            switch (GetLookAheadTokenKind())
            {
            case TokenId.Create_New:
                Advance();

                break;

            case TokenId.Open_Existing:
                Advance();

                break;

            default:

                return false;
            }

            break;

        default:
            return false;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }
}
