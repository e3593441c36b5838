/*
 * Recursive-descent parsing of the clauses that follow ALTER and an object keyword, turning tokens
 * into syntax tree nodes for stoplists, indexes, logins, procedures, queues, resource governor
 * settings, roles, routes and related objects. Every method creates its node with a span starting
 * at the current lookahead token, dispatches on GetLookAheadTokenKind, and consumes tokens with
 * Advance and TryConsumeToken. Each recognised part is stored in a node property. All methods
 * share the token cursor inherited from TSqlSemanticLookahead, so each call continues where the
 * previous one stopped. Each method returns false at the first unexpected token, and returns true
 * only after closing the node's span at Token's end offset.
 */
#nullable disable
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Base;
using TokenId = Parser.TSQL.Base.TokenId;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{

    /// <summary>
    /// Parses a stoplist name and then exactly one ADD or DROP clause. The caller must leave the
    /// lookahead on the keyword before the name, and the first Advance consumes it. Example: s ADD
    /// 'word' LANGUAGE 'English' gives type Add with two literals, and s DROP 'word' ALL LANGUAGE
    /// 'French' gives drop type AllLanguage. Any other token after the name makes the whole parse
    /// fail.
    /// </summary>
    private bool ParseAlterFulltextStoplist(out AlterFulltextStoplistStatement alterStatement)
    {
        // The node is created before Advance, so its span starts at the keyword the caller left in
        // the lookahead, not at the stoplist name.
        alterStatement = new AlterFulltextStoplistStatement(LookAheadToken.TextRange);
        Advance();
        // The stoplist name is a single identifier; a dotted multi-part name is not read here.
        if (!ParseIdentifier(out var stoplistnameResult))
        {
            return false;
        }
        alterStatement.StoplistName = stoplistnameResult;
        // Only ADD and DROP are accepted after the name. A name with nothing after it reaches the
        // default case and returns false rather than succeeding.
        TokenId alterfullcataloganonymousGroup113alterfulltextstoplistnameTokenId = GetLookAheadTokenKind();
        switch (alterfullcataloganonymousGroup113alterfulltextstoplistnameTokenId)
        {
            case TokenId.Add:
                {
                    Advance();
                    alterStatement.SetStoplistType(AlterFulltextStoplistType.Add);
                    // ADD needs a stopword literal, the LANGUAGE keyword and a language literal,
                    // and all three are mandatory. A missing LANGUAGE keyword fails the whole
                    // statement, not just the clause.
                    if (!ParseStringLiteralOperand(out var stopwordResult))
                    {
                        return false;
                    }
                    alterStatement.LanguageOption = stopwordResult;
                    if (!TryConsumeToken(TokenId.Language))
                    {
                        return false;
                    }
                    if (!ParseStringLiteralOperand(out var languageResult))
                    {
                        return false;
                    }
                    alterStatement.TargetOption = languageResult;
                    break;
                }
            case TokenId.Drop:
                {
                    Advance();
                    alterStatement.SetStoplistType(AlterFulltextStoplistType.Drop);
                    // DROP reads the stopword literal first and must then see ALL or LANGUAGE. For
                    // example, DROP 'w' with nothing after it fails in the inner default case.
                    if (!ParseStringLiteralOperand(out var stopwordResult))
                    {
                        return false;
                    }
                    alterStatement.SourceOption = stopwordResult;
                    TokenId alterFulltextStoplistnameTokenId = GetLookAheadTokenKind();
                    switch (alterFulltextStoplistnameTokenId)
                    {
                        case TokenId.All:
                            {
                                Advance();
                                // The drop type is first set to All and changed to AllLanguage
                                // only if LANGUAGE follows. So DROP 'w' ALL on its own ends with
                                // type All and no language literal.
                                alterStatement.SetStoplistDropType(AlterFulltextStoplistDropType.All);
                                if (GetLookAheadTokenKind() != TokenId.Language)
                                {
                                    break;
                                }
                                Advance();
                                alterStatement.SetStoplistDropType(AlterFulltextStoplistDropType.AllLanguage);
                                if (!ParseStringLiteralOperand(out var languageResult))
                                {
                                    return false;
                                }
                                alterStatement.OwnerOption = languageResult;
                                break;
                            }
                        case TokenId.Language:
                            {
                                Advance();
                                alterStatement.SetStoplistDropType(AlterFulltextStoplistDropType.Language);
                                if (!ParseStringLiteralOperand(out var languageResult))
                                {
                                    return false;
                                }
                                alterStatement.OwnerOption = languageResult;
                                break;
                            }

                        default:
                            {
                                return false;
                            }

                    }
                    break;
                }

            default:
                {
                    return false;
                }

        }
        // EndOffset is assigned only on this success path, so a failed parse never reaches this
        // line and this method leaves the out node's end untouched.
        alterStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an index target, then ON with a multi-part object name, then exactly one action:
    /// REBUILD, DISABLE, REORGANIZE, SET, RESUME, PAUSE, ABORT, or else WITH XMLNAMESPACES. The
    /// target is an identifier or ALL; ALL is consumed but records nothing on the node. Each action
    /// fills a different list: rebuild options go to Settings or Options, SET options to
    /// Constraints, resume options to Columns, and namespace literals to Partitions. The action
    /// type is set with SetAlterIndexType so consumers can tell which list is meaningful.
    /// </summary>
    private bool ParseAlterIndex(out AlterIndexStatement alterIndexStatementStatement)
    {
        alterIndexStatementStatement = new AlterIndexStatement(LookAheadToken.TextRange);
        Advance();
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier(out var indexNameResult))
            {
                return false;
            }
            alterIndexStatementStatement.TableName = indexNameResult;
        }
        else if (GetLookAheadTokenKind() == TokenId.All)
        {
            // The lookahead was just confirmed to be ALL, so this consume only advances past it;
            // no name property is assigned for the ALL form.
            if (!TryConsumeToken(TokenId.All))
            {
                return false;
            }
        }
        else
        {
            return false;
        }
        if (!TryConsumeToken(TokenId.On))
        {
            return false;
        }
        // The object after ON may be multi-part, for example schema.table, and is read with
        // ParseMultiPartIdentifier.
        if (!ParseMultiPartIdentifier(out var tableNameResult))
        {
            return false;
        }
        alterIndexStatementStatement.IndexName = tableNameResult;
        // The action table is indexed by the lookahead token's id, and a nonzero entry means the
        // token may start an action. Only then is the action switch entered; otherwise WITH
        // XMLNAMESPACES is the sole alternative.
        if (AlterIndexActionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            TokenId idxTokenId = GetLookAheadTokenKind();
            switch (idxTokenId)
            {
                case TokenId.Rebuild:
                    {
                        Advance();
                        // The type is RebuildPartition whether or not a PARTITION clause follows.
                        // So plain REBUILD and REBUILD PARTITION = n share one type and differ
                        // only in FromPartition.
                        alterIndexStatementStatement.SetAlterIndexType(AlterIndexType.RebuildPartition);
                        if (GetLookAheadTokenKind() == TokenId.Partition)
                        {
                            Advance();
                            if (!TryConsumeToken(TokenId.Equality))
                            {
                                return false;
                            }
                            // PARTITION = takes either an integer literal, kept in FromPartition,
                            // or ALL. ALL is consumed without storing anything, so FromPartition
                            // stays null for it. Any other token, such as a variable, fails.
                            var tempToken = GetLookAheadTokenKind();
                            switch (tempToken)
                            {
                                case TokenId.IntegerLiteral:
                                    {
                                        if (!ParseNameLiteral(out var partitionNumberResult))
                                        {
                                            return false;
                                        }
                                        alterIndexStatementStatement.FromPartition = partitionNumberResult;
                                        break;
                                    }
                                case TokenId.All:
                                    {
                                        Advance();
                                        break;
                                    }

                                default:
                                    {
                                        return false;
                                    }
                            }
                        }
                        // Without WITH the rebuild clause ends here, because its options are
                        // optional.
                        if (GetLookAheadTokenKind() != TokenId.With)
                        {
                            break;
                        }
                        Advance();
                        if (!TryConsumeToken(TokenId.OpenParen))
                        {
                            {
                                return false;
                            }
                        }
                        // FromPartition decides which option grammar applies. With a partition
                        // number, as in PARTITION = 2 WITH (...), each item goes through
                        // TryParseRebuildOption into Settings. Otherwise, including PARTITION =
                        // ALL, items must start with an index option token and go through
                        // ParseRebuildIndexItem into Options.
                        if (alterIndexStatementStatement.FromPartition != null)
                        {
                            if (!TryParseRebuildOption(out var indexOptionResult))
                            {
                                return false;
                            }
                            alterIndexStatementStatement.Settings.Add(indexOptionResult);
                            // Items are comma separated. The loop stops at the first token that is
                            // not a comma, and that token must then be the closing parenthesis.
                            while (GetLookAheadTokenKind() == TokenId.Comma)
                            {
                                Advance();
                                if (!TryParseRebuildOption(out indexOptionResult))
                                {
                                    return false;
                                }
                                alterIndexStatementStatement.Settings.Add(indexOptionResult);
                            }
                        }
                        else if (IndexOptionStartTokens[(int)LookAheadToken.Id] != 0)
                        {
                            if (!ParseRebuildIndexItem(out var indexOptionResult))
                            {
                                return false;
                            }
                            alterIndexStatementStatement.Options.Add(indexOptionResult);
                            while (GetLookAheadTokenKind() == TokenId.Comma)
                            {
                                Advance();
                                if (!ParseRebuildIndexItem(out indexOptionResult))
                                {
                                    return false;
                                }
                                alterIndexStatementStatement.Options.Add(indexOptionResult);
                            }

                        }
                        else
                        {
                            // The list after the opening parenthesis does not start with an index
                            // option token, for example an empty WITH (), so the rebuild fails.
                            return false;
                        }
                        if (!TryConsumeToken(TokenId.CloseParen))
                        {
                            {
                                return false;
                            }
                        }
                        break;
                    }

                case TokenId.Disable:
                    {
                        Advance();
                        alterIndexStatementStatement.SetAlterIndexType(AlterIndexType.Disable);
                        break;
                    }
                case TokenId.Reorganize:
                    {
                        Advance();
                        alterIndexStatementStatement.SetAlterIndexType(AlterIndexType.Reorganize);
                        // Unlike REBUILD, REORGANIZE has no ALL alternative: PARTITION = must be
                        // followed by a numeric literal, which is stored in ToPartition.
                        if (GetLookAheadTokenKind() == TokenId.Partition)
                        {
                            Advance();
                            if (!TryConsumeToken(TokenId.Equality))
                            {
                                return false;
                            }
                            if (!ParseNameLiteral(out var partitionNumberResult))
                            {
                                return false;
                            }
                            alterIndexStatementStatement.ToPartition = partitionNumberResult;
                        }
                        if (GetLookAheadTokenKind() != TokenId.With)
                        {
                            break;
                        }
                        Advance();
                        if (!TryConsumeToken(TokenId.OpenParen))
                        {
                            {
                                return false;
                            }
                        }
                        // The parenthesised list holds exactly one reorganize option and has no
                        // comma loop. A second option therefore makes the closing parenthesis
                        // check fail.
                        if (!ParseReorganizeOption(out var reorganizePartitionOptionListResult))
                        {
                            return false;
                        }
                        alterIndexStatementStatement.Filter = reorganizePartitionOptionListResult;
                        if (!TryConsumeToken(TokenId.CloseParen))
                        {
                            {
                                return false;
                            }
                        }
                        break;
                    }
                case TokenId.Set:
                    {
                        Advance();
                        // SET requires a parenthesised, non-empty, comma-separated list of index
                        // options, collected in Constraints in source order.
                        alterIndexStatementStatement.SetAlterIndexType(AlterIndexType.SetOption);
                        if (!TryConsumeToken(TokenId.OpenParen))
                        {
                            {
                                return false;
                            }
                        }
                        if (!ParseIndexOption(out var indexOptionResult))
                        {
                            return false;
                        }
                        alterIndexStatementStatement.Constraints.Add(indexOptionResult);
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            if (!ParseIndexOption(out indexOptionResult))
                            {
                                return false;
                            }
                            alterIndexStatementStatement.Constraints.Add(indexOptionResult);
                        }
                        if (!TryConsumeToken(TokenId.CloseParen))
                        {
                            {
                                return false;
                            }
                        }
                        break;
                    }
                case TokenId.Resume:
                    {
                        Advance();
                        // RESUME may stand alone or take a parenthesised comma list of resumable
                        // options, which are collected in Columns.
                        alterIndexStatementStatement.SetAlterIndexType(AlterIndexType.Resume);
                        if (GetLookAheadTokenKind() != TokenId.With)
                        {
                            break;
                        }
                        Advance();
                        if (!TryConsumeToken(TokenId.OpenParen))
                        {
                            {
                                return false;
                            }
                        }
                        if (!ParseResumableIndexOption(out var resumableIndexOptionResult))
                        {
                            return false;
                        }
                        alterIndexStatementStatement.Columns.Add(resumableIndexOptionResult);
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            if (!ParseResumableIndexOption(out resumableIndexOptionResult))
                            {
                                return false;
                            }
                            alterIndexStatementStatement.Columns.Add(resumableIndexOptionResult);
                        }
                        if (!TryConsumeToken(TokenId.CloseParen))
                        {
                            {
                                return false;
                            }
                        }
                        break;
                    }
                case TokenId.Pause:
                    {
                        Advance();
                        // PAUSE, ABORT and DISABLE take no further tokens; the action is complete
                        // once its keyword is consumed.
                        alterIndexStatementStatement.SetAlterIndexType(AlterIndexType.Pause);
                        break;
                    }
                case TokenId.Abort:
                    {
                        Advance();
                        alterIndexStatementStatement.SetAlterIndexType(AlterIndexType.Abort);
                        break;
                    }

                // A token marked in AlterIndexActionStartTokens but not handled by any case above
                // ends up here and fails.
                default:
                    {
                        return false;
                    }

            }
        }
        else if (GetLookAheadTokenKind() == TokenId.With)
        {
            // This branch runs only when the lookahead is not an action start token. It requires
            // WITH XMLNAMESPACES followed by a parenthesised, comma-separated list of string
            // literals, collected in Partitions.
            Advance();
            if (!TryConsumeToken(TokenId.Xmlnamespaces))
            {
                return false;
            }
            alterIndexStatementStatement.SetAlterIndexType(AlterIndexType.XmlNamespaces);
            if (!TryConsumeToken(TokenId.OpenParen))
            {
                {
                    return false;
                }
            }
            if (!ParseStringLiteralOperand(out var xmlNamespacesResult))
            {
                return false;
            }
            alterIndexStatementStatement.Partitions.Add(xmlNamespacesResult);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseStringLiteralOperand(out xmlNamespacesResult))
                {
                    return false;
                }
                alterIndexStatementStatement.Partitions.Add(xmlNamespacesResult);
            }
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                {
                    return false;
                }
            }
        }
        else
        {
            // Neither an action nor WITH follows the object name, so the statement is incomplete
            // and the parse fails.
            return false;
        }
        alterIndexStatementStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a login name followed by exactly one of: ENABLE, DISABLE, WITH and an option list,
    /// ADD CREDENTIAL name, or DROP CREDENTIAL name. The WITH form passes each comma-separated
    /// option to ParseAlterLoginSetOption without surrounding parentheses. The returned option
    /// nodes are stored in Options in source order.
    /// </summary>
    private bool ParseAlterLogin(out AlterLoginStatement alterStatement)
    {
        alterStatement = new AlterLoginStatement(LookAheadToken.TextRange);
        Advance();
        if (!ParseIdentifier(out var nameResult))
        {
            return false;
        }
        alterStatement.LoginName = nameResult;
        // A login name with no clause after it reaches the default case and fails.
        TokenId alterloginnameTokenId = GetLookAheadTokenKind();
        switch (alterloginnameTokenId)
        {
            case TokenId.Enable:
                {
                    Advance();
                    alterStatement.SetLoginType(AlterLoginType.Enable);
                    break;
                }
            case TokenId.Disable:
                {
                    Advance();
                    alterStatement.SetLoginType(AlterLoginType.Disable);
                    break;
                }
            case TokenId.With:
                {
                    Advance();
                    alterStatement.SetLoginType(AlterLoginType.WithSetOption);
                    // The WITH list needs at least one option. A trailing comma fails because
                    // ParseAlterLoginSetOption rejects whatever token follows it, unless that
                    // token is itself an option keyword.
                    if (!ParseAlterLoginSetOption(out var optionResult))
                    {
                        return false;
                    }
                    alterStatement.Options.Add(optionResult);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseAlterLoginSetOption(out optionResult))
                        {
                            return false;
                        }
                        alterStatement.Options.Add(optionResult);
                    }
                    break;
                }
            case TokenId.Add:
                {
                    Advance();
                    // CREDENTIAL must follow ADD or DROP directly. The login type is set only
                    // after it is consumed, and the credential name that follows is a single
                    // identifier.
                    if (!TryConsumeToken(TokenId.Credential))
                    {
                        return false;
                    }
                    alterStatement.SetLoginType(AlterLoginType.AddCredential);
                    if (!ParseIdentifier(out var credentialNameResult))
                    {
                        return false;
                    }
                    alterStatement.NewName = credentialNameResult;
                    break;
                }
            case TokenId.Drop:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Credential))
                    {
                        return false;
                    }
                    alterStatement.SetLoginType(AlterLoginType.DropCredential);
                    if (!ParseIdentifier(out var credentialNameResult))
                    {
                        return false;
                    }
                    alterStatement.NewPassword = credentialNameResult;
                    break;
                }

            default:
                {
                    return false;
                }

        }
        alterStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one login option starting at its keyword. Unlike the statement-level methods it does
    /// not skip a leading token, so the caller must leave the lookahead on PASSWORD,
    /// DEFAULT_DATABASE, NAME or another option keyword. Each option is a keyword, an equals sign
    /// and a value whose kind depends on the keyword: an identifier, an ON/OFF setting or a
    /// password literal. NO CREDENTIAL is the only form without an equals sign.
    /// </summary>
    private bool ParseAlterLoginSetOption(out AlterLoginStatement2 alterStatement)
    {
        alterStatement = new AlterLoginStatement2(LookAheadToken.TextRange);
        TokenId alterloginmocanonymousGroup4alterloginoptionoptionTokenId = GetLookAheadTokenKind();
        switch (alterloginmocanonymousGroup4alterloginoptionoptionTokenId)
        {
            case TokenId.Password:
                {
                    Advance();
                    alterStatement.SetOptionType(AlterLoginSetOptionType.Password);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    // A password is either a hexadecimal literal that must be followed by HASHED,
                    // or a plain string literal. Any other token, such as a variable, fails.
                    var tempToken = GetLookAheadTokenKind();
                    switch (tempToken)
                    {
                        case TokenId.HexIntegerLiteral:
                            {
                                if (!ParseLiteral(out NamedNode3 hashedResult))
                                {
                                    return false;
                                }
                                alterStatement.KeyOption = hashedResult;
                                if (!TryConsumeToken(TokenId.Hashed))
                                {
                                    return false;
                                }
                                break;
                            }
                        case TokenId.StringLiteral:
                            {
                                if (!ParseStringLiteralOperand(out var passwordResult))
                                {
                                    return false;
                                }
                                alterStatement.Password = passwordResult;
                                break;
                            }

                        default:
                            {
                                return false;
                            }
                    }
                    // After the password, an optional suffix is read when the lookahead is marked
                    // in PasswordOptionStartTokens. The suffix is either one OLD_PASSWORD =
                    // literal or a run of MUST_CHANGE and UNLOCK keywords, never both in one
                    // option.
                    if (PasswordOptionStartTokens[(int)LookAheadToken.Id] != 0)
                    {
                        if (GetLookAheadTokenKind() == TokenId.Old_Password)
                        {
                            Advance();
                            if (!TryConsumeToken(TokenId.Equality))
                            {
                                return false;
                            }
                            if (!ParseStringLiteralOperand(out var oldPasswordResult))
                            {
                                return false;
                            }
                            alterStatement.Amount = oldPasswordResult;
                        }
                        else
                        {
                            // This switch tests whether the token is MUST_CHANGE or UNLOCK. A
                            // token marked in the start table that is neither of these nor
                            // OLD_PASSWORD fails in the else branch below.
                            TokenId passwordOptionTokenId = GetLookAheadTokenKind();
                            bool passwordOptionResult;
                            switch (passwordOptionTokenId)
                            {
                                case TokenId.Must_Change:
                                case TokenId.Unlock:
                                    passwordOptionResult = true;
                                    break;
                                default:
                                    passwordOptionResult = false;
                                    break;
                            }
                            ;
                            if (passwordOptionResult)
                            {
                                if (!ParsePasswordOption(out var passwordOptionResultInner))
                                {
                                    return false;
                                }
                                alterStatement.Options.Add(passwordOptionResultInner);
                                // Password options repeat without commas: PASSWORD = 'p'
                                // MUST_CHANGE UNLOCK yields two entries in Options. The loop stops
                                // at the first other token and leaves it for the caller, for
                                // example the comma before the next login option.
                                while (true)
                                {
                                    passwordOptionTokenId = GetLookAheadTokenKind();
                                    switch (passwordOptionTokenId)
                                    {
                                        case TokenId.Must_Change:
                                        case TokenId.Unlock:
                                            passwordOptionResult = true;
                                            break;
                                        default:
                                            passwordOptionResult = false;
                                            break;
                                    }
                                    ;
                                    if (!passwordOptionResult)
                                    {
                                        break;
                                    }
                                    if (!ParsePasswordOption(out passwordOptionResultInner))
                                    {
                                        return false;
                                    }
                                    alterStatement.Options.Add(passwordOptionResultInner);
                                }
                            }
                            else
                            {
                                return false;
                            }
                        }
                    }
                    break;
                }

            case TokenId.Default_Database:
                {
                    Advance();
                    alterStatement.SetOptionType(AlterLoginSetOptionType.DefaultDatabase);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseIdentifier(out var setOptionResult))
                    {
                        return false;
                    }
                    alterStatement.OldName = setOptionResult;
                    break;
                }

            case TokenId.Default_Language:
                {
                    Advance();
                    alterStatement.SetOptionType(AlterLoginSetOptionType.DefaultLanguage);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseIdentifier(out var setOptionResult))
                    {
                        return false;
                    }
                    alterStatement.NewName = setOptionResult;
                    break;
                }

            case TokenId.Name:
                {
                    Advance();
                    alterStatement.SetOptionType(AlterLoginSetOptionType.Name);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseIdentifier(out var setOptionResult))
                    {
                        return false;
                    }
                    alterStatement.Credential = setOptionResult;
                    break;
                }

            case TokenId.Check_Policy:
                {
                    Advance();
                    alterStatement.SetOptionType(AlterLoginSetOptionType.CheckPolicy);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseOnOffOption(out var setOptionResult))
                    {
                        return false;
                    }
                    alterStatement.EnableOption = setOptionResult;
                    break;
                }

            case TokenId.Check_Expiration:
                {
                    Advance();
                    alterStatement.SetOptionType(AlterLoginSetOptionType.CheckExpiration);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseOnOffOption(out var setOptionResult))
                    {
                        return false;
                    }
                    alterStatement.DisableOption = setOptionResult;
                    break;
                }

            case TokenId.Credential:
                {
                    Advance();
                    alterStatement.SetOptionType(AlterLoginSetOptionType.Credential);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseIdentifier(out var setOptionResult))
                    {
                        return false;
                    }
                    alterStatement.Certificate = setOptionResult;
                    break;
                }
            // NO must be followed by CREDENTIAL, and the type is set only after that keyword has
            // been consumed.
            case TokenId.No:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Credential))
                    {
                        return false;
                    }
                    alterStatement.SetOptionType(AlterLoginSetOptionType.NoCredential);
                    break;
                }

            default:
                {
                    return false;
                }

        }
        // The span covers only this option, from its keyword through its value, because the node
        // was started at the option keyword.
        alterStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses the rest of a procedure definition in order: the procedure keyword, a multi-part name
    /// with an optional number, optional parameters, WITH options, FOR REPLICATION, then AS and the
    /// body. The body is an atomic block, a BEGIN block, a statement list, or an EXTERNAL NAME
    /// reference. The reference is three dot-separated identifiers stored in First, Second and
    /// Third.
    /// </summary>
    private bool ParseAlterProcedure(out CompoundStatement8 alterStatement)
    {
        alterStatement = new CompoundStatement8(LookAheadToken.TextRange);
        // No Advance comes before this check, so this method consumes the procedure keyword
        // itself. Any token whose entry in ProcedureKeywordTokens is zero fails immediately.
        if (ProcedureKeywordTokens[(int)LookAheadToken.Id] != 0)
        {
            Advance();
        }
        else
        {
            return false;
        }
        if (!ParseMultiPartIdentifier(out var procedureNameResult))
        {
            return false;
        }
        alterStatement.Header = procedureNameResult;
        // A semicolon right after the name introduces a procedure number, as in proc;2, and the
        // number is stored in Condition. A semicolon in this position is therefore never treated
        // as a statement terminator.
        if (GetLookAheadTokenKind() == TokenId.Semicolon)
        {
            Advance();
            if (!ParseNameLiteral(out var procedureNumberResult))
            {
                return false;
            }
            alterStatement.Condition = procedureNumberResult;
        }
        // Parameters start either with a local variable, as a bare comma list, or with an open
        // parenthesis that wraps the same list. Both forms add each parameter to Clauses in order,
        // and the parenthesised form must be closed.
        TokenId parameterTokenId = GetLookAheadTokenKind();
        bool hasParameters;
        switch (parameterTokenId)
        {
            case TokenId.LocalVar:
            case TokenId.OpenParen:
                hasParameters = true;
                break;
            default:
                hasParameters = false;
                break;
        }
        if (hasParameters)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                    {
                        if (!ParseProcedureParameter(out var parameterResult))
                        {
                            return false;
                        }
                        alterStatement.Clauses.Add(parameterResult);
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            if (!ParseProcedureParameter(out parameterResult))
                            {
                                return false;
                            }
                            alterStatement.Clauses.Add(parameterResult);
                        }
                        break;
                    }
                case TokenId.OpenParen:
                    {
                        Advance();
                        if (!ParseProcedureParameter(out var parameterResult))
                        {
                            return false;
                        }
                        alterStatement.Clauses.Add(parameterResult);
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            if (!ParseProcedureParameter(out parameterResult))
                            {
                                return false;
                            }
                            alterStatement.Clauses.Add(parameterResult);
                        }
                        if (!TryConsumeToken(TokenId.CloseParen))
                        {
                            return false;
                        }
                        break;
                    }

                default:
                    {
                        return false;
                    }
            }
        }
        // WITH is not consumed here; ParseProcedureOptions is entered with the lookahead still on
        // it.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            if (!ParseProcedureOptions(out var procedureOptionsResult))
            {
                return false;
            }
            alterStatement.Body = procedureOptionsResult;
        }
        // FOR must be followed by REPLICATION, and the pair sets the checked flag on the node.
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Replication))
            {
                return false;
            }
            alterStatement.SetChecked(true);
        }
        // AS is mandatory before every body form, including EXTERNAL NAME.
        if (!TryConsumeToken(TokenId.As))
        {
            return false;
        }
        // The guard combines the body start table with explicit checks. BEGIN may open a block or
        // start a BEGIN TRAN statement, and a leading semicolon counts as a body only when
        // HasNoTrailingStatement agrees.
        if (ProcedureBodyStartTokens[(int)LookAheadToken.Id] != 0
            || AheadIsTokenSequence(TokenId.Begin, TokenId.Atomic)
            || AheadIsTokenSequence(TokenId.Begin) && !AheadSecondIsAnyOf(new[] { TokenId.Tran, TokenId.Transaction })
            || AheadIsTokenSequence(TokenId.Semicolon) && HasNoTrailingStatement())
        {
            // BEGIN ATOMIC is tested before plain BEGIN. Reversing the order would send atomic
            // blocks to ParseBlockStatement.
            if (AheadIsTokenSequence(TokenId.Begin, TokenId.Atomic))
            {
                if (!ParseAtomicBlock(out var atomicBlockResult))
                {
                    return false;
                }
                alterStatement.Statements.Add(atomicBlockResult);
            }
            else if (AheadIsTokenSequence(TokenId.Begin) && !AheadSecondIsAnyOf(new[] { TokenId.Tran, TokenId.Transaction }))
            {
                // BEGIN followed by TRAN or TRANSACTION is excluded here, so a transaction start
                // falls through to the statement list below.
                if (!ParseBlockStatement(out var blockResult))
                {
                    return false;
                }
                alterStatement.Statements.Add(blockResult);
            }
            else if (StatementStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsTokenSequence(TokenId.Semicolon) && HasNoTrailingStatement())
            {
                // The statement list is added with AddRange, so its statements become direct
                // entries of the procedure's Statements rather than one nested item.
                if (!ParseStatementList(out List<Statement> statementsResult))
                {
                    return false;
                }
                alterStatement.Statements.AddRange(statementsResult);
            }
            else if (GetLookAheadTokenKind() == TokenId.External)
            {
                // EXTERNAL NAME needs exactly three identifiers joined by dots; for example, a.b.c
                // gives First a, Second b and Third c. A two-part name fails at the second Dot
                // check.
                Advance();
                if (!TryConsumeToken(TokenId.Name))
                {
                    return false;
                }
                if (!ParseIdentifier(out var assemblyNameResult))
                {
                    return false;
                }
                alterStatement.First = assemblyNameResult;
                if (!TryConsumeToken(TokenId.Dot))
                {
                    return false;
                }
                if (!ParseIdentifier(out var classNameResult))
                {
                    return false;
                }
                alterStatement.Second = classNameResult;
                if (!TryConsumeToken(TokenId.Dot))
                {
                    return false;
                }
                if (!ParseIdentifier(out var methodNameResult))
                {
                    return false;
                }
                alterStatement.Third = methodNameResult;
            }
            else
            {
                return false;
            }
        }
        alterStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a queue name followed by either WITH and a comma-separated list of settings,
    /// collected in QueueOptions, or a single action, stored in Target. The type is set to Settings
    /// or Action to tell the two shapes apart. WITH is tested first, so a WITH token is never
    /// passed to ParseQueueAction.
    /// </summary>
    private bool ParseAlterQueue(out AlterQueueStatement alterStatement)
    {
        alterStatement = new AlterQueueStatement(LookAheadToken.TextRange);
        Advance();
        if (!ParseIdentifier(out var nameResult))
        {
            return false;
        }
        alterStatement.QueueName = nameResult;
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            // Settings follow WITH directly, without parentheses, and at least one is required.
            alterStatement.SetAlterQueueType(AlterQueueType.Settings);
            if (!ParseQueueSettings(out var settingsResult))
            {
                return false;
            }
            alterStatement.QueueOptions.Add(settingsResult);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseQueueSettings(out settingsResult))
                {
                    return false;
                }
                alterStatement.QueueOptions.Add(settingsResult);
            }
        }
        else if (QueueActionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            // ParseQueueAction is entered only when QueueActionStartTokens marks the lookahead,
            // and exactly one action is read.
            if (!ParseQueueAction(out var actionResult))
            {
                return false;
            }
            alterStatement.Target = actionResult;
            alterStatement.SetAlterQueueType(AlterQueueType.Action);
        }
        else
        {
            return false;
        }
        alterStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses resource governor clauses: DISABLE, RECONFIGURE, RESET STATISTICS, or a parenthesised
    /// WITH clause holding exactly one setting. CLASSIFIER_FUNCTION takes a multi-part function
    /// name or NULL. MAX_OUTSTANDING_IO_PER_VOLUME takes an expression stored in Classifier.
    /// </summary>
    private bool ParseAlterResourceGovernor(out AlterResourceGovernorStatement alterStatement)
    {
        alterStatement = new AlterResourceGovernorStatement(LookAheadToken.TextRange);
        Advance();
        TokenId alterresourcenameTokenId = GetLookAheadTokenKind();
        switch (alterresourcenameTokenId)
        {
            case TokenId.Disable:
                {
                    Advance();
                    alterStatement.SetResourceGovernorType(AlterResourceGovernorType.Disable);
                    break;
                }
            case TokenId.Reconfigure:
                {
                    Advance();
                    alterStatement.SetResourceGovernorType(AlterResourceGovernorType.Reconfigure);
                    break;
                }
            case TokenId.Reset:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Statistics))
                    {
                        return false;
                    }
                    alterStatement.SetResourceGovernorType(AlterResourceGovernorType.ResetStatistics);
                    break;
                }
            case TokenId.With:
                {
                    // WITH requires an opening parenthesis before the setting keyword; the
                    // matching closing parenthesis is checked after the setting switch.
                    Advance();
                    if (!TryConsumeToken(TokenId.OpenParen))
                    {
                        return false;
                    }
                    TokenId nameTokenId = GetLookAheadTokenKind();
                    switch (nameTokenId)
                    {
                        case TokenId.Classifier_Function:
                            {
                                Advance();
                                alterStatement.SetResourceGovernorType(AlterResourceGovernorType.WithClassifierFunction);
                                if (!TryConsumeToken(TokenId.Equality))
                                {
                                    return false;
                                }
                                // A name is accepted if its token starts a schema object name or
                                // is an identifier; NULL is checked only afterwards. For
                                // CLASSIFIER_FUNCTION = NULL the Name property is not assigned
                                // here, which is how the two forms differ on the node.
                                if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
                                {
                                    if (!ParseMultiPartIdentifier(out var classifierFunctionNameResult))
                                    {
                                        return false;
                                    }
                                    alterStatement.Name = classifierFunctionNameResult;
                                }
                                else if (GetLookAheadTokenKind() == TokenId.Null)
                                {
                                    // The lookahead was just checked to be NULL, so this consume
                                    // only moves past it.
                                    if (!TryConsumeToken(TokenId.Null))
                                    {
                                        {
                                            return false;
                                        }
                                    }
                                }
                                else
                                {
                                    return false;
                                }
                                break;
                            }

                        case TokenId.Max_Outstanding_Io_Per_Volume:
                            {
                                Advance();
                                alterStatement.SetResourceGovernorType(AlterResourceGovernorType.WithMaxOutstandingIoPerVolume);
                                if (!TryConsumeToken(TokenId.Equality))
                                {
                                    return false;
                                }
                                // The value is parsed as a full OR-level expression, so an
                                // expression such as 2 * 50 is accepted, not just a literal.
                                if (!ParseOrExpression(out var setMaxOutstandingIoPerVolumeResult))
                                {
                                    return false;
                                }
                                alterStatement.Classifier = setMaxOutstandingIoPerVolumeResult;
                                break;
                            }

                        default:
                            {
                                return false;
                            }

                    }
                    // Only one setting is allowed inside the parentheses, so a comma after it
                    // makes this check fail.
                    if (!TryConsumeToken(TokenId.CloseParen))
                    {
                        {
                            return false;
                        }
                    }
                    break;
                }

            default:
                {
                    return false;
                }

        }
        alterStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an identifier or DEFAULT, then an optional WITH followed by a parenthesised,
    /// comma-separated list that ParseResourcePoolParameter reads into Items. DEFAULT is consumed
    /// without storing anything, so Header is assigned only for a named target.
    /// </summary>
    private bool ParseAlterFulltextCatalog(out ValueListStatement alterStatement)
    {
        alterStatement = new ValueListStatement(LookAheadToken.TextRange);
        Advance();
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier(out var resourcePoolResult))
            {
                return false;
            }
            alterStatement.Header = resourcePoolResult;
        }
        else if (GetLookAheadTokenKind() == TokenId.Default)
        {
            // DEFAULT was already seen in the lookahead, so this consume just moves past it.
            if (!TryConsumeToken(TokenId.Default))
            {
                {
                    return false;
                }
            }
        }
        else
        {
            return false;
        }
        // WITH is optional. When present, its list must hold at least one parameter and be closed
        // by a parenthesis.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.OpenParen))
            {
                {
                    return false;
                }
            }
            if (!ParseResourcePoolParameter(out var alterResourcePoolParamsResult))
            {
                return false;
            }
            alterStatement.Items.Add(alterResourcePoolParamsResult);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseResourcePoolParameter(out alterResourcePoolParamsResult))
                {
                    return false;
                }
                alterStatement.Items.Add(alterResourcePoolParamsResult);
            }
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                {
                    return false;
                }
            }
        }
        alterStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a role name followed by exactly one of: ADD MEMBER name, DROP MEMBER name, or WITH
    /// NAME = new name. Each form writes its identifier to a different part property and sets the
    /// matching role type. On success only one of SecondPart, ThirdPart and FourthPart is assigned
    /// by this method.
    /// </summary>
    private bool ParseAlterRole(out AlterRoleStatement alterStatement)
    {
        alterStatement = new AlterRoleStatement(LookAheadToken.TextRange);
        Advance();
        if (!ParseIdentifier(out var roleNameResult))
        {
            return false;
        }
        alterStatement.FirstPart = roleNameResult;
        TokenId alterrolenameTokenId = GetLookAheadTokenKind();
        switch (alterrolenameTokenId)
        {
            case TokenId.Add:
                {
                    Advance();
                    alterStatement.SetRoleType(AlterRoleType.AddMember);
                    // The type is set before MEMBER is checked, so the out node already carries
                    // AddMember when this check fails.
                    if (!TryConsumeToken(TokenId.Member))
                    {
                        return false;
                    }
                    if (!ParseIdentifier(out var addRoleMemberNameResult))
                    {
                        return false;
                    }
                    alterStatement.SecondPart = addRoleMemberNameResult;
                    break;
                }

            case TokenId.Drop:
                {
                    Advance();
                    alterStatement.SetRoleType(AlterRoleType.DropMember);
                    if (!TryConsumeToken(TokenId.Member))
                    {
                        return false;
                    }
                    if (!ParseIdentifier(out var dropRoleMemberNameResult))
                    {
                        return false;
                    }
                    alterStatement.ThirdPart = dropRoleMemberNameResult;
                    break;
                }

            case TokenId.With:
                {
                    Advance();
                    // WITH must be followed by NAME and an equals sign; no other WITH setting is
                    // recognised for a role.
                    if (!TryConsumeToken(TokenId.Name))
                    {
                        return false;
                    }
                    alterStatement.SetRoleType(AlterRoleType.WithName);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseIdentifier(out var newRoleNameResult))
                    {
                        return false;
                    }
                    alterStatement.FourthPart = newRoleNameResult;
                    break;
                }

            default:
                {
                    return false;
                }

        }
        alterStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a route name, a mandatory WITH and a non-empty, comma-separated list of options, each
    /// read by ParseRouteOption and collected in IndexItems in source order. No parentheses
    /// surround the list. Duplicate options are kept as separate entries, because each item is
    /// added without checking earlier ones.
    /// </summary>
    private bool ParseAlterRoute(out AlterIndexStatement3 alterStatement)
    {
        alterStatement = new AlterIndexStatement3(LookAheadToken.TextRange);
        Advance();
        if (!ParseIdentifier(out var routeNameResult))
        {
            return false;
        }
        alterStatement.IndexName = routeNameResult;
        // WITH is required, so a route name on its own fails.
        if (!TryConsumeToken(TokenId.With))
        {
            return false;
        }
        if (!ParseRouteOption(out var routeOptionResult))
        {
            return false;
        }
        alterStatement.IndexItems.Add(routeOptionResult);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseRouteOption(out routeOptionResult))
            {
                return false;
            }
            alterStatement.IndexItems.Add(routeOptionResult);
        }
        alterStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one route option of the form keyword = value, starting on the option keyword itself.
    /// SERVICE_NAME, BROKER_INSTANCE, ADDRESS and MIRROR_ADDRESS take string literals. LIFETIME
    /// takes an OR-level expression, so LIFETIME = 60 * 60 is accepted. Each option sets its item
    /// type and fills one property, and an unknown keyword fails.
    /// </summary>
    private bool ParseRouteOption(out AlterRouteNode alterStatement)
    {
        alterStatement = new AlterRouteNode(LookAheadToken.TextRange);
        TokenId alterroutenameTokenId = GetLookAheadTokenKind();
        switch (alterroutenameTokenId)
        {
            case TokenId.Service_Name:
                {
                    Advance();
                    alterStatement.SetItemType(AlterRouteItemType.ServiceName);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseStringLiteralOperand(out var serviceNameResult))
                    {
                        return false;
                    }
                    alterStatement.Status = serviceNameResult;
                    break;
                }

            case TokenId.Broker_Instance:
                {
                    Advance();
                    alterStatement.SetItemType(AlterRouteItemType.BrokerInstance);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseStringLiteralOperand(out var brokerInstanceResult))
                    {
                        return false;
                    }
                    alterStatement.Port = brokerInstanceResult;
                    break;
                }

            case TokenId.Lifetime:
                {
                    Advance();
                    alterStatement.SetItemType(AlterRouteItemType.Lifetime);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseOrExpression(out var lifetimeResult))
                    {
                        return false;
                    }
                    alterStatement.RouteName = lifetimeResult;
                    break;
                }

            case TokenId.Address:
                {
                    Advance();
                    alterStatement.SetItemType(AlterRouteItemType.Address);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseStringLiteralOperand(out var addressResult))
                    {
                        return false;
                    }
                    alterStatement.Address = addressResult;
                    break;
                }

            case TokenId.Mirror_Address:
                {
                    Advance();
                    alterStatement.SetItemType(AlterRouteItemType.MirrorAddress);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseStringLiteralOperand(out var mirrorAddressResult))
                    {
                        return false;
                    }
                    alterStatement.Priority = mirrorAddressResult;
                    break;
                }

            default:
                {
                    return false;
                }

        }
        alterStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one search property setting starting on its keyword, with no preceding Advance.
    /// PROPERTY_SET_GUID and PROPERTY_DESCRIPTION take string literals, and PROPERTY_INT_ID takes a
    /// numeric literal. Each call reads exactly one setting, so its node holds a single typed
    /// value.
    /// </summary>
    private bool ParseAlterSearchPropertyList(out SearchPropertyAlter alterStatement)
    {
        alterStatement = new SearchPropertyAlter(LookAheadToken.TextRange);
        TokenId alterPropertyWithTokenId = GetLookAheadTokenKind();
        switch (alterPropertyWithTokenId)
        {
            case TokenId.Property_Set_Guid:
                {
                    Advance();
                    alterStatement.SetAlterType(AlterSearchPropertyListAddItemType.SetGuid);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseStringLiteralOperand(out var propertyGuidResult))
                    {
                        return false;
                    }
                    alterStatement.Target = propertyGuidResult;
                    break;
                }

            case TokenId.Property_Int_Id:
                {
                    Advance();
                    alterStatement.SetAlterType(AlterSearchPropertyListAddItemType.IntId);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    // The id is read with ParseNameLiteral rather than an expression parser, so
                    // an expression or variable here is not taken as the value.
                    if (!ParseNameLiteral(out var propertyIntResult))
                    {
                        return false;
                    }
                    alterStatement.Property = propertyIntResult;
                    break;
                }

            case TokenId.Property_Description:
                {
                    Advance();
                    alterStatement.SetAlterType(AlterSearchPropertyListAddItemType.Description);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseStringLiteralOperand(out var propertyDescriptionResult))
                    {
                        return false;
                    }
                    alterStatement.Option = propertyDescriptionResult;
                    break;
                }

            default:
                {
                    return false;
                }

        }
        alterStatement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a multi-part object name followed by one or more items that ParseSequenceOption reads
    /// into Constraints. The items are not separated by commas. The loop continues while the
    /// lookahead's entry in SequenceOptionStartTokens is nonzero.
    /// </summary>
    private bool ParseAlterXmlSchemaCollection(out ConstraintListStatement alterStatement)
    {
        alterStatement = new ConstraintListStatement(LookAheadToken.TextRange);
        Advance();
        if (!ParseMultiPartIdentifier(out var objectNameResult))
        {
            return false;
        }
        alterStatement.Table = objectNameResult;
        // The first item is mandatory, so a bare name fails.
        if (!ParseSequenceOption(out var securityPredicateActionsResult))
        {
            return false;
        }
        alterStatement.Constraints.Add(securityPredicateActionsResult);
        // The list ends at the first token not marked in the start table; that token is left
        // unconsumed and ends the list without an error.
        while (SequenceOptionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseSequenceOption(out securityPredicateActionsResult))
            {
                return false;
            }
            alterStatement.Constraints.Add(securityPredicateActionsResult);
        }
        alterStatement.EndOffset = Token.EndOffset;
        return true;
    }
}
