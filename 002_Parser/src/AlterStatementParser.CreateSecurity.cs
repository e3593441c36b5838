/*
 * Parses several SQL Server DDL constructs by recursive descent over one shared token stream, each
 * method filling a single syntax node. Each method starts its node at the lookahead token's text
 * range and consumes tokens with Advance or TryConsumeToken. It returns false as soon as a
 * required token or sub-part is missing, and on success sets EndOffset from the last consumed
 * token. Many methods call Advance first without checking, so callers must already stand on the
 * right keyword. Lookup tables indexed by token id (StatisticsOptionStartTokens,
 * SymmetricKeyOptionTokens, TableConstraintStartTokens and others) decide which
 * tokens may start a list item or branch. On failure the out node is still assigned, only partly
 * filled.
 */
using Parser.Base;
using Parser.TSQL.Base;

/// <summary>Statement parser: CREATE SERVER AUDIT, CREATE STATISTICS, CREATE SYMMETRIC KEY, CREATE SYNONYM, table items, CREATE USER, cursors and storage options.</summary>
internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    #region CREATE SERVER AUDIT

    /// <summary>Parse: CREATE SERVER AUDIT name TO FILE(...) | TO APPLICATION_LOG | TO SECURITY_LOG | TO URL | TO EXTERNAL_MONITOR [WITH(...)] [WHERE ...]</summary>
    private bool ParseCreateServerAuditStatement(out CreateServerAuditStatement item)
    {
        // No leading keyword is consumed here, so the node's range starts at the audit name and
        // the caller must already have read the words before it.
        item = new CreateServerAuditStatement(this.LookAheadToken.TextRange);
        if (!ParseIdentifier2(out var auditName)) return false;
        item.Name = auditName;
        // TO is mandatory; the switch below then picks exactly one target, and any token other
        // than the five listed makes the whole statement fail.
        if (!TryConsumeToken(TokenId.To)) return false;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.File:
                {
                    Advance();
                    item.SetAuditType(CreateServerAuditType.ToFile);
                    // FILE needs a parenthesized list with at least one option: one is parsed
                    // before the loop and each comma must be followed by another, so "FILE ()" or
                    // a trailing comma fails.
                    if (!TryConsumeToken(TokenId.OpenParen)) return false;
                    if (!ParseAlterServerAuditFileOption(out var opt)) return false;
                    item.Filters.Add(opt);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseAlterServerAuditFileOption(out var opt2)) return false;
                        item.Filters.Add(opt2);
                    }
                    if (!TryConsumeToken(TokenId.CloseParen)) return false;
                    break;
                }
            // The application-log, security-log, URL and external-monitor targets take no argument
            // in this method; only the target kind is recorded.
            case TokenId.Application_Log:
                Advance();
                item.SetAuditType(CreateServerAuditType.ToApplicationLog);
                break;
            case TokenId.Security_Log:
                Advance();
                item.SetAuditType(CreateServerAuditType.ToSecurityLog);
                break;
            case TokenId.Url:
                Advance();
                item.SetAuditType(CreateServerAuditType.ToUrl);
                break;
            case TokenId.External_Monitor:
                Advance();
                item.SetAuditType(CreateServerAuditType.ExternalMonitor);
                break;
            default:
                return false;
        }
        // WITH is optional, but once seen it must be followed by a non-empty, comma-separated,
        // parenthesized option list, built the same way as the FILE list.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.OpenParen)) return false;
            if (!ParseAuditOption(out var opt)) return false;
            item.Options.Add(opt);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseAuditOption(out var opt2)) return false;
                item.Options.Add(opt2);
            }
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            // The WHERE keyword is consumed here before the predicate, which is read with
            // ParseOrExpression and kept as Target.
            Advance();
            if (!ParseOrExpression(out var whereExpr)) return false;
            item.Target = whereExpr;
        }
        // Token is the last consumed token, so EndOffset marks the end of whichever optional
        // clause came last, for example the closing parenthesis of WITH (...) when no WHERE
        // follows.
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion

    #region PARENTHESIZED NAME

    /// <summary>Parse: keyword ( name )</summary>
    private bool ParseParenthesizedNameClause(out SingleChildNode3 item)
    {
        item = new SingleChildNode3(this.LookAheadToken.TextRange);
        // The leading keyword is consumed unchecked, so the caller must have confirmed it; exactly
        // one name is allowed inside the parentheses and it is stored as Operand.
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseIdentifier2(out var name)) return false;
        item.Operand = name;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion

    #region NAME WITH AUTHORIZATION

    /// <summary>Parse: keyword name [AUTHORIZATION owner]</summary>
    private bool ParseCreateServerRole(out PairedExpressionNode item)
    {
        item = new PairedExpressionNode(this.LookAheadToken.TextRange);
        // The leading keyword is consumed unchecked; the name goes to LeftExpression, and
        // RightExpression stays unset unless AUTHORIZATION follows, in which case an owner name
        // becomes required.
        Advance();
        if (!ParseIdentifier2(out var name)) return false;
        item.LeftExpression = name;
        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            if (!ParseIdentifier2(out var owner)) return false;
            item.RightExpression = owner;
        }
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion

    #region CREATE STATISTICS

    /// <summary>Parse: CREATE STATISTICS name ON [schema.]table (columns) [WHERE predicate] [WITH options]</summary>
    private bool ParseCreateStatisticsStatement(out TableDefinitionStatement2 item)
    {
        item = new TableDefinitionStatement2(this.LookAheadToken.TextRange);
        // Skips the token that introduced the statement without checking it.
        Advance();
        // The statistics name may be an ordinary identifier or a TempVar token read with
        // ParseIdentifier3; any other token fails before ON is checked.
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier2(out var stats_name)) return false;
            item.TableName = stats_name;
        }
        else if (GetLookAheadTokenKind() == TokenId.TempVar)
        {
            if (!ParseIdentifier3(out var tempName)) return false;
            item.TableName = tempName;
        }
        else
            return false;
        if (!TryConsumeToken(TokenId.On)) return false;
        if (!ParseMultiPartIdentifier(out var objectName)) return false;
        item.TableOptions = objectName;
        // The column list must hold at least one name; after each comma another name is required,
        // so a trailing comma fails.
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseIdentifier2(out var col)) return false;
        item.Columns.Add(col);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseIdentifier2(out var col2)) return false;
            item.Columns.Add(col2);
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            // ParseWhereClause is called with WHERE still the lookahead token, unlike the audit
            // parser above, which consumes WHERE itself before reading its predicate.
            if (!ParseWhereClause(out var wherePred)) return false;
            item.TableComment = wherePred;
        }
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            // After WITH one option read by ParseStatisticsOption is required; more are read while StatisticsOptionStartTokens has a
            // nonzero entry for the lookahead token's id. The comma between options is optional,
            // so both "WITH a, b" and "WITH a b" pass, but once a comma is consumed another option
            // must follow.
            if (!ParseStatisticsOption(out StatisticsNode opt)) return false;
            item.Indexes.Add(opt);
            while (StatisticsOptionStartTokens[(int)LookAheadToken.Id] != 0)
            {
                if (GetLookAheadTokenKind() == TokenId.Comma)
                    Advance();
                if (!ParseStatisticsOption(out StatisticsNode opt2)) return false;
                item.Indexes.Add(opt2);
            }
        }
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion

    #region CREATE SYMMETRIC KEY

    /// <summary>Parse: CREATE SYMMETRIC KEY name [AUTHORIZATION owner] [FROM PROVIDER name] WITH [options [, ...]] [ENCRYPTION BY mechanism [, ...]]</summary>
    private bool ParseCreateSymmetricKeyStatement(out CaseStatement item)
    {
        item = new CaseStatement(this.LookAheadToken.TextRange);
        Advance();
        // The token before KEY was skipped unchecked by Advance; KEY itself is required.
        if (!TryConsumeToken(TokenId.Key)) return false;
        // As in CREATE STATISTICS, the key name may be an identifier or a TempVar token; anything
        // else fails.
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier2(out var keyName)) return false;
            item.Subject = keyName;
        }
        else if (GetLookAheadTokenKind() == TokenId.TempVar)
        {
            if (!ParseIdentifier3(out var tempName)) return false;
            item.Subject = tempName;
        }
        else
            return false;
        // AUTHORIZATION owner (kept in ElseResult) and FROM PROVIDER name (kept in Tail) are both
        // optional, but each is tested once, so they are accepted only in this order.
        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            if (!ParseIdentifier2(out var owner)) return false;
            item.ElseResult = owner;
        }
        if (GetLookAheadTokenKind() == TokenId.From)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Provider)) return false;
            if (!ParseIdentifier2(out var provider)) return false;
            item.Tail = provider;
        }
        // WITH is required; options are parsed only when SymmetricKeyOptionTokens has a nonzero entry for the token
        // after it, otherwise the method ends right after WITH.
        if (!TryConsumeToken(TokenId.With)) return false;
        if (SymmetricKeyOptionTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseSymmetricKeyOption(out var option)) return false;
            item.WhenClauses.Add(option);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseSymmetricKeyOption(out var option2)) return false;
                item.WhenClauses.Add(option2);
            }
            // ENCRYPTION BY is looked for only inside this branch, after the key options; it needs
            // at least one mechanism read by rxi, with more after commas, all added to Branches.
            if (GetLookAheadTokenKind() == TokenId.Encryption)
            {
                Advance();
                if (!TryConsumeToken(TokenId.By)) return false;
                if (!ParseEncryptingMechanism(out EncryptionMechanismNode mechanism)) return false;
                item.Branches.Add(mechanism);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseEncryptingMechanism(out EncryptionMechanismNode mechanism2)) return false;
                    item.Branches.Add(mechanism2);
                }
            }
        }
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion

    #region CREATE SYNONYM

    /// <summary>Parse: CREATE SYNONYM name FOR target</summary>
    private bool ParseCreateSynonymStatement(out CreateSynonymStatement item)
    {
        item = new CreateSynonymStatement(this.LookAheadToken.TextRange);
        Advance();
        // Both the synonym and its target are read with ParseMultiPartIdentifier, so dotted names
        // are accepted on either side of FOR.
        if (!ParseMultiPartIdentifier(out var name)) return false;
        item.SynonymName = name;
        if (!TryConsumeToken(TokenId.For)) return false;
        if (!ParseMultiPartIdentifier(out var forName)) return false;
        item.TargetName = forName;
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion

    #region CREATE TABLE ITEM

    /// <summary>Determines and parses the next item in a table definition: index, constraint, column set, period, or column.</summary>
    private bool ParseTableItem(out ColumnDefinitionNode4 item)
    {
        item = new ColumnDefinitionNode4(this.LookAheadToken.TextRange);
        // The tests run in a fixed order and the first match wins: INDEX, a token with a nonzero
        // TableConstraintStartTokens entry, AheadIsSpecialSuffix, PERIOD, and the plain identifier test last, so a token
        // passing an earlier test never reaches the column-definition branch.
        if (GetLookAheadTokenKind() == TokenId.Index)
        {
            if (!ParseTableIndexDefinition(out TableIndexDefinition idx)) return false;
            // Each branch stores its child in a different property and tags the node with
            // SetItemType; consumers must read the item type to know which property holds the
            // child, since the others stay unset.
            item.Name = idx;
            item.SetItemType(TableItemType.Index);
        }
        else if (TableConstraintStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseTableConstraint(out OptionedNode cst)) return false;
            item.Options = cst;
            item.SetItemType(TableItemType.Constraint);
        }
        else if (AheadIsSpecialSuffix())
        {
            if (!ParseColumnSet(out ParenthesizedNode columnSet)) return false;
            item.NameNode = columnSet;
            item.SetItemType(TableItemType.ColumnSet);
        }
        else if (GetLookAheadTokenKind() == TokenId.Period)
        {
            if (!ParsePeriodForSystemTime(out PairNode10 period)) return false;
            item.DefaultNode = period;
            item.SetItemType(TableItemType.PeriodForSystemTime);
        }
        else if (AheadIsIdentifier())
        {
            if (!ParseColumnDefinition(out ColumnDefinitionNode2 col)) return false;
            item.DefaultValue = col;
            item.SetItemType(TableItemType.ColumnDefinition);
        }
        else
            return false;
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion

    #region CREATE TABLE ITEM FULL

    /// <summary>Parse a table item that is either an index or a constraint.</summary>
    private bool ParseTableItemFull(out ColumnDefinitionNode4 item)
    {
        // Accepts only the index and constraint branches of ParseTableItem, using the same
        // properties and item types; a column, column set or period fails here.
        item = new ColumnDefinitionNode4(this.LookAheadToken.TextRange);
        if (GetLookAheadTokenKind() == TokenId.Index)
        {
            if (!ParseTableIndexDefinition(out TableIndexDefinition idx)) return false;
            item.Name = idx;
            item.SetItemType(TableItemType.Index);
        }
        else if (TableConstraintStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseTableConstraint(out OptionedNode cst)) return false;
            item.Options = cst;
            item.SetItemType(TableItemType.Constraint);
        }
        else
            return false;
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion

    #region CREATE USER

    /// <summary>Parse: CREATE USER name [FOR|FROM {CERTIFICATE|ASYMMETRIC KEY|LOGIN} name | FOR|FROM EXTERNAL PROVIDER | WITHOUT LOGIN | principal [FOR|FROM LOGIN name]] [WITH option [, ...]]</summary>
    private bool ParseCreateUserStatement(out CreateUserTypeStatement item)
    {
        item = new CreateUserTypeStatement(this.LookAheadToken.TextRange);
        // Skips the introducing keyword unchecked; the user name that follows is always required.
        Advance();
        if (!ParseIdentifier2(out var tr_name)) return false;
        item.Name = tr_name;
        // The whole source clause is optional: when UserSourceKindSet has no nonzero entry for the lookahead
        // and no identifier follows, parsing goes straight to WITH without SetUserTypeKind being
        // called. If UserSourceKindSet accepts a token that matches none of the branches below, the statement
        // fails.
        if (UserSourceKindSet[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            var id = GetLookAheadTokenKind();
            if (id is TokenId.For or TokenId.From)
            {
                // FOR or FROM must also have a nonzero ForOrFromSet entry, otherwise the statement fails.
                if (ForOrFromSet[(int)LookAheadToken.Id] != 0)
                    Advance();
                else
                    return false;
                // When UserSourceKindSet accepts the token, the switch must find CERTIFICATE, ASYMMETRIC KEY or
                // LOGIN, and any other token UserSourceKindSet accepts fails; the name that follows is stored
                // in DefaultValue.
                if (UserSourceKindSet[(int)LookAheadToken.Id] != 0)
                {
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Certificate:
                            Advance();
                            item.SetUserTypeKind(CreateUserType.FromCertificate);
                            break;
                        case TokenId.Asymmetric:
                            Advance();
                            if (!TryConsumeToken(TokenId.Key)) return false;
                            item.SetUserTypeKind(CreateUserType.FromAsymmetricKey);
                            break;
                        case TokenId.Login:
                            Advance();
                            item.SetUserTypeKind(CreateUserType.FromLogin);
                            break;
                        default:
                            return false;
                    }
                    if (!ParseIdentifier2(out var user)) return false;
                    item.DefaultValue = user;
                }
                else if (GetLookAheadTokenKind() == TokenId.External)
                {
                    // EXTERNAL PROVIDER takes no name; both words are required.
                    Advance();
                    if (!TryConsumeToken(TokenId.Provider)) return false;
                    item.SetUserTypeKind(CreateUserType.FromExternalProvider);
                }
                else
                    return false;
            }
            else if (GetLookAheadTokenKind() == TokenId.Without)
            {
                Advance();
                if (!TryConsumeToken(TokenId.Login)) return false;
                item.SetUserTypeKind(CreateUserType.WithoutLogin);
            }
            else if (AheadIsIdentifier())
            {
                // An identifier right after the user name is kept in CheckValue and may be
                // followed by FOR or FROM LOGIN and a login name kept in Extra. For "u p FROM
                // LOGIN l", provided FROM passes ForOrFromSet, CheckValue holds p and Extra holds l.
                if (!ParseIdentifier2(out var wp2)) return false;
                item.CheckValue = wp2;
                item.SetUserTypeKind(CreateUserType.WindowsPrincipal);
                id = GetLookAheadTokenKind();
                if (id is TokenId.For or TokenId.From)
                {
                    if (ForOrFromSet[(int)LookAheadToken.Id] != 0)
                        Advance();
                    else
                        return false;
                    if (!TryConsumeToken(TokenId.Login)) return false;
                    if (!ParseIdentifier2(out var wl)) return false;
                    item.Extra = wl;
                }
            }
            else
                return false;
        }
        // WITH is optional; its options are a non-empty comma-separated list without parentheses,
        // each read by ParseUserOption into Members.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!ParseUserOption(out var option)) return false;
            item.Members.Add(option);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseUserOption(out var option2)) return false;
                item.Members.Add(option2);
            }
        }
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion

    #region CREATE USER OPTION

    /// <summary>Parse a user option: DEFAULT_SCHEMA, DEFAULT_LANGUAGE, SID, ALLOW_ENCRYPTED_VALUE_MODIFICATIONS, or PASSWORD.</summary>
    private bool ParseUserOption(out CreateUserNode item)
    {
        item = new CreateUserNode(this.LookAheadToken.TextRange);
        // Every option is its keyword, an equals sign and a value. The option type is set before
        // the equals sign is checked, so a node from a failed parse may already carry its type;
        // any other leading token fails.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Default_Schema:
                Advance();
                item.SetCreateUserOptionType(CreateUserOptionType.DefaultSchema);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseIdentifier2(out var schemaName)) return false;
                item.Principal = schemaName;
                break;
            case TokenId.Default_Language:
                Advance();
                item.SetCreateUserOptionType(CreateUserOptionType.DefaultLanguage);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                // The language value may be the LCID keyword, NONE, or any identifier;
                // SetLanguageType records which, and only the identifier case stores a child node.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Lcid:
                        Advance();
                        item.SetLanguageType(LanguageType.Lcid);
                        break;
                    case TokenId.None:
                        Advance();
                        item.SetLanguageType(LanguageType.None);
                        break;
                    default:
                        if (!AheadIsIdentifier()) return false;
                        if (!ParseIdentifier2(out var newName)) return false;
                        item.Password = newName;
                        item.SetLanguageType(LanguageType.Name);
                        break;
                }
                break;
            case TokenId.Sid:
                Advance();
                item.SetCreateUserOptionType(CreateUserOptionType.Sid);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                // The ParseStringLiteral overload is picked by the out variable's type: the SID
                // value is read as a NamedNode3 and the PASSWORD value below as a
                // QuotedStringLiteral.
                if (!ParseStringLiteral(out NamedNode3 sid)) return false;
                item.DefaultLanguage = sid;
                break;
            case TokenId.Allow_Encrypted_Value_Modifications:
                Advance();
                item.SetCreateUserOptionType(CreateUserOptionType.AllowEncryptedValueModifications);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                // The value is read by ParseOnOffOption and kept in Options.
                if (!ParseOnOffOption(out var onoff)) return false;
                item.Options = onoff;
                break;
            case TokenId.Password:
                Advance();
                item.SetCreateUserOptionType(CreateUserOptionType.Password);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringLiteral(out QuotedStringLiteral passVal)) return false;
                item.Role = passVal;
                break;
            default:
                return false;
        }
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion

    #region COLUMN REFERENCE LIST

    /// <summary>Parse: keyword ( column [, column ...] )</summary>
    private bool ParseColumnReferenceList(out ColumnList3 item)
    {
        item = new ColumnList3(this.LookAheadToken.TextRange);
        // Skips the keyword unchecked; the parentheses are required and the list holds at least
        // one column read by roi, with each comma demanding another column.
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseColumnReference(out ColumnReference column)) return false;
        item.Names.Add(column);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseColumnReference(out ColumnReference column2)) return false;
            item.Names.Add(column2);
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion

    #region DECLARE CURSOR

    /// <summary>Parse: [INSENSITIVE] [SCROLL] CURSOR [options] FOR select [FOR READ ONLY | FOR UPDATE [OF column [, ...]]]</summary>
    private bool ParseDeclareCursorStatement(out StatementBlock6 item)
    {
        item = new StatementBlock6(this.LookAheadToken.TextRange);
        // Starts as null, so when no WITH precedes the query, the select body's WithClause is
        // explicitly set to null at the assignment below.
        ListNode withClause = null;
        // INSENSITIVE and SCROLL are each optional before CURSOR, are checked once, and are
        // accepted only in this order.
        if (GetLookAheadTokenKind() == TokenId.Insensitive)
        {
            Advance();
            item.SetLocal(true);
        }
        if (GetLookAheadTokenKind() == TokenId.Scroll)
        {
            Advance();
            item.SetGlobal(false);
        }
        if (!TryConsumeToken(TokenId.Cursor)) return false;
        // The type is set to Default before the option loop, so it stays Default when no type
        // keyword appears; options may repeat, and a later one overwrites an earlier one through
        // the same setter.
        item.SetCursorType(CursorType.Default);
        item.SetUpdateMode(CursorUpdateMode.Unknown);
        // The loop runs while CursorOptionSet has a nonzero entry for the lookahead token's id; a token CursorOptionSet
        // accepts that the switch does not list fails the whole statement.
        while (CursorOptionSet[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Local:
                    Advance();
                    item.SetInsensitive(true);
                    break;
                case TokenId.Global:
                    Advance();
                    break;
                case TokenId.Static:
                    Advance();
                    item.SetCursorType(CursorType.Static);
                    break;
                case TokenId.Scroll:
                    Advance();
                    item.SetGlobal(false);
                    break;
                case TokenId.Dynamic:
                    Advance();
                    item.SetCursorType(CursorType.Dynamic);
                    break;
                case TokenId.Forward_Only:
                    Advance();
                    item.SetGlobal(true);
                    break;
                case TokenId.Keyset:
                    Advance();
                    item.SetCursorType(CursorType.Keyset);
                    break;
                case TokenId.Fast_Forward:
                    Advance();
                    item.SetCursorType(CursorType.FastForward);
                    break;
                case TokenId.Read_Only:
                    Advance();
                    item.SetUpdateMode(CursorUpdateMode.ReadOnly);
                    break;
                case TokenId.Scroll_Locks:
                    Advance();
                    item.SetUpdateMode(CursorUpdateMode.ScrollLocks);
                    break;
                case TokenId.Optimistic:
                    Advance();
                    item.SetUpdateMode(CursorUpdateMode.Optimistic);
                    break;
                case TokenId.Type_Warning:
                    Advance();
                    item.SetForwardOnly(true);
                    break;
                default:
                    return false;
            }
        }
        if (!TryConsumeToken(TokenId.For)) return false;
        // The && short-circuits, so ParseWithXmlNamespacesClause runs only when WITH is the
        // lookahead token, and its failure fails the statement.
        if (GetLookAheadTokenKind() == TokenId.With && !ParseWithXmlNamespacesClause(out withClause)) return false;
        if (!ParseSelectStatementBody(out var select)) return false;
        item.Name = select;
        // The clause read before the query is attached to the select node only after the body has
        // been parsed, since the node does not exist until then.
        item.Name.WithClause = withClause;
        // A second FOR after the query must be followed by READ ONLY (both words) or UPDATE; any
        // other token fails.
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            Advance();
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Read:
                    Advance();
                    if (!TryConsumeToken(TokenId.Only)) return false;
                    item.SetReadOnly(true);
                    break;
                case TokenId.Update:
                    Advance();
                    item.SetScrollable(true);
                    if (GetLookAheadTokenKind() == TokenId.Of)
                    {
                        // OF requires at least one column read by ParseVariable, with more after
                        // commas, all added to Items.
                        Advance();
                        if (!ParseVariable(out var col)) return false;
                        item.Items.Add(col);
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            if (!ParseVariable(out var col2)) return false;
                            item.Items.Add(col2);
                        }
                    }
                    break;
                default:
                    return false;
            }
        }
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion

    #region FILESTREAM OPTION

    /// <summary>Parse a FILESTREAM option: DIRECTORY_NAME = 'name' | NON_TRANSACTED_ACCESS = OFF | READ_ONLY | FULL</summary>
    private bool ParseCreateDatabaseFileGroupOption(out FilestreamOptionNode item)
    {
        item = new FilestreamOptionNode(this.LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            // DIRECTORY_NAME takes a quoted string after the equals sign, stored as OptionValue.
            case TokenId.Directory_Name:
                Advance();
                item.SetOptionType(DatabaseFilestreamOptionType.DirectoryName);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringLiteral(out QuotedStringLiteral dirName)) return false;
                item.OptionValue = dirName;
                break;
            case TokenId.Non_Transacted_Access:
                Advance();
                item.SetOptionType(DatabaseFilestreamOptionType.NonTransactedAccess);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                // After the equals sign only OFF, READ_ONLY or FULL is accepted and consumed; any
                // other token fails.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Off:
                    case TokenId.Read_Only:
                    case TokenId.Full:
                        Advance();
                        break;
                    default:
                        return false;
                }
                break;
            default:
                return false;
        }
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion

    #region CERTIFICATE / WINDOWS

    /// <summary>Parse: CERTIFICATE name | WINDOWS [keyword]</summary>
    private bool ParseCertificateOrWindowsOption(out WrapperNode9 item)
    {
        item = new WrapperNode9(this.LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            // CERTIFICATE requires a name, kept in Inner.
            case TokenId.Certificate:
                Advance();
                if (!ParseIdentifier2(out var certificate)) return false;
                item.Inner = certificate;
                break;
            case TokenId.Windows:
                Advance();
                // After WINDOWS one more token is consumed only when WindowsOptionTokens has a nonzero entry for
                // it; otherwise nothing further is read and the option still succeeds.
                if (WindowsOptionTokens[(int)LookAheadToken.Id] != 0)
                    Advance();
                break;
            default:
                return false;
        }
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion

    #region DATA RETENTION OPTION

    /// <summary>Parse a data retention option: FILTER_COLUMN = column | RETENTION_PERIOD = INFINITE | number DAY[S]/WEEK[S]/MONTH[S]/YEAR[S]</summary>
    private bool ParseDataRetentionOption(out TemporalPeriodNode item)
    {
        item = new TemporalPeriodNode(this.LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            // FILTER_COLUMN takes an equals sign and a column name, stored as StartNode.
            case TokenId.Filter_Column:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseIdentifier2(out var column)) return false;
                item.StartNode = column;
                break;
            case TokenId.Retention_Period:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                // The retention value is either INFINITE or an integer literal followed by a unit;
                // any other token fails.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Infinite:
                        Advance();
                        break;
                    case TokenId.IntegerLiteral:
                        // The integer literal is read with ParseKeyword and kept as EndNode, and a
                        // unit is then required. For "RETENTION_PERIOD = 6 MONTHS", EndNode holds
                        // the 6 and the unit becomes Months; "= 6" with no unit fails at the
                        // default case.
                        if (!ParseKeyword(out var littInt)) return false;
                        item.EndNode = littInt;
                        // Singular and plural spellings map to distinct PeriodUnit values, so the
                        // node records the form that was written.
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.Day:
                                Advance();
                                item.SetPeriodUnit(PeriodUnit.Day);
                                break;
                            case TokenId.Days:
                                Advance();
                                item.SetPeriodUnit(PeriodUnit.Days);
                                break;
                            case TokenId.Week:
                                Advance();
                                item.SetPeriodUnit(PeriodUnit.Week);
                                break;
                            case TokenId.Weeks:
                                Advance();
                                item.SetPeriodUnit(PeriodUnit.Weeks);
                                break;
                            case TokenId.Month:
                                Advance();
                                item.SetPeriodUnit(PeriodUnit.Month);
                                break;
                            case TokenId.Months:
                                Advance();
                                item.SetPeriodUnit(PeriodUnit.Months);
                                break;
                            case TokenId.Year:
                                Advance();
                                item.SetPeriodUnit(PeriodUnit.Year);
                                break;
                            case TokenId.Years:
                                Advance();
                                item.SetPeriodUnit(PeriodUnit.Years);
                                break;
                            default:
                                return false;
                        }
                        break;
                    default:
                        return false;
                }
                break;
            default:
                return false;
        }
        item.EndOffset = this.Token.EndOffset;
        return true;
    }

    #endregion
}
