/*
 * Turns a stream of T-SQL tokens for ALTER clauses into syntax nodes, one recursive-descent
 * routine per construct. Each routine creates its node at the lookahead token's range and branches
 * on the lookahead kind. It consumes tokens with Advance or TryConsumeToken and returns false at
 * the first mismatch, leaving the node partly filled. On success it stretches the node to the end
 * offset of the last consumed token. All routines share the parser's cursor (LookAheadToken,
 * Token, Offset), so each one assumes the cursor sits where its caller left it. Some routines call
 * Advance first to skip a leading keyword, while others expect to start right on a name.
 */
#pragma warning disable CA1859 // prefer concrete type for non-returning methods

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Starts directly on the audit name with no leading Advance, so the caller must already have
    /// consumed everything before the name. At least one item is required, and further items follow
    /// with no separator between them.
    /// </summary>
    private bool ParseAlterServerAuditStatement(out NameAndListStatement node)
    {
        SimpleName name; ServerAuditSpecNode firstItem, nextItem;

        // The node's start range comes from the name token, since that is the first thing this
        // routine reads.
        var atoken = LookAheadToken;
        node = new NameAndListStatement(atoken.TextRange);

        if (!ParseIdentifier2(out name)) return false;
        node.Name = name;

        // A bare name with no item fails here, so a statement of only a name is rejected.
        if (!ParseAlterServerAuditItem(out firstItem)) return false;
        node.Items.Add(firstItem);

        // AuditItemStartTokens is indexed by token id, and a nonzero entry means the token can
        // begin another item. For example, a TO clause followed by a WITH clause produces two
        // entries in Items, and the loop stops at the first token whose entry is zero.
        while (AuditItemStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseAlterServerAuditItem(out nextItem)) return false;
            node.Items.Add(nextItem);
        }

        // Token is the last consumed token, so the end offset covers the final item parsed.
        var token = Token;
        node.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one keyword-and-value option of the TO FILE list. Every case advances past the option
    /// keyword, records the option type, then requires token id 39 before the value. An
    /// unrecognised keyword returns false without consuming anything.
    /// </summary>
    private bool ParseAlterServerAuditFileOption(out AlterServerAuditFileOption node)
    {
        node = new AlterServerAuditFileOption(LookAheadToken.TextRange);

        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
            case Parser.TSQL.Base.TokenId.Filepath:
                Advance();
                node.SetOptionType(Parser.TSQL.Base.AlterServerAuditFileOptionType.FilePath);
                // If token id 39 does not come between the keyword and its value, the option
                // fails.
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) return false;
                if (!ParseStringLiteral(out QuotedStringLiteral pathLiteral)) return false;
                node.Settings = pathLiteral;
                break;
            case Parser.TSQL.Base.TokenId.Maxsize:
                Advance();
                node.SetOptionType(Parser.TSQL.Base.AlterServerAuditFileOptionType.MaxSize);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) return false;
                // The size is parsed as a full OR-level expression, so more than a bare number is
                // accepted here.
                if (!ParseOrExpression(out SqlExpression ex)) return false;
                node.FilePath = ex;

                // SizeUnitTokens marks which token ids count as a size unit, and a unit must
                // follow the value. For example, a value with no unit after it makes the option,
                // and so the whole TO FILE clause, fail.
                if (SizeUnitTokens[(int)LookAheadToken.Id] != 0)
                { Advance(); }
                else
                {
                    return false;
                }
                break;
            case Parser.TSQL.Base.TokenId.Max_Rollover_Files:
                Advance();
                node.SetOptionType(Parser.TSQL.Base.AlterServerAuditFileOptionType.MaxRolloverFiles);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) return false;
                // The rollover count is either an integer literal or UNLIMITED. The UNLIMITED
                // branch stores nothing, so MaxFiles stays unset for that form.
                kind = GetLookAheadTokenKind();
                switch (kind)
                {
                    case Parser.TSQL.Base.TokenId.IntegerLiteral:
                        // The integer literal is read through ParseKeyword, which yields the
                        // NumericLiteral node.
                        if (!ParseKeyword(out NumericLiteral ivl))
                        { return false; }
                        node.MaxFiles = ivl;
                        break;
                    case Parser.TSQL.Base.TokenId.Unlimited:
                        Advance();
                        break;
                    default:
                        // Any other token after token 39 fails the option.
                        return false;
                }
                break;
            case Parser.TSQL.Base.TokenId.Max_Files:
                Advance();
                node.SetOptionType(Parser.TSQL.Base.AlterServerAuditFileOptionType.MaxFiles);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) return false;
                // This option only accepts what ParseKeyword reads, and it has no UNLIMITED
                // alternative.
                if (!ParseKeyword(out NumericLiteral ivl1)) return false;
                node.MaxSize = ivl1;
                break;
            case Parser.TSQL.Base.TokenId.Reserve_Disk_Space:
                Advance();
                node.SetOptionType(Parser.TSQL.Base.AlterServerAuditFileOptionType.ReserveDiskSpace);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) return false;
                // The value must be an ON/OFF form as read by ParseOnOffOption.
                if (!ParseOnOffOption(out OnOffOptionNode absOptionOn2)) return false;
                node.ReserveDiskSpace = absOptionOn2;
                break;
            default:
                return false;
        }

        // The end offset runs to the last token of the value, including a size unit when there is
        // one.
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one audit item by its leading keyword: TO (a target), WITH (audit options), WHERE (a
    /// predicate), REMOVE, or MODIFY. The item type is set in each branch, so a caller can read
    /// which properties are filled. Any other leading keyword returns false before consuming.
    /// </summary>
    private bool ParseAlterServerAuditItem(out ServerAuditSpecNode node)
    {
        node = new ServerAuditSpecNode(LookAheadToken.TextRange);

        var kind = GetLookAheadTokenKind();

        if (kind == Parser.TSQL.Base.TokenId.To)
        {
            Advance();
            kind = GetLookAheadTokenKind();
            // Only TO FILE carries a nested option list. The other targets record their type and
            // consume nothing more.
            switch (kind)
            {
                case Parser.TSQL.Base.TokenId.File:
                    Advance();
                    node.SetItemType(Parser.TSQL.Base.AlterServerAuditItemType.ToFile);
                    // Token id 21 must open the file-option list, and token id 5 must close it
                    // after the last option.
                    if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21)) return false;
                    if (!ParseAlterServerAuditFileOption(out AlterServerAuditFileOption auditFileOption3)) return false;
                    node.Details.Add(auditFileOption3);
                    // After each comma another option must parse, so a trailing comma before the
                    // closing token fails.
                    while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                    {
                        Advance();
                        if (!ParseAlterServerAuditFileOption(out AlterServerAuditFileOption auditFileOption4)) return false;
                        node.Details.Add(auditFileOption4);
                    }
                    if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5)) return false;
                    break;
                // APPLICATION_LOG, SECURITY_LOG and URL take no argument here, so only the item
                // type is recorded.
                case Parser.TSQL.Base.TokenId.Application_Log:
                    Advance();
                    node.SetItemType(Parser.TSQL.Base.AlterServerAuditItemType.ToApplicationLog);
                    break;
                case Parser.TSQL.Base.TokenId.Security_Log:
                    Advance();
                    node.SetItemType(Parser.TSQL.Base.AlterServerAuditItemType.ToSecurityLog);
                    break;
                case Parser.TSQL.Base.TokenId.Url:
                    Advance();
                    node.SetItemType(Parser.TSQL.Base.AlterServerAuditItemType.ToUrl);
                    break;
                default:
                    return false;
            }
        }
        else if (kind == Parser.TSQL.Base.TokenId.With)
        {
            Advance();
            // WITH options go into Items, while TO FILE options go into Details, so the two lists
            // never mix on one node.
            node.SetItemType(Parser.TSQL.Base.AlterServerAuditItemType.WithAuditOptions);
            if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21)) return false;
            if (!ParseAuditOption(out AuditOptionClause auditOption5)) return false;
            node.Items.Add(auditOption5);
            while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
            {
                Advance();
                if (!ParseAuditOption(out AuditOptionClause auditOption6)) return false;
                node.Items.Add(auditOption6);
            }
            if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5)) return false;
        }
        else if (kind == Parser.TSQL.Base.TokenId.Where)
        {
            Advance();
            node.SetItemType(Parser.TSQL.Base.AlterServerAuditItemType.Where);
            SqlExpression boolExpression7;
            // The filter is parsed as an OR-level expression and kept in Target.
            if (!ParseOrExpression(out boolExpression7)) return false;
            node.Target = boolExpression7;
        }
        else if (kind == Parser.TSQL.Base.TokenId.Remove)
        {
            Advance();
            // REMOVE must be followed by token id 241, and no predicate is read after it.
            if (!TryConsumeToken((Parser.TSQL.Base.TokenId)241)) return false;
            node.SetItemType(Parser.TSQL.Base.AlterServerAuditItemType.RemoveWhere);
        }
        else if (kind == Parser.TSQL.Base.TokenId.Modify)
        {
            Advance();
            // MODIFY requires token id 1165 and then token id 39 before the new name, which is
            // stored in Principal.
            if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1165)) return false;
            node.SetItemType(Parser.TSQL.Base.AlterServerAuditItemType.ModifyName);
            if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
            if (!ParseIdentifier2(out SimpleName identifier8)) return false;
            node.Principal = identifier8;
        }
        else { return false; }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one ADD or DROP entry, a name wrapped by token ids 21 and 5. For example, an ADD entry
    /// with one name gives ItemType Add with that name in Detail.
    /// </summary>
    private bool ParseAlterServerAuditSpecificationItem(out AlterServerAuditSpecificationItem node)
    {
        node = new AlterServerAuditSpecificationItem(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case Parser.TSQL.Base.TokenId.Add:
                Advance();
                node.SetItemType(Parser.TSQL.Base.AlterServerAuditSpecificationItemType.Add);
                break;
            case Parser.TSQL.Base.TokenId.Drop:
                Advance();
                node.SetItemType(Parser.TSQL.Base.AlterServerAuditSpecificationItemType.Drop);
                break;
            default:
                return false;
        }

        // The opening token is required, so a name written straight after ADD or DROP fails.
        if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21)) { return false; }
        if (!ParseIdentifier2(out SimpleName detail)) { return false; }
        node.Detail = detail;

        if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5)) { return false; }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Advance skips the current token before reading the role name, so the caller leaves the
    /// cursor on the keyword just before the name. The three forms each fill a different slot:
    /// SecondNode for an added member, ThirdNode for a dropped member, FourthNode for a new name.
    /// </summary>
    private bool ParseAlterServerRoleStatement(out AlterServerRoleStatement node)
    {
        var atoken = LookAheadToken;
        node = new AlterServerRoleStatement(atoken.TextRange);

        Advance();
        if (!ParseIdentifier2(out SimpleName identifier1)) return false;
        node.FirstNode = identifier1;

        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
            case Parser.TSQL.Base.TokenId.Add:
                Advance();
                node.SetRoleType(Parser.TSQL.Base.AlterServerRoleType.AddMember);
                // Both ADD and DROP need token id 1126 before the member name.
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1126)) { return false; }
                if (!ParseIdentifier2(out SimpleName identifier2)) { return false; }
                node.SecondNode = identifier2;
                break;
            case Parser.TSQL.Base.TokenId.Drop:
                Advance();
                node.SetRoleType(Parser.TSQL.Base.AlterServerRoleType.DropMember);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1126)) { return false; }
                if (!ParseIdentifier2(out SimpleName identifier3)) { return false; }
                node.ThirdNode = identifier3;
                break;
            case Parser.TSQL.Base.TokenId.With:
                Advance();
                // WITH needs token id 1165 and then token id 39 before the new name.
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1165)) { return false; }
                node.SetRoleType(Parser.TSQL.Base.AlterServerRoleType.WithName);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                if (!ParseIdentifier2(out SimpleName identifier4)) { return false; }
                node.FourthNode = identifier4;
                break;
            // Any other token after the role name fails, so a name alone is not accepted.
            default:
                return false;
        }

        var token = Token;
        node.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Starts directly on the service name. The ON part and the parenthesised option list are both
    /// optional, so a bare name parses.
    /// </summary>
    private bool ParseAlterServiceStatement(out InsertStatement3 node)
    {
        node = new InsertStatement3(LookAheadToken.TextRange);
        if (!ParseIdentifier2(out SimpleName identifier1)) return false;
        node.InsertTarget = identifier1;

        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.On)
        {
            Advance();
            // After ON, token id 1334 must come before the multi-part name, which is stored in
            // InsertSource.
            if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1334)) { return false; }
            if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode qualifiedName)) { return false; }
            node.InsertSource = qualifiedName;
        }

        // The list opens on the OpenParen kind and closes on token id 5. Each entry is an ADD or
        // DROP option, separated by commas.
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
        {
            Advance();

            if (!ParseAlterServiceOption(out AlterServiceOptionNode alterEndpointTypeOption2)) { return false; }
            node.InsertValues.Add(alterEndpointTypeOption2);

            while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
            {
                Advance();
                if (!ParseAlterServiceOption(out AlterServiceOptionNode alterEndpointTypeOption5)) { return false; }
                node.InsertValues.Add(alterEndpointTypeOption5);
            }

            if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5)) { return false; }
        }

        var token = Token;
        node.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Advance skips the current token, and then token id 151 is required. What follows chooses
    /// between the regenerate form and the WITH account forms.
    /// </summary>
    private bool ParseAlterServiceMasterKeyStatement(out AlterServiceMasterKeyStatement node)
    {
        var atoken = LookAheadToken;
        node = new AlterServiceMasterKeyStatement(atoken.TextRange);

        Advance();
        if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)151)) { return false; }

        var kind = GetLookAheadTokenKind();
        bool isRegenerate;
        // Either FORCE or REGENERATE as the lookahead selects the regenerate path.
        if (kind != Parser.TSQL.Base.TokenId.Force)
        {
            isRegenerate = kind == Parser.TSQL.Base.TokenId.Regenerate;
        }
        else { isRegenerate = true; }

        if (isRegenerate)
        {
            // FORCE is optional and is consumed when present. Token id 1369 is required either way
            // before the action is recorded as Regenerate.
            if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Force)
            { Advance(); }

            if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1369)) { return false; }
            node.SetKeyAction(Parser.TSQL.Base.AlterServiceMasterKeyType.Regenerate);
        }
        else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
        {
            Advance();
            kind = GetLookAheadTokenKind();

            // NEW_ACCOUNT takes a string kept in KeyOne. An optional NEW_PASSWORD string after it
            // is kept in KeyFour.
            if (kind == Parser.TSQL.Base.TokenId.New_Account)
            {
                Advance();
                node.SetKeyAction(Parser.TSQL.Base.AlterServiceMasterKeyType.WithNewAccount);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                if (!ParseStringLiteral(out QuotedStringLiteral semanticStringLiteral1)) { return false; }
                node.KeyOne = semanticStringLiteral1;

                if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.New_Password)
                {
                    Advance();
                    if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                    if (!ParseStringLiteral(out QuotedStringLiteral semanticStringLiteral2)) { return false; }
                    node.KeyFour = semanticStringLiteral2;
                }

            }
            else if (kind == Parser.TSQL.Base.TokenId.Old_Account)
            {
                Advance();
                node.SetKeyAction(Parser.TSQL.Base.AlterServiceMasterKeyType.WithOldAccount);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                if (!ParseStringLiteral(out QuotedStringLiteral semanticStringLiteral3)) { return false; }
                node.KeyTwo = semanticStringLiteral3;

                if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Old_Password)
                {
                    Advance();
                    if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                    if (!ParseStringLiteral(out QuotedStringLiteral semanticStringLiteral4)) { return false; }
                    node.KeyThree = semanticStringLiteral4;
                }
            }
            else { return false; }
        }
        else { return false; }

        var token = Token;
        node.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// ADD or DROP must be followed by token id 501 and then a name, which is stored in Setting for
    /// either direction. Anything else returns false.
    /// </summary>
    private bool ParseAlterServiceOption(out AlterServiceOptionNode node)
    {
        node = new AlterServiceOptionNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case Parser.TSQL.Base.TokenId.Add:
                Advance();
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)501)) { return false; }
                node.SetOptionType(Parser.TSQL.Base.AlterServiceOptionType.AddContract);
                if (!ParseIdentifier2(out SimpleName identifier1)) return false;
                node.Setting = identifier1;
                break;
            case Parser.TSQL.Base.TokenId.Drop:
                Advance();
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)501)) { return false; }
                node.SetOptionType(Parser.TSQL.Base.AlterServiceOptionType.DropContract);
                if (!ParseIdentifier2(out SimpleName identifier2)) return false;
                node.Setting = identifier2;
                break;
            default:
                return false;
        }

        var token = Token;
        node.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a column name, then runs up to four stages in a fixed order: an optional type with a
    /// size spec, column options, comma-separated modifications, and unseparated items. Each stage
    /// is gated by a lookahead table, and a token that starts none of them ends the method with
    /// success. Leftover tokens are left for the caller, and a construct that comes after a later
    /// stage is not revisited by an earlier one.
    /// </summary>
    private bool ParseAlterColumnStatement(out AlterColumnPrecisionNode node)
    {
        var atoken = LookAheadToken;
        node = new AlterColumnPrecisionNode(atoken.TextRange);

        Parser.TSQL.Base.TokenId kind;

        if (!ParseIdentifier2(out SimpleName identifier1)) return false;

        node.OldTypeNode = identifier1;

        atoken = LookAheadToken;
        // A type is present when the token id has a nonzero entry in DataTypeStartTokens or when
        // AheadIsDataTypeName says so. Otherwise NewTypeNode stays unset and the column name alone
        // is kept.
        if (DataTypeStartTokens[(int)atoken.Id] != 0
          || AheadIsDataTypeName())
        {
            if (!ParseBaseTypeName(out SimpleName identifier2)) return false;
            node.NewTypeNode = identifier2;

            // The change type starts at None and is raised as the size spec is read. For example,
            // (10,2) gives Precision after 10 and PrecisionScale after 2. A MAX argument gives
            // Max, and a name gives XmlSchemaCollection.
            node.SetChangeType(Parser.TSQL.Base.AlterColumnPrecisionType.None);

            if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
            {
                Advance();
                kind = GetLookAheadTokenKind();
                switch (kind)
                {
                    case Parser.TSQL.Base.TokenId.IntegerLiteral:
                        if (!ParseKeyword(out NumericLiteral ivl1)) { return false; }
                        node.PrecisionNode = ivl1;
                        node.SetChangeType(Parser.TSQL.Base.AlterColumnPrecisionType.Precision);

                        // A comma after the first number requires a second numeric literal for the
                        // scale.
                        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                        {
                            Advance();
                            if (!ParseKeyword(out NumericLiteral ivl2)) { return false; }
                            node.ScaleNode = ivl2;
                            node.SetChangeType(Parser.TSQL.Base.AlterColumnPrecisionType.PrecisionScale);
                        }

                        break;
                    case Parser.TSQL.Base.TokenId.Max:
                        Advance();
                        node.SetChangeType(Parser.TSQL.Base.AlterColumnPrecisionType.Max);
                        break;
                    default:
                        // Anything that is not an integer or MAX must be an identifier, which is
                        // taken as the collection name in CollationNode.
                        if (!AheadIsIdentifier()) { return false; }
                        if (!ParseIdentifier2(out SimpleName identifier3)) { return false; }
                        node.CollationNode = identifier3;
                        node.SetChangeType(Parser.TSQL.Base.AlterColumnPrecisionType.XmlSchemaCollection);
                        break;
                }

                // Token id 5 must close the size spec in every case.
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5)) { return false; }
            }
        }

        atoken = LookAheadToken;
        // The option stage starts when the token is in ColumnOptionStartTokens, or when the
        // sequence 87, 13, 104 or the single token 104 is ahead, or when
        // AheadIsSpecialKeywordSequence holds. The loop below repeats the same test negated, so
        // any change here must be mirrored there.
        if (ColumnOptionStartTokens[(int)atoken.Id] != 0
          || (AheadIsTokenSequence((Parser.TSQL.Base.TokenId)(short)87, (Parser.TSQL.Base.TokenId)(short)13, (Parser.TSQL.Base.TokenId)(short)104)
          || (AheadIsTokenSequence((Parser.TSQL.Base.TokenId)(short)104)
          || AheadIsSpecialKeywordSequence())))
        {
            // The entry test has already matched, so at least one option is parsed, and it must
            // succeed.
            while (true)
            {
                if (!ParseAlterColumnOption(out AlterColumnNode index)) { return false; }
                node.ColumnOptions.Add(index);

                atoken = LookAheadToken;
                if (ColumnOptionStartTokens[(int)atoken.Id] == 0
                  && !AheadIsTokenSequence((Parser.TSQL.Base.TokenId)(short)87, (Parser.TSQL.Base.TokenId)(short)13, (Parser.TSQL.Base.TokenId)(short)104)
                  && !AheadIsTokenSequence((Parser.TSQL.Base.TokenId)(short)104)
                  && !AheadIsSpecialKeywordSequence())
                {
                    break;
                }
            }
        }

        atoken = LookAheadToken;
        // Modifications start only on a token id flagged in ColumnModificationStartTokens. Further
        // ones need a comma each, and a trailing comma fails.
        if (ColumnModificationStartTokens[(int)atoken.Id] != 0)
        {
            if (!ParseColumnModification(out ColumnConstraint3 columnEncryptionDataModifications1)) { return false; }
            node.Defaults.Add(columnEncryptionDataModifications1);

            while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
            {
                Advance();
                if (!ParseColumnModification(out ColumnConstraint3 columnEncryptionDataModifications2)) { return false; }
                node.Defaults.Add(columnEncryptionDataModifications2);
            }
        }

        // Items need no separator. The loop ends at the first token whose
        // AlterColumnItemStartTokens entry is zero, so zero items is valid.
        while (true)
        {
            atoken = LookAheadToken;
            if (AlterColumnItemStartTokens[(int)atoken.Id] == 0) { break; }

            if (!ParseAlterColumnItem(out AlterColumnNode2 indexOption))
            {
                return false;
            }
            node.Constraints.Add(indexOption);
        }

        // Token is the last consumed token, so the end offset covers whichever stage ran last.
        atoken = Token;
        node.EndOffset = atoken.EndOffset;
        return true;
    }

    /// <summary>
    /// Classifies one table element from the lookahead, checking in this order: constraint, column
    /// set, PERIOD, then identifier-led forms. For identifier-led forms it reads the name
    /// speculatively to see whether a data type follows, then rewinds so the chosen sub-parser
    /// starts on the name again. Each branch sets a different property and the matching
    /// TableItemType.
    /// </summary>
    private bool ParseTableItem(out WrapperNode3 node)
    {
        var atoken = LookAheadToken;
        node = new WrapperNode3(atoken.TextRange);

        int i9 = 0;
        SimpleName identifier10 = null;

        atoken = LookAheadToken;
        if (TableConstraintStartTokens[(int)atoken.Id] != 0)
        {
            if (!ParseTableConstraint(out AlterTableConstraint constraint1)) return false;
            node.Definition = constraint1;
            node.SetTableItemType(Parser.TSQL.Base.TableItemType.Constraint);
        }
        else if (AheadIsSpecialSuffix())
        {
            if (!ParseColumnSet(out ParenthesizedNode columnSet1)) return false;
            node.Inner = columnSet1;
            node.SetTableItemType(Parser.TSQL.Base.TableItemType.ColumnSet);
        }
        else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Period)
        {
            if (!ParsePeriodForSystemTime(out PairNode10 object1)) return false;
            node.Extra = object1;
            node.SetTableItemType(Parser.TSQL.Base.TableItemType.PeriodForSystemTime);
        }
        else if (AheadIsIdentifier())
        {
            // The offset is saved before the name is read so that the cursor can return to it
            // exactly.
            i9 = Offset;
            if (!ParseIdentifier2(out identifier10)) { return false; }
            // For example, a name followed by a type name gives true and a column definition. A
            // name followed by a non-type token gives false and falls through to the
            // computed-column test.
            var isDataType = AheadIsDataTypeName();
            var isComputed = GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.As;
            // The rewind is needed because each sub-parser reads the column name itself. Without
            // it, the name would be skipped and the type would be taken as the name.
            GoToOffset(i9);
            if (isDataType)
            {
                if (!ParseColumnDefinition(out ClauseListNode2 definition4)) { return false; }
                node.Options = definition4;
                node.SetTableItemType(Parser.TSQL.Base.TableItemType.ColumnDefinition);
            }
            else if (isComputed)
            {
                // A name that is followed by AS is parsed as a computed column and
                // kept in CheckClause.
                if (!ParseComputedColumn(out MultiClauseNode column6)) { return false; }
                node.CheckClause = column6;
                node.SetTableItemType(Parser.TSQL.Base.TableItemType.Computed);
            }
            else if (AheadIsIdentifier())
            {
                if (!ParseAlterColumnStatement(out AlterColumnPrecisionNode definition8)) { return false; }
                node.Reference = definition8;
                node.SetTableItemType(Parser.TSQL.Base.TableItemType.AlterColumn);
            }
            else { return false; }
        }
        else { return false; }

        var token = Token;
        node.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Advance skips the current token before the user name, and token id 243 must follow the name.
    /// At least one item is required, with any more separated by commas.
    /// </summary>
    private bool ParseAlterUserStatement(out BlockStatement5 node)
    {
        node = new BlockStatement5(LookAheadToken.TextRange);

        Advance();
        if (!ParseIdentifier2(out SimpleName identifier1)) return false;
        node.Header = identifier1;

        if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)243)) { return false; }
        if (!ParseAlterUserItem(out AlterUserNode userOption2)) { return false; }
        node.Items.Add(userOption2);
        // Each comma must be followed by a valid item, so a trailing comma fails the whole
        // statement.
        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            if (!ParseAlterUserItem(out AlterUserNode userOption5)) { return false; }
            node.Items.Add(userOption5);
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one user setting by its keyword. Every case requires token id 39 before the value, and
    /// each value goes to its own property. An unknown keyword returns false before consuming.
    /// </summary>
    private bool ParseAlterUserItem(out AlterUserNode node)
    {
        node = new AlterUserNode(LookAheadToken.TextRange);

        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
            case Parser.TSQL.Base.TokenId.Name:
                Advance();
                node.SetUserItemType(Parser.TSQL.Base.AlterUserItemType.Name);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                if (!ParseIdentifier2(out SimpleName identifier1)) { return false; }
                node.Login = identifier1;
                break;
            case Parser.TSQL.Base.TokenId.Default_Schema:
                Advance();
                node.SetUserItemType(Parser.TSQL.Base.AlterUserItemType.DefaultSchema);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }

                // DEFAULT_SCHEMA takes either a name, stored in Password, or NULL. The NULL branch
                // consumes a fixed token and stores nothing, so Password stays unset.
                if (AheadIsIdentifier())
                {
                    if (!ParseIdentifier2(out SimpleName identifier3)) { return false; }
                    node.Password = identifier3;
                }
                else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Null)
                {
                    if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)162)) { return false; }
                }
                else { return false; }
                break;
            case Parser.TSQL.Base.TokenId.Login:
                Advance();
                node.SetUserItemType(Parser.TSQL.Base.AlterUserItemType.Login);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                // LOGIN is parsed as a primary expression, so its value is not limited to a plain
                // identifier.
                if (!ParseQualifiedName(out OperandWrapperNode idPrimary5)) { return false; }
                node.Clause = idPrimary5;
                break;
            case Parser.TSQL.Base.TokenId.Password:
                Advance();
                node.SetUserItemType(Parser.TSQL.Base.AlterUserItemType.Password);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                // The PASSWORD string is kept in Roles. An optional OLD_PASSWORD string after it
                // is kept in Defaults.
                if (!ParseStringLiteral(out QuotedStringLiteral semanticStringLiteral6)) { return false; }
                node.Roles = semanticStringLiteral6;

                if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Old_Password)
                {
                    Advance();
                    if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                    if (!ParseStringLiteral(out QuotedStringLiteral semanticStringLiteral7)) { return false; }
                    node.Defaults = semanticStringLiteral7;
                }
                break;
            case Parser.TSQL.Base.TokenId.Default_Language:
                Advance();
                node.SetUserItemType(Parser.TSQL.Base.AlterUserItemType.DefaultLanguage);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }

                // DEFAULT_LANGUAGE takes NONE, which stores nothing, or a name stored in Name. Any
                // other token fails.
                if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.None)
                { Advance(); }
                else if (AheadIsIdentifier())
                {
                    if (!ParseIdentifier2(out SimpleName identifier9)) { return false; }
                    node.Name = identifier9;
                }
                else { return false; }
                break;
            case Parser.TSQL.Base.TokenId.Allow_Encrypted_Value_Modifications:
                Advance();
                node.SetUserItemType(Parser.TSQL.Base.AlterUserItemType.AllowEncryptedValueModifications);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                // This setting takes an ON/OFF value kept in Options.
                if (!ParseOnOffOption(out OnOffOptionNode absOptionOn10)) { return false; }
                node.Options = absOptionOn10;
                break;
            default:
                return false;
        }

        var token = Token;
        node.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Advance skips the current token, and token id 136 must precede the group name, which is kept
    /// in Condition. The WITH list and the USING part are both optional and are checked in that
    /// order. A USING before WITH leaves the WITH list unparsed.
    /// </summary>
    private bool ParseAlterWorkloadGroupStatement(out IfStatement2 node)
    {
        node = new IfStatement2(LookAheadToken.TextRange);

        Advance();
        if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)136)) { return false; }
        if (!ParseIdentifier2(out SimpleName identifier1)) { return false; }
        node.Condition = identifier1;

        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
        {
            Advance();
            // The WITH list is wrapped by token ids 21 and 5, with at least one item and commas
            // between items.
            if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21)) { return false; }
            if (!ParseAlterWorkloadGroupItem(out AlterWorkloadGroupItemNode workloadGroupOption1)) { return false; }
            node.Branches.Add(workloadGroupOption1);

            while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
            {
                Advance();
                if (!ParseAlterWorkloadGroupItem(out AlterWorkloadGroupItemNode workloadGroupOption2)) { return false; }
                node.Branches.Add(workloadGroupOption2);
            }

            if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5)) { return false; }
        }

        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Using)
        {
            Advance();

            // USING takes a name, kept in Body, or DEFAULT. DEFAULT consumes a fixed token and
            // leaves Body unset, and any other token fails.
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier2(out SimpleName identifier4)) { return false; }
                node.Body = identifier4;
            }
            else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Default)
            {
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)104)) { return false; }
            }
            else { return false; }
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one workload-group setting. Each case requires token id 39 and then a value.
    /// IMPORTANCE takes a level keyword, and every other setting takes an OR-level expression
    /// stored in its own slot, from First through Fifth.
    /// </summary>
    private bool ParseAlterWorkloadGroupItem(out AlterWorkloadGroupItemNode node)
    {
        node = new AlterWorkloadGroupItemNode(LookAheadToken.TextRange);

        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
            case Parser.TSQL.Base.TokenId.Importance:
                Advance();
                node.SetItemType(Parser.TSQL.Base.AlterWorkloadGroupItemType.Importance);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }

                // ImportanceLevelTokens marks the allowed level keywords. The level is consumed,
                // and a token not in the table fails the setting.
                if (ImportanceLevelTokens[(int)LookAheadToken.Id] != 0)
                { Advance(); }
                else
                {
                    return false;
                }
                break;
            case Parser.TSQL.Base.TokenId.Request_Max_Memory_Grant_Percent:
                Advance();
                node.SetItemType(Parser.TSQL.Base.AlterWorkloadGroupItemType.RequestMaxMemoryGrantPercent);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                if (!ParseOrExpression(out SqlExpression boolExpression1)) { return false; }
                node.Fourth = boolExpression1;
                break;
            case Parser.TSQL.Base.TokenId.Request_Max_Cpu_Time_Sec:
                Advance();
                node.SetItemType(Parser.TSQL.Base.AlterWorkloadGroupItemType.RequestMaxCpuTimeSec);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                if (!ParseOrExpression(out SqlExpression boolExpression2)) { return false; }
                node.Third = boolExpression2;
                break;
            case Parser.TSQL.Base.TokenId.Request_Memory_Grant_Timeout_Sec:
                Advance();
                node.SetItemType(Parser.TSQL.Base.AlterWorkloadGroupItemType.RequestMemoryGrantTimeoutSec);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                if (!ParseOrExpression(out SqlExpression boolExpression3)) { return false; }
                node.Fifth = boolExpression3;
                break;
            case Parser.TSQL.Base.TokenId.Max_Dop:
                Advance();
                node.SetItemType(Parser.TSQL.Base.AlterWorkloadGroupItemType.MaxDop);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                if (!ParseOrExpression(out SqlExpression boolExpression4)) { return false; }
                node.Second = boolExpression4;
                break;
            case Parser.TSQL.Base.TokenId.Group_Max_Requests:
                Advance();
                node.SetItemType(Parser.TSQL.Base.AlterWorkloadGroupItemType.GroupMaxRequests);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                if (!ParseOrExpression(out SqlExpression boolExpression5)) { return false; }
                node.First = boolExpression5;
                break;
            default:
                return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The placeholder node is assigned first so that the out parameter is set even when the method
    /// returns false. It fails at end of input or when an operator or punctuation token is ahead.
    /// </summary>
    private bool ParseIdentifier(out SimpleName node)
    {
        node = new SimpleName(LookAheadToken.TextRange);

        if (IsAtEnd) { return false; }

        if (AheadIsOperatorOrPunctuation()) { return false; }

        // ReadNextIdentifier reads the name from this parser and replaces the placeholder, so the
        // node's range comes from the token it actually read.
        node = SimpleName.ReadNextIdentifier(this);
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Advance skips the current token, and then EDGE or NODE is required and recorded as the graph
    /// type. Any other token fails after that one token has been consumed.
    /// </summary>
    private bool ParseGraphType(out GraphTypeNode2 node)
    {
        var atoken = LookAheadToken;
        node = new GraphTypeNode2(atoken.TextRange);

        Advance();

        var kind = GetLookAheadTokenKind();
        if (kind == Parser.TSQL.Base.TokenId.Edge)
        {
            Advance();
            node.SetGraphType(Parser.TSQL.Base.GraphType.Edge);

        }
        else if (kind == Parser.TSQL.Base.TokenId.Node)
        {
            Advance();
            node.SetGraphType(Parser.TSQL.Base.GraphType.Node);
        }
        else { return false; }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one assembly option by its keyword. PERMISSION_SET takes one of three level keywords,
    /// VISIBILITY takes ON/OFF, and UNCHECKED must be followed by token id 595.
    /// </summary>
    private bool ParseAssemblyOption(out AssemblyOptionNode node)
    {
        node = new AssemblyOptionNode(LookAheadToken.TextRange);

        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
            case Parser.TSQL.Base.TokenId.Permission_Set:
                Advance();
                node.SetOptionType(Parser.TSQL.Base.AssemblyOptionType.PermissionSet);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }

                // The level keyword is consumed, and any token other than the three listed fails
                // the option.
                kind = GetLookAheadTokenKind();
                switch (kind)
                {
                    case Parser.TSQL.Base.TokenId.Safe:
                        Advance();
                        break;
                    case Parser.TSQL.Base.TokenId.External_Access:
                        Advance();
                        break;
                    case Parser.TSQL.Base.TokenId.Unsafe:
                        Advance();
                        break;
                    default:
                        return false;
                }
                break;
            case Parser.TSQL.Base.TokenId.Visibility:
                Advance();
                node.SetOptionType(Parser.TSQL.Base.AssemblyOptionType.Visibility);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) return false;
                if (!ParseOnOffOption(out OnOffOptionNode absOptionOn1)) { return false; }
                node.Option = absOptionOn1;
                break;
            // The option type is set only after token id 595 has been consumed.
            case Parser.TSQL.Base.TokenId.Unchecked:
                Advance();
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)595)) { return false; }
                node.SetOptionType(Parser.TSQL.Base.AssemblyOptionType.UncheckedData);
                break;
            default:
                return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one key option by its keyword, each followed by token id 39. ALGORITHM and
    /// CREATION_DISPOSITION accept only the listed keywords. Only PROVIDER_KEY_NAME stores a value,
    /// a string kept in Expression.
    /// </summary>
    private bool ParseKeyOption(out SingleExpressionNode2 node)
    {
        node = new SingleExpressionNode2(LookAheadToken.TextRange);

        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
            case Parser.TSQL.Base.TokenId.Algorithm:
                Advance();
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }

                kind = GetLookAheadTokenKind();
                // Any token other than the five listed sizes fails the option.
                switch (kind)
                {
                    case Parser.TSQL.Base.TokenId.Rsa_4096:
                        Advance();
                        break;
                    case Parser.TSQL.Base.TokenId.Rsa_3072:
                        Advance();
                        break;
                    case Parser.TSQL.Base.TokenId.Rsa_2048:
                        Advance();
                        break;
                    case Parser.TSQL.Base.TokenId.Rsa_1024:
                        Advance();
                        break;
                    case Parser.TSQL.Base.TokenId.Rsa_512:
                        Advance();
                        break;
                    default:
                        return false;
                }
                break;
            case Parser.TSQL.Base.TokenId.Provider_Key_Name:
                Advance();
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                if (!ParseStringLiteral(out QuotedStringLiteral semanticStringLiteral1)) { return false; }
                node.Expression = semanticStringLiteral1;
                break;
            case Parser.TSQL.Base.TokenId.Creation_Disposition:
                Advance();
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                kind = GetLookAheadTokenKind();
                // Only the two listed keywords are accepted, and anything else returns false.
                switch (kind)
                {
                    case Parser.TSQL.Base.TokenId.Create_New:
                        Advance();
                        break;
                    case Parser.TSQL.Base.TokenId.Open_Existing:
                        Advance();
                        break;
                    default:
                        return false;
                }

                break;
            default:
                return false;
        }

        // The end offset covers the option keyword and its value.
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
