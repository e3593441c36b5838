internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// Parses an audit name followed by one or more audit items, with no separator between items.
    /// Nothing is skipped before the name, so the caller must already have consumed the leading
    /// keywords. Returns false as soon as the name or any item fails, leaving r partly filled, so r
    /// is meaningful only when the result is true.
    /// </summary>
    private bool ParseAlterServerAuditBody(out NameAndListStatement r)
    {
        SimpleName name;

        ServerAuditSpecNode item;

        Parser.Base.Token ai = LookAheadToken;

        // The node starts at the lookahead token, which is the name itself, so its range runs from
        // the name to the last item.
        r = new NameAndListStatement(ai.TextRange);

        if (!ParseIdentifier(out name))
        {
            return false;
        }

        r.Name = name;

        // The first item is parsed unconditionally, so a name with no item after it fails rather
        // than giving an empty list.
        if (!ParseAlterServerAuditItem(out item))
        {
            return false;
        }

        r.Items.Add(item);

        // Membership test on a table indexed by token Id, where a nonzero entry means the token
        // can open an audit item. Each pass consumes one whole item. The first token outside the
        // set ends the list and is left for the caller.
        while (AlterServerAuditItemStartTokens[(int)LookAheadToken.Id] != 0)
        {
            ServerAuditSpecNode next;

            if (!ParseAlterServerAuditItem(out next))
            {
                return false;
            }

            r.Items.Add(next);
        }

        // The end offset is read from Token after the loop, so the span reaches the end of the
        // last item rather than the lookahead.
        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses one keyword = value pair inside TO FILE ( ... ). The lookahead keyword picks the
    /// branch, and the branch sets the option type right after consuming that keyword. It then
    /// requires '=' and a value form specific to that option.
    /// </summary>
    private bool ParseAuditFileOption(out AlterServerAuditFileOption r)
    {
        QuotedStringLiteral sl;

        SqlExpression size;
        NumericLiteral intVal;
        OnOffOptionNode onOff;
        r = new AlterServerAuditFileOption(LookAheadToken.TextRange);

        var tid = GetLookAheadTokenKind();

        switch (tid)
        {
            case global::Parser.TSQL.Base.TokenId.Filepath:
                Advance();
                r.SetOptionType(global::Parser.TSQL.Base.AlterServerAuditFileOptionType.FilePath);
                // Every branch requires '=' right after its keyword, and a missing equals sign
                // fails the whole option.
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringLiteralOperand(out sl))
                {
                    return false;
                }

                r.Settings = sl;

                break;
            case global::Parser.TSQL.Base.TokenId.Maxsize:
                Advance();
                r.SetOptionType(global::Parser.TSQL.Base.AlterServerAuditFileOptionType.MaxSize);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                // The size is parsed as a full OR-level expression, not just a literal.
                if (!ParseOrExpression(out size))
                {
                    return false;
                }

                r.FilePath = size;
                // A unit token from SizeUnitTokens must follow the size. It is consumed only to
                // move past it and is not kept on the node, so "MAXSIZE = 10" with no unit fails.
                if (SizeUnitTokens[(int)LookAheadToken.Id] != 0)
                {
                    Advance();
                }
                else
                {
                    return false;
                }

                break;
            case global::Parser.TSQL.Base.TokenId.Max_Rollover_Files:
                Advance();
                r.SetOptionType(global::Parser.TSQL.Base.AlterServerAuditFileOptionType.MaxRolloverFiles);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                global::Parser.TSQL.Base.TokenId tid2;
                tid2 = GetLookAheadTokenKind();

                // The value is either an integer literal, which is kept on the node, or UNLIMITED,
                // which is consumed and leaves the count unassigned. Consumers can tell the two
                // apart only by whether the count was set.
                switch (tid2)
                {
                    case global::Parser.TSQL.Base.TokenId.IntegerLiteral:
                        if (!ParseNameLiteral(out intVal))
                        {
                            return false;
                        }

                        r.MaxFiles = intVal;
                        break;
                    case global::Parser.TSQL.Base.TokenId.Unlimited:
                        Advance();
                        break;
                    default:
                        return false;
                }

                break;
            case global::Parser.TSQL.Base.TokenId.Max_Files:
                Advance();
                r.SetOptionType(global::Parser.TSQL.Base.AlterServerAuditFileOptionType.MaxFiles);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                // Unlike MAX_ROLLOVER_FILES, there is no UNLIMITED choice and no check on the
                // token kind first, so ParseNameLiteral alone decides whether the value is
                // accepted.
                if (!ParseNameLiteral(out intVal))
                {
                    return false;
                }

                r.MaxSize = intVal;
                break;
            case global::Parser.TSQL.Base.TokenId.Reserve_Disk_Space:
                Advance();
                r.SetOptionType(global::Parser.TSQL.Base.AlterServerAuditFileOptionType.ReserveDiskSpace);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOnOffOption(out onOff))
                {
                    return false;
                }

                r.ReserveDiskSpace = onOff;
                break;
            // Any keyword outside these five returns false before anything is consumed, so an
            // unknown option after a comma fails the caller's list.
            default:
                return false;
        }

        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses one clause of an audit alteration, chosen by its first keyword: TO with a
    /// destination, WITH with a parenthesized option list, WHERE with a predicate, REMOVE WHERE, or
    /// MODIFY NAME = identifier. The item type recorded by SetItemType tells consumers which of
    /// Details, Items, Target or Principal holds the clause's content.
    /// </summary>
    private bool ParseAlterServerAuditItem(out ServerAuditSpecNode r)
    {
        SimpleName id;
        AlterServerAuditFileOption fileOption;
        AuditOptionClause auditOption;
        SqlExpression pred;
        r = new ServerAuditSpecNode(LookAheadToken.TextRange);

        var tid = GetLookAheadTokenKind();

        switch (tid)
        {
            case global::Parser.TSQL.Base.TokenId.To:
                Advance();
                // After TO, a second keyword picks the destination. Only FILE carries further
                // content; the application log, security log and URL targets are the bare keyword.
                var tid2 = GetLookAheadTokenKind();
                switch (tid2)
                {
                    case global::Parser.TSQL.Base.TokenId.File:
                        Advance();
                        r.SetItemType(global::Parser.TSQL.Base.AlterServerAuditItemType.ToFile);
                        // The file options form a non-empty, comma-separated list inside required
                        // parentheses. A trailing comma fails because another option must follow
                        // each comma.
                        if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.OpenParen))
                        {
                            return false;
                        }

                        if (!ParseAuditFileOption(out fileOption))
                        {
                            return false;
                        }

                        r.Details.Add(fileOption);

                        while (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.Comma)
                        {
                            // consume comma
                            Advance();

                            if (!ParseAuditFileOption(out fileOption))
                            {
                                return false;
                            }

                            r.Details.Add(fileOption);
                        }

                        if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.CloseParen))
                        {
                            return false;
                        }

                        break;
                    case global::Parser.TSQL.Base.TokenId.Application_Log:
                        Advance();
                        r.SetItemType(global::Parser.TSQL.Base.AlterServerAuditItemType.ToApplicationLog);
                        break;
                    case global::Parser.TSQL.Base.TokenId.Security_Log:
                        Advance();
                        r.SetItemType(global::Parser.TSQL.Base.AlterServerAuditItemType.ToSecurityLog);
                        break;
                    case global::Parser.TSQL.Base.TokenId.Url:
                        Advance();
                        r.SetItemType(global::Parser.TSQL.Base.AlterServerAuditItemType.ToUrl);
                        break;
                    default:
                        return false;
                }

                break;
            case global::Parser.TSQL.Base.TokenId.With:
                Advance();
                r.SetItemType(global::Parser.TSQL.Base.AlterServerAuditItemType.WithAuditOptions);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.OpenParen))
                {
                    return false;
                }

                // Audit options follow the same shape as file options: '(' and at least one
                // option, with commas between options, then ')'.
                if (!ParseAuditOption(out auditOption))
                {
                    return false;
                }

                r.Items.Add(auditOption);

                while (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.Comma)
                {
                    Advance();
                    if (!ParseAuditOption(out auditOption))
                    {
                        return false;
                    }

                    r.Items.Add(auditOption);
                }

                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.CloseParen))
                {
                    return false;
                }

                break;
            case global::Parser.TSQL.Base.TokenId.Where:
                Advance();
                r.SetItemType(global::Parser.TSQL.Base.AlterServerAuditItemType.Where);
                // The predicate is a single OR-level expression and becomes the item's target.
                if (!ParseOrExpression(out pred))
                {
                    return false;
                }

                r.Target = pred;
                break;
            // REMOVE must be followed directly by WHERE. Nothing after WHERE is parsed here, so
            // this item is just the two keywords.
            case global::Parser.TSQL.Base.TokenId.Remove:
                Advance();
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Where))
                {
                    return false;
                }

                r.SetItemType(global::Parser.TSQL.Base.AlterServerAuditItemType.RemoveWhere);
                break;
            case global::Parser.TSQL.Base.TokenId.Modify:
                Advance();
                // The item type is set only after NAME matches, so MODIFY followed by any other
                // token fails with no type recorded.
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Name))
                {
                    return false;
                }

                r.SetItemType(global::Parser.TSQL.Base.AlterServerAuditItemType.ModifyName);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                if (!ParseIdentifier(out id))
                {
                    return false;
                }

                r.Principal = id;
                break;
            default:
                return false;
        }

        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses ADD ( name ) or DROP ( name ). The verb becomes the item type and the single
    /// identifier inside the parentheses becomes the detail. Both parentheses are required, and
    /// only one identifier may appear between them.
    /// </summary>
    private bool ParseServerAuditSpecificationItem(out AlterServerAuditSpecificationItem r)
    {
        SimpleName detail;
        r = new AlterServerAuditSpecificationItem(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case global::Parser.TSQL.Base.TokenId.Add:
                Advance();
                r.SetItemType(global::Parser.TSQL.Base.AlterServerAuditSpecificationItemType.Add);
                break;
            case global::Parser.TSQL.Base.TokenId.Drop:
                Advance();
                r.SetItemType(global::Parser.TSQL.Base.AlterServerAuditSpecificationItemType.Drop);
                break;
            default:
                return false;
        }

        if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseIdentifier(out detail))
        {
            return false;
        }

        r.Detail = detail;

        if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.CloseParen))
        {
            return false;
        }

        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses a server-role alteration: the leading token is skipped, then the role name, then
    /// exactly one of ADD MEMBER x, DROP MEMBER x or WITH NAME = x. Each action fills its own slot
    /// (SecondNode, ThirdNode or FourthNode). A consumer must read the slot that matches the role
    /// type, because the other two stay unassigned.
    /// </summary>
    private bool ParseAlterServerRoleStatement(out AlterServerRoleStatement r)
    {
        Parser.Base.Token ai;

        global::Parser.TSQL.Base.TokenId tid;

        ai = LookAheadToken;

        // The node's range begins at the token that Advance skips next, so the statement span
        // includes that leading keyword.
        r = new AlterServerRoleStatement(ai.TextRange);

        Advance();

        SimpleName roleName;

        if (!ParseIdentifier(out roleName))
        {
            return false;
        }

        r.FirstNode = roleName;

        tid = GetLookAheadTokenKind();

        switch (tid)
        {
            case global::Parser.TSQL.Base.TokenId.Add:
                Advance();
                r.SetRoleType(global::Parser.TSQL.Base.AlterServerRoleType.AddMember);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Member))
                {
                    return false;
                }

                SimpleName addedMember;

                if (!ParseIdentifier(out addedMember))
                {
                    return false;
                }

                r.SecondNode = addedMember;
                break;
            case global::Parser.TSQL.Base.TokenId.Drop:
                Advance();
                r.SetRoleType(global::Parser.TSQL.Base.AlterServerRoleType.DropMember);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Member))
                {
                    return false;
                }

                SimpleName droppedMember;

                if (!ParseIdentifier(out droppedMember))
                {
                    return false;
                }

                r.ThirdNode = droppedMember;
                break;
            case global::Parser.TSQL.Base.TokenId.With:
                Advance();
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Name))
                {
                    return false;
                }

                r.SetRoleType(global::Parser.TSQL.Base.AlterServerRoleType.WithName);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                SimpleName newName;

                if (!ParseIdentifier(out newName))
                {
                    return false;
                }

                r.FourthNode = newName;
                break;
            default:
                return false;
        }

        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses a name, then an optional ON QUEUE multi-part name, then an optional parenthesized
    /// list of contract changes. They go into InsertTarget, InsertSource and InsertValues
    /// respectively. Either optional part may be absent on its own, but once '(' is seen the list
    /// needs at least one option and a closing ')'.
    /// </summary>
    private bool ParseAuditSpecificationPart(out InsertStatement3 r)
    {
        SimpleName name;

        FullyQualifiedNameNode queue;
        AlterServiceOptionNode item;
        r = new InsertStatement3(LookAheadToken.TextRange);

        if (!ParseIdentifier(out name))
        {
            return false;
        }

        r.InsertTarget = name;

        // Only ON starts the queue part, and QUEUE is mandatory after it, so ON followed by
        // anything else fails.
        if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.On)
        {
            Advance();

            if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Queue))
            {
                return false;
            }

            if (!ParseMultiPartIdentifier(out queue))
            {
                return false;
            }

            r.InsertSource = queue;
        }

        if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.OpenParen)
        {
            Advance();

            if (!ParseAlterServiceOption(out item))
            {
                return false;
            }

            r.InsertValues.Add(item);

            while (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.Comma)
            {
                Advance();
                if (!ParseAlterServiceOption(out item))
                {
                    return false;
                }

                r.InsertValues.Add(item);
            }

            if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.CloseParen))
            {
                return false;
            }
        }

        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses the service master key alteration. It skips the leading token, requires MASTER_KEY,
    /// then takes either [FORCE] REGENERATE or WITH followed by an old-account or new-account
    /// credential form. Anything else after MASTER_KEY fails.
    /// </summary>
    private bool ParseAlterServiceMasterKeyStatement(out AlterServiceMasterKeyStatement r)
    {
        Parser.Base.Token ai;

        global::Parser.TSQL.Base.TokenId tid1;
        global::Parser.TSQL.Base.TokenId tid;

        QuotedStringLiteral oldAccount;
        QuotedStringLiteral newAccount;
        QuotedStringLiteral oldPassword;
        QuotedStringLiteral newPassword;
        bool ok;

        ai = LookAheadToken;

        r = new AlterServiceMasterKeyStatement(ai.TextRange);

        Advance();

        if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Master) || !TryConsumeToken(global::Parser.TSQL.Base.TokenId.Key))
        {
            return false;
        }

        tid1 = GetLookAheadTokenKind();

        // ok is true when the lookahead is FORCE or REGENERATE. In that case FORCE is optional and
        // REGENERATE is required, so "FORCE REGENERATE" and "REGENERATE" both succeed while
        // "FORCE" alone fails. FORCE itself is not recorded on the node.
        if (tid1 == global::Parser.TSQL.Base.TokenId.Force || tid1 == global::Parser.TSQL.Base.TokenId.Regenerate)
        {
            ok = true;
        }
        else
        {
            ok = false;
        }

        if (ok)
        {
            if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.Force)
            {
                Advance();
            }

            if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Regenerate))
            {
                return false;
            }

            r.SetKeyAction(global::Parser.TSQL.Base.AlterServiceMasterKeyType.Regenerate);
        }
        else if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.With)
        {
            Advance();

            tid = GetLookAheadTokenKind();

            switch (tid)
            {
                // OLD_ACCOUNT = 'a' stores the account in KeyTwo, and an optional OLD_PASSWORD =
                // 'p' goes to KeyThree. NEW_ACCOUNT mirrors this with KeyOne and KeyFour, so each
                // form fills only its own pair of slots.
                case global::Parser.TSQL.Base.TokenId.Old_Account:
                    Advance();
                    r.SetKeyAction(global::Parser.TSQL.Base.AlterServiceMasterKeyType.WithOldAccount);
                    if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseStringLiteralOperand(out oldAccount))
                    {
                        return false;
                    }

                    r.KeyTwo = oldAccount;
                    // The password part is optional. If the next token is not OLD_PASSWORD, the
                    // clause ends after the account.
                    if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.Old_Password)
                    {
                        Advance();
                        if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                        {
                            return false;
                        }

                        if (!ParseStringLiteralOperand(out oldPassword))
                        {
                            return false;
                        }

                        r.KeyThree = oldPassword;
                    }

                    break;
                case global::Parser.TSQL.Base.TokenId.New_Account:
                    Advance();
                    r.SetKeyAction(global::Parser.TSQL.Base.AlterServiceMasterKeyType.WithNewAccount);
                    if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseStringLiteralOperand(out newAccount))
                    {
                        return false;
                    }

                    r.KeyOne = newAccount;
                    if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.New_Password)
                    {
                        Advance();
                        if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                        {
                            return false;
                        }

                        if (!ParseStringLiteralOperand(out newPassword))
                        {
                            return false;
                        }

                        r.KeyFour = newPassword;
                    }

                    break;
                default:
                    return false;
            }
        }
        else
        {
            return false;
        }

        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses ADD CONTRACT name or DROP CONTRACT name. CONTRACT is required after the verb, and the
    /// contract identifier becomes the setting. ParseAuditSpecificationPart calls this once for
    /// each element of its parenthesized list.
    /// </summary>
    private bool ParseAlterServiceOption(out AlterServiceOptionNode r)
    {
        SimpleName on;
        r = new AlterServiceOptionNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case global::Parser.TSQL.Base.TokenId.Add:
                Advance();
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Contract))
                {
                    return false;
                }

                r.SetOptionType(global::Parser.TSQL.Base.AlterServiceOptionType.AddContract);
                if (!ParseIdentifier(out on))
                {
                    return false;
                }

                r.Setting = on;
                break;
            case global::Parser.TSQL.Base.TokenId.Drop:
                Advance();
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Contract))
                {
                    return false;
                }

                r.SetOptionType(global::Parser.TSQL.Base.AlterServiceOptionType.DropContract);
                if (!ParseIdentifier(out on))
                {
                    return false;
                }

                r.Setting = on;
                break;
            default:
                return false;
        }

        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses a column name, an optional type, and then three optional runs in fixed order: column
    /// options, a comma-separated list of column constraints, and column alterations. The change
    /// type records how the type was qualified. It is never set when no type is given.
    /// </summary>
    private bool ParseAlterColumnDefinition(out AlterColumnPrecisionNode r)
    {
        Parser.Base.Token ai;

        global::Parser.TSQL.Base.TokenId tid;

        SimpleName name;
        SimpleName typeName;
        NumericLiteral precision;
        NumericLiteral scale;
        SimpleName collection;

        ai = LookAheadToken;
        r = new AlterColumnPrecisionNode(ai.TextRange);

        if (!ParseIdentifier(out name))
        {
            return false;
        }

        r.OldTypeNode = name;

        ai = LookAheadToken;
        // A type is recognized either through a token-kind table or through the
        // AheadIsDataTypeName lookahead, so type names that are not keyword tokens also count.
        // When neither test matches, the method goes straight to the options.
        // A type lexed as a keyword or a user type passes as an identifier that starts no column
        // option.
        if (TypeNameStartTokens[(int)ai.Id] != 0 || AheadIsDataTypeName()
            || AheadIsIdentifier() && AlterColumnOptionStartTokens[(int)ai.Id] == 0)
        {
            if (!ParseTypeName(out typeName))
            {
                return false;
            }

            r.NewTypeNode = typeName;
            // None is set first and then overwritten inside the parentheses. For "decimal(10, 2)"
            // the type goes None, then Precision after 10, then PrecisionScale after the comma and
            // 2. "varchar(max)" ends as Max, and a type with no parentheses stays None.
            r.SetChangeType(global::Parser.TSQL.Base.AlterColumnPrecisionType.None);

            if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.OpenParen)
            {
                Advance();
                tid = GetLookAheadTokenKind();
                switch (tid)
                {
                    case global::Parser.TSQL.Base.TokenId.IntegerLiteral:
                        if (!ParseNameLiteral(out precision))
                        {
                            return false;
                        }

                        r.PrecisionNode = precision;
                        r.SetChangeType(global::Parser.TSQL.Base.AlterColumnPrecisionType.Precision);
                        // A scale is tried only after a comma and must parse through
                        // ParseNameLiteral, so "(10,)" fails.
                        if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.Comma)
                        {
                            Advance();
                            if (!ParseNameLiteral(out scale))
                            {
                                return false;
                            }

                            r.ScaleNode = scale;
                            r.SetChangeType(global::Parser.TSQL.Base.AlterColumnPrecisionType.PrecisionScale);
                        }

                        break;
                    case global::Parser.TSQL.Base.TokenId.Max:
                        Advance();
                        r.SetChangeType(global::Parser.TSQL.Base.AlterColumnPrecisionType.Max);
                        break;
                    default:
                        // Any other identifier inside the parentheses is taken as an XML schema
                        // collection name, as in "xml(MySchemas)". A token that is not an
                        // identifier fails.
                        if (AheadIsIdentifier())
                        {
                            if (!ParseIdentifier(out collection))
                            {
                                return false;
                            }

                            r.CollationNode = collection;
                            r.SetChangeType(global::Parser.TSQL.Base.AlterColumnPrecisionType.XmlSchemaCollection);
                        }
                        else
                        {
                            return false;
                        }

                        break;
                }

                // The closing parenthesis is required in every case. Because ')' must follow, at
                // most two numbers can appear.
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.CloseParen))
                {
                    return false;
                }
            }
        }

        // Besides the start-token table, the option loop also starts on CONSTRAINT name DEFAULT,
        // on a bare DEFAULT, and on AheadIsSpecialKeywordSequence. Named and unnamed defaults are
        // therefore read here as options rather than by the constraint step below. Each pass must
        // consume an option, or the method fails.
        while (AlterColumnOptionStartTokens[(int)LookAheadToken.Id] != 0
            || AheadIsTokenSequence(global::Parser.TSQL.Base.TokenId.Constraint, global::Parser.TSQL.Base.TokenId.Identifier, global::Parser.TSQL.Base.TokenId.Default)
            || AheadIsTokenSequence(global::Parser.TSQL.Base.TokenId.Default)
            || AheadIsSpecialKeywordSequence())
        {
            AlterColumnNode option;

            if (!ParseAlterColumnOption(out option))
            {
                return false;
            }

            r.ColumnOptions.Add(option);
        }

        // Constraints are checked once, after the options. One start token begins a
        // comma-separated list of at least one constraint. An option token that appears after the
        // constraints is not picked up by the earlier loop.
        if (ColumnConstraintStartTokens[(int)LookAheadToken.Id] != 0)
        {
            ColumnConstraintNode constraint;

            if (!ParseCreateTableColumnConstraint(out constraint))
            {
                return false;
            }

            r.Defaults.Add(constraint);

            while (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.Comma)
            {
                Advance();
                if (!ParseCreateTableColumnConstraint(out constraint))
                {
                    return false;
                }

                r.Defaults.Add(constraint);
            }
        }

        // Alterations come last and repeat while the lookahead can open one. The token that stops
        // this loop is left for the caller.
        while (ColumnAlterationStartTokens[(int)LookAheadToken.Id] != 0)
        {
            AlterColumnNode2 alteration;

            if (!ParseColumnAlteration(out alteration))
            {
                return false;
            }

            r.Constraints.Add(alteration);
        }

        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses one table element as a table constraint, a period-for-system-time clause, a column
    /// definition, or a computed column. It sets the table item type to match the slot it fills. A
    /// token that opens none of these fails without consuming anything.
    /// </summary>
    private bool ParseTableItem(out ConstraintNode2 r)
    {
        Parser.Base.Token ai;
        int o1;

        SimpleName name = null;

        ai = LookAheadToken;
        r = new ConstraintNode2(ai.TextRange);

        ai = LookAheadToken;
        // Constraint start tokens are tested before identifiers, so a token that opens a
        // constraint is taken as one even if it could also pass as an identifier.
        if (TableConstraintStartTokens[(int)ai.Id] != 0)
        {
            AlterTableConstraint constraint;

            if (!ParseTableConstraint(out constraint))
            {
                return false;
            }

            r.Definition = constraint;
            r.SetTableItemType(global::Parser.TSQL.Base.TableItemType.Constraint);
        }
        else if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.Period)
        {
            PairNode10 period;

            if (!ParsePeriodForSystemTime(out period))
            {
                return false;
            }

            r.Extra = period;
            r.SetTableItemType(global::Parser.TSQL.Base.TableItemType.PeriodForSystemTime);
        }
        else if (AheadIsIdentifier())
        {
            // Speculative parse: the offset is saved, the name is consumed, and the next token is
            // checked for a data type. GoToOffset then rewinds, so the chosen sub-parser reads the
            // name itself. For "Price money", if money is recognized as a type name,
            // ParseColumnDefinition reads both words again. If no type follows, the rewound
            // lookahead is still the name, so the computed-column branch takes it.
            o1 = Offset;

            if (!ParseIdentifier(out name))
            {
                return false;
            }

            // The type-name set does not hold every type (types lexed as keywords, user types), so
            // a name not followed by AS (the computed column's mark) also counts as a column.
            bool hasDataType = AheadIsDataTypeName() || GetLookAheadTokenKind() != global::Parser.TSQL.Base.TokenId.As;

            // Without this rewind, the column and computed-column parsers would start after the
            // name and miss it.
            GoToOffset(o1);

            if (hasDataType)
            {
                ClauseListNode2 definition;

                if (!ParseColumnDefinition(out definition))
                {
                    return false;
                }

                r.Options = definition;
                r.SetTableItemType(global::Parser.TSQL.Base.TableItemType.ColumnDefinition);
            }
            else if (AheadIsIdentifier())
            {
                MultiClauseNode computed;

                if (!ParseComputedColumn(out computed))
                {
                    return false;
                }

                r.CheckClause = computed;
                r.SetTableItemType(global::Parser.TSQL.Base.TableItemType.Computed);
            }
            else if (AheadIsIdentifier())
            {
                AlterColumnPrecisionNode alterColumn;

                if (!ParseAlterColumnDefinition(out alterColumn))
                {
                    return false;
                }

                r.Reference = alterColumn;
                r.SetTableItemType(global::Parser.TSQL.Base.TableItemType.AlterColumn);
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

        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses a user alteration: it skips the leading token, reads the user name, requires WITH,
    /// then reads one or more comma-separated user items. A trailing comma fails because an item
    /// must follow each comma.
    /// </summary>
    private bool ParseAlterUserStatement(out BlockStatement5 r)
    {
        SimpleName name;

        AlterUserNode item;
        r = new BlockStatement5(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier(out name))
        {
            return false;
        }

        r.Header = name;

        if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.With))
        {
            return false;
        }

        if (!ParseAlterUserItem(out item))
        {
            return false;
        }

        r.Items.Add(item);

        while (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            if (!ParseAlterUserItem(out item))
            {
                return false;
            }

            r.Items.Add(item);
        }

        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses one setting from the user's WITH list, keyed by NAME, DEFAULT_SCHEMA, LOGIN,
    /// PASSWORD, DEFAULT_LANGUAGE or ALLOW_ENCRYPTED_VALUE_MODIFICATIONS. Each branch sets the item
    /// type, requires '=', parses its own value form, and stores that value in a slot used only by
    /// that branch.
    /// </summary>
    private bool ParseAlterUserItem(out AlterUserNode r)
    {
        SimpleName id;
        OperandWrapperNode login;
        QuotedStringLiteral password;
        OnOffOptionNode onOff;
        r = new AlterUserNode(LookAheadToken.TextRange);

        var tid = GetLookAheadTokenKind();

        switch (tid)
        {
            case global::Parser.TSQL.Base.TokenId.Name:
                Advance();
                r.SetUserItemType(global::Parser.TSQL.Base.AlterUserItemType.Name);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                if (!ParseIdentifier(out id))
                {
                    return false;
                }

                r.Login = id;
                break;
            case global::Parser.TSQL.Base.TokenId.Default_Schema:
                Advance();
                r.SetUserItemType(global::Parser.TSQL.Base.AlterUserItemType.DefaultSchema);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                // The schema is either an identifier or the NULL keyword. NULL is consumed and
                // stores nothing, so an empty value slot is what marks DEFAULT_SCHEMA = NULL.
                if (AheadIsIdentifier())
                {
                    if (!ParseIdentifier(out id))
                    {
                        return false;
                    }

                    r.Password = id;
                }
                else if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.Null)
                {
                    if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Null))
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }

                break;
            case global::Parser.TSQL.Base.TokenId.Login:
                Advance();
                r.SetUserItemType(global::Parser.TSQL.Base.AlterUserItemType.Login);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                // LOGIN is parsed with ParseQualifiedName, while NAME takes a single identifier.
                if (!ParseQualifiedName(out login))
                {
                    return false;
                }

                r.Clause = login;
                break;
            case global::Parser.TSQL.Base.TokenId.Password:
                Advance();
                r.SetUserItemType(global::Parser.TSQL.Base.AlterUserItemType.Password);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringLiteralOperand(out password))
                {
                    return false;
                }

                r.Roles = password;
                // The new password may be followed by OLD_PASSWORD = 'string', which is kept in
                // its own slot. Without it, only the new password is stored.
                if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.Old_Password)
                {
                    Advance();
                    if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                    {
                        return false;
                    }

                    QuotedStringLiteral oldPassword;

                    if (!ParseStringLiteralOperand(out oldPassword))
                    {
                        return false;
                    }

                    r.Defaults = oldPassword;
                }

                break;
            case global::Parser.TSQL.Base.TokenId.Default_Language:
                Advance();
                r.SetUserItemType(global::Parser.TSQL.Base.AlterUserItemType.DefaultLanguage);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                // NONE is tested before AheadIsIdentifier, so the keyword is taken as the
                // no-language choice and stores nothing. Any identifier is stored as the language
                // name.
                if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.None)
                {
                    Advance();
                }
                else if (AheadIsIdentifier())
                {
                    if (!ParseIdentifier(out id))
                    {
                        return false;
                    }

                    r.Name = id;
                }
                else
                {
                    return false;
                }

                break;
            case global::Parser.TSQL.Base.TokenId.Allow_Encrypted_Value_Modifications:
                Advance();
                r.SetUserItemType(global::Parser.TSQL.Base.AlterUserItemType.AllowEncryptedValueModifications);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOnOffOption(out onOff))
                {
                    return false;
                }

                r.Options = onOff;
                break;
            default:
                return false;
        }

        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading token, requires GROUP and a group name, then reads an optional WITH (
    /// item, ... ) list of workload group items and an optional USING clause. A WITH list, once
    /// opened, needs at least one item and a closing ')'.
    /// </summary>
    private bool ParseAlterAssemblyStatement(out IfStatement2 r)
    {
        SimpleName name;

        AlterWorkloadGroupItemNode item;
        r = new IfStatement2(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Group))
        {
            return false;
        }

        if (!ParseIdentifier(out name))
        {
            return false;
        }

        r.Condition = name;

        // The two trailing parts are independent, but only in this order. If USING comes first, a
        // later WITH is left for the caller.
        if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.With)
        {
            Advance();

            if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.OpenParen))
            {
                return false;
            }

            if (!ParseAlterWorkloadGroupItem(out item))
            {
                return false;
            }

            r.Branches.Add(item);

            while (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.Comma)
            {
                Advance();
                if (!ParseAlterWorkloadGroupItem(out item))
                {
                    return false;
                }

                r.Branches.Add(item);
            }

            if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.CloseParen))
            {
                return false;
            }
        }

        // USING takes a pool identifier, stored as the body, or DEFAULT, which is consumed and
        // stores nothing. Any other token after USING fails.
        if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.Using)
        {
            Advance();

            if (AheadIsIdentifier())
            {
                SimpleName pool;

                if (!ParseIdentifier(out pool))
                {
                    return false;
                }

                r.Body = pool;
            }
            else if (GetLookAheadTokenKind() == global::Parser.TSQL.Base.TokenId.Default)
            {
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Default))
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }

        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses one keyword = value setting of a workload group. IMPORTANCE takes a level keyword
    /// from ImportanceTokens, which is consumed but not stored. The five numeric settings each
    /// take an OR-level expression and store it in a separate slot, First through Fifth, so the
    /// item type shows which slot is filled.
    /// </summary>
    private bool ParseAlterWorkloadGroupItem(out AlterWorkloadGroupItemNode r)
    {
        SqlExpression value;
        r = new AlterWorkloadGroupItemNode(LookAheadToken.TextRange);

        var tid = GetLookAheadTokenKind();

        switch (tid)
        {
            case global::Parser.TSQL.Base.TokenId.Importance:
                Advance();
                r.SetItemType(global::Parser.TSQL.Base.AlterWorkloadGroupItemType.Importance);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                if (ImportanceTokens[(int)LookAheadToken.Id] != 0)
                {
                    Advance();
                }
                else
                {
                    return false;
                }

                break;
            case global::Parser.TSQL.Base.TokenId.Request_Max_Memory_Grant_Percent:
                Advance();
                r.SetItemType(global::Parser.TSQL.Base.AlterWorkloadGroupItemType.RequestMaxMemoryGrantPercent);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out value))
                {
                    return false;
                }

                r.Fourth = value;
                break;
            case global::Parser.TSQL.Base.TokenId.Request_Max_Cpu_Time_Sec:
                Advance();
                r.SetItemType(global::Parser.TSQL.Base.AlterWorkloadGroupItemType.RequestMaxCpuTimeSec);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out value))
                {
                    return false;
                }

                r.Third = value;
                break;
            case global::Parser.TSQL.Base.TokenId.Request_Memory_Grant_Timeout_Sec:
                Advance();
                r.SetItemType(global::Parser.TSQL.Base.AlterWorkloadGroupItemType.RequestMemoryGrantTimeoutSec);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out value))
                {
                    return false;
                }

                r.Fifth = value;
                break;
            case global::Parser.TSQL.Base.TokenId.Max_Dop:
                Advance();
                r.SetItemType(global::Parser.TSQL.Base.AlterWorkloadGroupItemType.MaxDop);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out value))
                {
                    return false;
                }

                r.Second = value;
                break;
            case global::Parser.TSQL.Base.TokenId.Group_Max_Requests:
                Advance();
                r.SetItemType(global::Parser.TSQL.Base.AlterWorkloadGroupItemType.GroupMaxRequests);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out value))
                {
                    return false;
                }

                r.First = value;
                break;
            default:
                return false;
        }

        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Always returns false, after creating a node that spans the lookahead token. No token is
    /// consumed, so the caller sees the failure at the current position.
    /// </summary>
    private bool ParseNotSupported(out SimpleName r)
    {
        r = new SimpleName(LookAheadToken.TextRange);

        return false;
    }

    /// <summary>
    /// Parses one assembly option: PERMISSION_SET = SAFE | EXTERNAL_ACCESS | UNSAFE, VISIBILITY =
    /// ON | OFF, or UNCHECKED DATA. Only VISIBILITY stores a value node. The permission level is
    /// consumed with nothing recorded beyond the option type.
    /// </summary>
    private bool ParseAssemblyOption(out AssemblyOptionNode r)
    {
        OnOffOptionNode onOff;
        r = new AssemblyOptionNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case global::Parser.TSQL.Base.TokenId.Permission_Set:
                Advance();
                r.SetOptionType(global::Parser.TSQL.Base.AssemblyOptionType.PermissionSet);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                switch (GetLookAheadTokenKind())
                {
                    case global::Parser.TSQL.Base.TokenId.Safe:
                        Advance();
                        break;
                    case global::Parser.TSQL.Base.TokenId.External_Access:
                        Advance();
                        break;
                    case global::Parser.TSQL.Base.TokenId.Unsafe:
                        Advance();
                        break;
                    default:
                        return false;
                }

                break;
            case global::Parser.TSQL.Base.TokenId.Visibility:
                Advance();
                r.SetOptionType(global::Parser.TSQL.Base.AssemblyOptionType.Visibility);
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOnOffOption(out onOff))
                {
                    return false;
                }

                r.Option = onOff;
                break;
            case global::Parser.TSQL.Base.TokenId.Unchecked:
                Advance();
                // DATA must follow UNCHECKED directly, and the option type is set only after both
                // keywords match.
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Data))
                {
                    return false;
                }

                r.SetOptionType(global::Parser.TSQL.Base.AssemblyOptionType.UncheckedData);
                break;
            default:
                return false;
        }

        r.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses one key option: ALGORITHM = one of the RSA size keywords, PROVIDER_KEY_NAME =
    /// 'string', or CREATION_DISPOSITION = CREATE_NEW | OPEN_EXISTING. No option type is set, and
    /// only PROVIDER_KEY_NAME fills Expression. The other two consume their value keyword and leave
    /// Expression unassigned.
    /// </summary>
    private bool ParseKeyOption(out SingleExpressionNode2 r)
    {
        QuotedStringLiteral providerKeyName;
        r = new SingleExpressionNode2(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case global::Parser.TSQL.Base.TokenId.Algorithm:
                Advance();
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                // Any token outside the five RSA keywords fails the option, after ALGORITHM and
                // '=' have already been consumed.
                switch (GetLookAheadTokenKind())
                {
                    case global::Parser.TSQL.Base.TokenId.Rsa_4096:
                        Advance();
                        break;
                    case global::Parser.TSQL.Base.TokenId.Rsa_3072:
                        Advance();
                        break;
                    case global::Parser.TSQL.Base.TokenId.Rsa_2048:
                        Advance();
                        break;
                    case global::Parser.TSQL.Base.TokenId.Rsa_1024:
                        Advance();
                        break;
                    case global::Parser.TSQL.Base.TokenId.Rsa_512:
                        Advance();
                        break;
                    default:
                        return false;
                }

                break;
            case global::Parser.TSQL.Base.TokenId.Provider_Key_Name:
                Advance();
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringLiteralOperand(out providerKeyName))
                {
                    return false;
                }

                r.Expression = providerKeyName;
                break;
            case global::Parser.TSQL.Base.TokenId.Creation_Disposition:
                Advance();
                if (!TryConsumeToken(global::Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }

                switch (GetLookAheadTokenKind())
                {
                    case global::Parser.TSQL.Base.TokenId.Create_New:
                        Advance();
                        break;
                    case global::Parser.TSQL.Base.TokenId.Open_Existing:
                        Advance();
                        break;
                    default:
                        return false;
                }

                break;
            default:
                return false;
        }

        r.EndOffset = Token.EndOffset;

        return true;
    }
}
