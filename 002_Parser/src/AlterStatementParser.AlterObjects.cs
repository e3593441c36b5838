/*
 * Turns the tokens of several T-SQL ALTER statements into syntax-tree nodes by recursive descent
 * over one shared token cursor. Each parser builds its node from the current lookahead token's
 * range, consumes tokens with Advance and TryConsumeToken, and fills fields as each clause is
 * recognised. It returns false at the first token that does not fit, leaving the cursor where it
 * stopped and the node only partly filled. Branches are chosen by peeking with
 * GetLookAheadTokenKind, or by lookup arrays indexed by the token id where a nonzero entry admits
 * the token. Clause parsers such as ParseAlterLoginSetOption and ParseAlterRouteItem are called in
 * comma loops by their statement parsers, and every success ends by setting EndOffset from Token,
 * so each node spans from its first token to the last one consumed.
 */
using Parser.Base;
using Parser.TSQL.Base;
using System.Collections.Generic;

using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    #region alterFulltextStoplist

    /// <summary>
    /// Reads the stoplist name and then exactly one ADD or DROP clause; any other token after the
    /// name fails.
    /// </summary>
    private bool ParseAlterFulltextStoplist(out AlterFulltextStoplistStatement a)
    {
        TokenId tk;
        Token st = LookAheadToken;
        // The out node is assigned before any check, so it exists even when false is returned, but
        // its EndOffset is set only on success.
        a = new(st.TextRange);
        // The current lookahead token is consumed without being checked, so the caller must
        // already have matched it.
        Advance();

        SimpleName id;

        if (!ParseIdentifier2(out id))
            return false;

        a.StoplistName = id;

        tk = GetLookAheadTokenKind();

        switch (tk)
        {
            case TokenId.Add:
                Advance();

                // The ADD form is string, LANGUAGE, string. For example, ADD 'foo' LANGUAGE
                // 'English' puts 'foo' in LanguageOption and 'English' in TargetOption.
                a.SetStoplistType(AlterFulltextStoplistType.Add);

                QuotedStringLiteral sw;

                if (!ParseStringLiteral(out sw))
                    return false;

                a.LanguageOption = sw;

                // LANGUAGE is mandatory after the added string, and the language itself must be a
                // quoted string, since only ParseStringLiteral is tried.
                if (!TryConsumeToken(TokenId.Language))
                    return false;

                QuotedStringLiteral lg;

                if (!ParseStringLiteral(out lg))
                    return false;

                a.TargetOption = lg;
                break;

            case TokenId.Drop:
                Advance();

                // DROP always needs a string first, followed by ALL or LANGUAGE. For example, DROP
                // 'foo' LANGUAGE 'English' yields drop type Language, with 'foo' in SourceOption
                // and 'English' in OwnerOption.
                a.SetStoplistType(AlterFulltextStoplistType.Drop);

                QuotedStringLiteral sw1;

                if (!ParseStringLiteral(out sw1))
                    return false;

                a.SourceOption = sw1;

                tk = GetLookAheadTokenKind();

                switch (tk)
                {
                    case TokenId.All:
                        Advance();

                        // The drop type is set to All first and is upgraded to AllLanguage only
                        // when LANGUAGE follows. So DROP 'x' ALL ends as All, with OwnerOption
                        // left null.
                        a.SetStoplistDropType(AlterFulltextStoplistDropType.All);

                        if (GetLookAheadTokenKind() == TokenId.Language)
                        {
                            Advance();

                            a.SetStoplistDropType(AlterFulltextStoplistDropType.AllLanguage);

                            QuotedStringLiteral lg1;

                            if (!ParseStringLiteral(out lg1))
                                return false;

                            a.OwnerOption = lg1;
                        }
                        break;

                    case TokenId.Language:
                        Advance();

                        a.SetStoplistDropType(AlterFulltextStoplistDropType.Language);

                        QuotedStringLiteral lg2;

                        if (!ParseStringLiteral(out lg2))
                            return false;

                        a.OwnerOption = lg2;
                        break;

                    // A dropped string followed by neither ALL nor LANGUAGE fails here, after the
                    // string has already been consumed.
                    default:
                        return false;
                }

                break;

            default:
                return false;
        }

        // Token is read only after every clause has been consumed, so the node's range closes at
        // the last token of the stoplist clause.
        a.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region alterIndex

    /// <summary>
    /// Parse SQL statements alter index
    /// </summary>
    private bool ParseAlterIndex(out AlterIndexStatement a)
    {
        TokenId tk;
        Token st = LookAheadToken;
        a = new(st.TextRange);
        Advance();

        SimpleName id;

        // The target before ON is either a name or ALL. A name fills TableName; ALL is only
        // consumed and leaves TableName null; anything else fails. The multi-part name after ON
        // fills IndexName.
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier2(out id))
                return false;

            a.TableName = id;
        }
        else if (GetLookAheadTokenKind() == TokenId.All)
        {
            if (!TryConsumeToken(TokenId.All))
                return false;
        }
        else
            return false;

        if (!TryConsumeToken(TokenId.On))
            return false;

        FullyQualifiedNameNode son;

        if (!ParseMultiPartIdentifier(out son))
            return false;

        a.IndexName = son;

        tk = GetLookAheadTokenKind();

        // AlterIndexActionTokens decides the route: a marked lookahead goes to the action switch,
        // and any other token goes to the WITH XMLNAMESPACES form. The switch still fails on any
        // marked token its cases do not list.
        if (AlterIndexActionTokens[(int)LookAheadToken.Id] != 0)
        {
            switch (tk)
            {
                case TokenId.Rebuild:
                    Advance();

                    // The type is RebuildPartition for every REBUILD, whether or not a PARTITION
                    // clause follows.
                    a.SetAlterIndexType(AlterIndexType.RebuildPartition);

                    if (GetLookAheadTokenKind() == TokenId.Partition)
                    {
                        Advance();

                        if (!TryConsumeToken(TokenId.Equality))
                            return false;

                        // PARTITION = n stores n in FromPartition. PARTITION = ALL is consumed and
                        // leaves FromPartition null, so it looks the same as a REBUILD with no
                        // PARTITION clause.
                        tk = GetLookAheadTokenKind();
                        switch (tk)
                        {
                            case TokenId.IntegerLiteral:
                                NumericLiteral il;
                                if (!ParseKeyword(out il))
                                    return false;

                                a.FromPartition = il;
                                break;

                            case TokenId.All:
                                Advance();
                                break;

                            default:
                                return false;
                        }
                    }

                    if (GetLookAheadTokenKind() == TokenId.With)
                    {
                        Advance();

                        if (!TryConsumeToken(TokenId.OpenParen))
                            return false;

                        // The option parser is chosen by whether a partition number was stored.
                        // REBUILD PARTITION = 3 WITH (a, b) sends each item through
                        // ParseRebuildPartitionOption into Settings. Plain REBUILD WITH (...) or
                        // PARTITION = ALL WITH (...) sends the items through
                        // ParseRelationalIndexOption into Options.
                        if (a.FromPartition != null)
                        {
                            PartitionRebuildOptions io;

                            if (!ParseRebuildPartitionOption(out io))
                                return false;

                            a.Settings.Add(io);

                            while (GetLookAheadTokenKind() == TokenId.Comma)
                            {
                                Advance();

                                PartitionRebuildOptions io1;

                                if (!ParseRebuildPartitionOption(out io1))
                                    return false;

                                a.Settings.Add(io1);
                            }
                        }
                        else
                        {
                            // In the relational path, the first option must start with a token
                            // marked in RelationalIndexOptionTokens, so an empty WITH () fails
                            // here. Items after later commas are not gated by the table, only by
                            // ParseRelationalIndexOption.
                            if (RelationalIndexOptionTokens[(int)LookAheadToken.Id] != 0)
                            {
                                RebuildIndexStatement ro;

                                if (!ParseRelationalIndexOption(out ro))
                                    return false;

                                a.Options.Add(ro);

                                while (GetLookAheadTokenKind() == TokenId.Comma)
                                {
                                    Advance();

                                    RebuildIndexStatement ro1;

                                    if (!ParseRelationalIndexOption(out ro1))
                                        return false;

                                    a.Options.Add(ro1);
                                }
                            }
                            else
                                return false;
                        }

                        // Both option paths share this closing parenthesis, so a list with a
                        // trailing comma fails inside the option parser before reaching it.
                        if (!TryConsumeToken(TokenId.CloseParen))
                            return false;
                    }
                    break;

                case TokenId.Disable:
                    Advance();

                    a.SetAlterIndexType(AlterIndexType.Disable);
                    break;

                case TokenId.Reorganize:
                    {
                        Advance();

                        a.SetAlterIndexType(AlterIndexType.Reorganize);

                        // REORGANIZE takes an optional PARTITION = n, stored in ToPartition. No
                        // token-kind test precedes ParseKeyword here, so what counts as the number
                        // rests entirely on ParseKeyword.
                        if (GetLookAheadTokenKind() == TokenId.Partition)
                        {
                            Advance();

                            if (!TryConsumeToken(TokenId.Equality))
                                return false;

                            NumericLiteral pn;

                            if (!ParseKeyword(out pn))
                                return false;

                            a.ToPartition = pn;
                        }

                        if (GetLookAheadTokenKind() == TokenId.With)
                        {
                            Advance();

                            if (!TryConsumeToken(TokenId.OpenParen))
                                return false;

                            // Only one reorganize option fits between the parentheses, because
                            // there is no comma loop. WITH (a, b) therefore fails at the closing
                            // parenthesis.
                            ReorganizeIndexOptionNode ol;

                            if (!ParseReorganizeOption(out ol))
                                return false;

                            a.Filter = ol;

                            if (!TryConsumeToken(TokenId.CloseParen))
                                return false;
                        }

                        break;
                    }
                case TokenId.Set:
                    Advance();

                    a.SetAlterIndexType(AlterIndexType.SetOption);

                    // SET needs parentheses around at least one option; the options are
                    // comma-separated and kept in Constraints in source order.
                    if (!TryConsumeToken(TokenId.OpenParen))
                        return false;

                    SetIndexOptionsNode eio;

                    if (!ParseIndexOption(out eio))
                        return false;

                    a.Constraints.Add(eio);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        SetIndexOptionsNode eio1;

                        if (!ParseIndexOption(out eio1))
                            return false;

                        a.Constraints.Add(eio1);
                    }

                    if (!TryConsumeToken(TokenId.CloseParen))
                        return false;
                    break;

                case TokenId.Resume:
                    {
                        Advance();

                        a.SetAlterIndexType(AlterIndexType.Resume);

                        // RESUME options are optional, but once WITH appears at least one
                        // resumable option must follow. All of them are collected in Columns.
                        if (GetLookAheadTokenKind() == TokenId.With)
                        {
                            Advance();

                            if (!TryConsumeToken(TokenId.OpenParen))
                                return false;

                            ResumableIndexOptionNode rio;

                            if (!ResumableIndexOption(out rio))
                                return false;

                            a.Columns.Add(rio);

                            while (GetLookAheadTokenKind() == TokenId.Comma)
                            {
                                Advance();

                                ResumableIndexOptionNode rio1;

                                if (!ResumableIndexOption(out rio1))
                                    return false;

                                a.Columns.Add(rio1);
                            }

                            if (!TryConsumeToken(TokenId.CloseParen))
                                return false;
                        }
                        break;
                    }
                // PAUSE and ABORT take nothing further, so the statement ends right after the
                // keyword.
                case TokenId.Pause:
                    Advance();

                    a.SetAlterIndexType(AlterIndexType.Pause);
                    break;

                case TokenId.Abort:
                    Advance();

                    a.SetAlterIndexType(AlterIndexType.Abort);
                    break;

                default:
                    return false;
            }
        }
        else
        {
            // Without an action keyword, the only accepted tail is WITH XMLNAMESPACES followed by
            // one or more comma-separated string literals in parentheses, kept in Partitions in
            // order. Any other token fails.
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                if (GetLookAheadTokenKind() == TokenId.With)
                {
                    Advance();

                    if (!TryConsumeToken(TokenId.Xmlnamespaces))
                        return false;

                    a.SetAlterIndexType(AlterIndexType.XmlNamespaces);

                    if (!TryConsumeToken(TokenId.OpenParen))
                        return false;

                    QuotedStringLiteral xl;

                    if (!ParseStringLiteral(out xl))
                        return false;

                    a.Partitions.Add(xl);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        QuotedStringLiteral xl1;

                        if (!ParseStringLiteral(out xl1))
                            return false;

                        a.Partitions.Add(xl1);
                    }

                    if (!TryConsumeToken(TokenId.CloseParen))
                        return false;
                }
            }
            else
                return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region alterLogin

    /// <summary>
    /// Reads the login name and then exactly one of ENABLE, DISABLE, WITH set options, ADD
    /// CREDENTIAL or DROP CREDENTIAL.
    /// </summary>
    private bool ParseAlterLogin(out AlterLoginStatement a)
    {
        TokenId tk;
        Token st = LookAheadToken;
        a = new(st.TextRange);
        Advance();

        SimpleName id1;

        if (!ParseIdentifier2(out id1))
            return false;

        a.LoginName = id1;
        tk = GetLookAheadTokenKind();

        switch (tk)
        {
            case TokenId.Enable:
                Advance();

                a.SetLoginType(AlterLoginType.Enable);
                break;

            case TokenId.Disable:
                Advance();

                a.SetLoginType(AlterLoginType.Disable);
                break;

            // WITH takes one or more set options separated by commas. Password suffix options
            // inside a set option are written without commas, so each comma here always starts a
            // new set option.
            case TokenId.With:
                Advance();

                a.SetLoginType(AlterLoginType.WithSetOption);

                AlterLoginStatement2 als;

                if (!ParseAlterLoginSetOption(out als))
                    return false;

                a.Options.Add(als);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    AlterLoginStatement2 als1;

                    if (!ParseAlterLoginSetOption(out als1))
                        return false;

                    a.Options.Add(als1);
                }
                break;

            // ADD CREDENTIAL keeps the credential name in NewName and DROP CREDENTIAL keeps it in
            // NewPassword, so a consumer must pick the field by the login type.
            case TokenId.Add:
                Advance();

                if (!TryConsumeToken(TokenId.Credential))
                    return false;

                a.SetLoginType(AlterLoginType.AddCredential);

                SimpleName id;

                if (!ParseIdentifier2(out id))
                    return false;

                a.NewName = id;
                break;

            case TokenId.Drop:
                Advance();

                if (!TryConsumeToken(TokenId.Credential))
                    return false;

                a.SetLoginType(AlterLoginType.DropCredential);

                SimpleName id1a;

                if (!ParseIdentifier2(out id1a))
                    return false;

                a.NewPassword = id1a;
                break;

            default:
                return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one set option, starting at its keyword. Unlike the statement parsers, it consumes
    /// nothing before the switch, so an unknown keyword fails with the cursor unmoved.
    /// </summary>
    private bool ParseAlterLoginSetOption(out AlterLoginStatement2 a)
    {
        a = new(LookAheadToken.TextRange);
        TokenId tk = GetLookAheadTokenKind();
        switch (tk)
        {
            case TokenId.Password:
                Advance();

                a.SetOptionType(AlterLoginSetOptionType.Password);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                tk = GetLookAheadTokenKind();

                switch (tk)
                {
                    // A hex literal password is read through the NamedNode3 form of
                    // ParseStringLiteral into KeyOption and must be followed by HASHED. A quoted
                    // string goes to Password and takes no HASHED. Any other token after PASSWORD
                    // = fails.
                    case TokenId.HexIntegerLiteral:

                        NamedNode3 bl;

                        if (!ParseStringLiteral(out bl))
                            return false;

                        a.KeyOption = bl;

                        if (!TryConsumeToken(TokenId.Hashed))
                            return false;

                        break;

                    case TokenId.StringLiteral:

                        QuotedStringLiteral sl;
                        if (!ParseStringLiteral(out sl))
                            return false;

                        a.Password = sl;
                        break;

                    default:
                        return false;
                }

                // After either password form, a suffix may follow when PasswordSuffixTokens marks
                // the lookahead. It is either OLD_PASSWORD = 'string', stored in Amount, or a run
                // of MUST_CHANGE and UNLOCK options. A marked token that is neither of these
                // fails.
                if (PasswordSuffixTokens[(int)LookAheadToken.Id] != 0)
                {
                    if (GetLookAheadTokenKind() == TokenId.Old_Password)
                    {
                        Advance();
                        if (!TryConsumeToken(TokenId.Equality))
                            return false;

                        QuotedStringLiteral op;

                        if (!ParseStringLiteral(out op))
                            return false;

                        a.Amount = op;
                    }
                    else
                    {
                        tk = GetLookAheadTokenKind();
                        if (tk == TokenId.Must_Change ||
                            tk == TokenId.Unlock)
                        {
                            PasswordOptionNode po;

                            if (!ParsePasswordOption(out po))
                                return false;

                            a.Options.Add(po);

                            tk = GetLookAheadTokenKind();

                            // The run has no separators: PASSWORD = 'p' MUST_CHANGE UNLOCK yields
                            // two entries in Options. The loop relies on ParsePasswordOption
                            // consuming its token each time, and it stops at the first other
                            // token, such as the comma before the next set option.
                            while (tk == TokenId.Must_Change ||
                                tk == TokenId.Unlock)
                            {
                                PasswordOptionNode po1;

                                if (!ParsePasswordOption(out po1))
                                    return false;

                                a.Options.Add(po1);

                                tk = GetLookAheadTokenKind();
                            }
                        }
                        else
                            return false;
                    }
                }
                break;

            // Each option written as keyword = name stores its identifier in its own field.
            // DEFAULT_DATABASE uses OldName, DEFAULT_LANGUAGE uses NewName, NAME uses Credential,
            // and CREDENTIAL uses Certificate.
            case TokenId.Default_Database:
                Advance();

                a.SetOptionType(AlterLoginSetOptionType.DefaultDatabase);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                SimpleName dd;

                if (!ParseIdentifier2(out dd))
                    return false;

                a.OldName = dd;
                break;

            case TokenId.Default_Language:
                Advance();

                a.SetOptionType(AlterLoginSetOptionType.DefaultLanguage);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                SimpleName dl;

                if (!ParseIdentifier2(out dl))
                    return false;

                a.NewName = dl;
                break;

            case TokenId.Name:
                Advance();
                a.SetOptionType(AlterLoginSetOptionType.Name);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                SimpleName na;

                if (!ParseIdentifier2(out na))
                    return false;

                a.Credential = na;
                break;

            // The ON/OFF value of CHECK_POLICY goes to EnableOption and that of CHECK_EXPIRATION
            // goes to DisableOption. The option type, not the field, tells which setting was
            // written.
            case TokenId.Check_Policy:
                Advance();

                a.SetOptionType(AlterLoginSetOptionType.CheckPolicy);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                OnOffOptionNode on;

                if (!ParseOnOffOption(out on))
                    return false;

                a.EnableOption = on;
                break;

            case TokenId.Check_Expiration:

                Advance();

                a.SetOptionType(AlterLoginSetOptionType.CheckExpiration);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                OnOffOptionNode ox;

                if (!ParseOnOffOption(out ox))
                    return false;

                a.DisableOption = ox;
                break;

            case TokenId.Credential:
                Advance();

                a.SetOptionType(AlterLoginSetOptionType.Credential);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                SimpleName cr;

                if (!ParseIdentifier2(out cr))
                    return false;

                a.Certificate = cr;
                break;

            // NO must be followed by CREDENTIAL; the option carries no value, and only its type
            // records it.
            case TokenId.No:
                Advance();

                if (!TryConsumeToken(TokenId.Credential))
                    return false;

                a.SetOptionType(AlterLoginSetOptionType.NoCredential);
                break;

            default:
                return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region alterProcedure

    /// <summary>
    /// Reads the procedure name, an optional number, parameters, options and FOR REPLICATION, then
    /// a required AS, then the body, in that fixed order. A clause written out of order fails at
    /// AS.
    /// </summary>
    private bool ParseAlterProcedure(out CompoundStatement8 a)
    {
        TokenId tk;
        Token st = LookAheadToken;
        a = new(st.TextRange);

        // Unlike the other parsers, this one checks the leading keyword: only a token marked in
        // ProcedureKeywordTokens is consumed, and anything else fails at once.
        if (ProcedureKeywordTokens[(int)LookAheadToken.Id] != 0)
            Advance();
        else
            return false;

        FullyQualifiedNameNode pas;

        if (!ParseMultiPartIdentifier(out pas))
            return false;

        a.Header = pas;

        // A semicolon right after the name is read as the start of a procedure number, as in
        // name;2, parsed by ParseKeyword and kept in Condition. Such a semicolon is therefore
        // never taken as a terminator here, and a number must follow it.
        if (GetLookAheadTokenKind() == TokenId.Semicolon)
        {
            Advance();

            NumericLiteral bl;

            if (!ParseKeyword(out bl))
                return false;

            a.Condition = bl;
        }

        tk = GetLookAheadTokenKind();

        // Parameters are written either bare, as @a int, @b int, or in parentheses, as (@a int, @b
        // int). Both forms add each definition to Clauses in order, and the parenthesised form
        // needs its closing parenthesis. With neither @ nor ( ahead, the procedure has no
        // parameters.
        if (tk == TokenId.LocalVar ||
            tk == TokenId.OpenParen)
        {
            tk = GetLookAheadTokenKind();

            switch (tk)
            {
                case TokenId.LocalVar:

                    OptionFlagsNode cc;

                    if (!ParseParameterDefinition(out cc))
                        return false;

                    a.Clauses.Add(cc);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        OptionFlagsNode cc1;

                        if (!ParseParameterDefinition(out cc1))
                            return false;

                        a.Clauses.Add(cc1);
                    }
                    break;

                case TokenId.OpenParen:

                    Advance();

                    OptionFlagsNode cc2;
                    if (!ParseParameterDefinition(out cc2))
                        return false;

                    a.Clauses.Add(cc2);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        OptionFlagsNode cc3;

                        if (!ParseParameterDefinition(out cc3))
                            return false;

                        a.Clauses.Add(cc3);
                    }

                    if (!TryConsumeToken(TokenId.CloseParen))
                        return false;
                    break;

                default:
                    return false;
            }
        }

        OptionListNode2 cpo;

        // WITH is not consumed here; it is left as the first token that ParseProcedureOptions
        // sees, and that method's result is stored in Body.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            if (!ParseProcedureOptions(out cpo))
                return false;

            a.Body = cpo;
        }

        // FOR REPLICATION is recorded only through SetChecked(true). FOR without REPLICATION
        // fails.
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Replication))
                return false;

            a.SetChecked(true);
        }

        if (!TryConsumeToken(TokenId.As))
            return false;

        // The body is tried only when one of these holds: the lookahead is marked in
        // ProcedureBodyTokens, it is BEGIN ATOMIC, it is BEGIN not followed by TRAN or
        // TRANSACTION, or it is a semicolon with HasNoTrailingStatement true. Otherwise nothing
        // after AS is read, and the method still returns true with no statements.
        if (ProcedureBodyTokens[(int)LookAheadToken.Id] != 0 ||
            AheadIsTokenSequence(TokenId.Begin, TokenId.Atomic) ||
            (AheadIsTokenSequence(TokenId.Begin) && !AheadSecondIsAnyOf(new[] { TokenId.Tran, TokenId.Transaction }) ||
             AheadIsTokenSequence(TokenId.Semicolon) && HasNoTrailingStatement()))
        {
            // BEGIN ATOMIC must be tested before plain BEGIN, because the plain BEGIN test also
            // matches it (ATOMIC is neither TRAN nor TRANSACTION), and the block parser would
            // otherwise receive it.
            if (AheadIsTokenSequence(TokenId.Begin, TokenId.Atomic))
            {
                StatementAndBlockNode ab;

                if (!ParseAtomicBlock(out ab))
                    return false;

                a.Statements.Add(ab);
            }
            else if (AheadIsTokenSequence(TokenId.Begin) && !AheadSecondIsAnyOf(new[] { TokenId.Tran, TokenId.Transaction }))
            {
                StatementBlock3 sb;

                if (!ParseStatementBlock(out sb))
                    return false;

                a.Statements.Add(sb);
            }
            else if (StatementStartTokens[(int)LookAheadToken.Id] != 0 ||
                AheadIsTokenSequence(TokenId.Semicolon) && HasNoTrailingStatement())
            {
                List<Statement> sl;

                if (!ParseStatementBatch(out sl))
                    return false;

                a.Statements.AddRange(sl);
            }
            else if (GetLookAheadTokenKind() == TokenId.External)
            {
                Advance();

                if (!TryConsumeToken(TokenId.Name))
                    return false;

                SimpleName n1;

                if (!ParseIdentifier2(out n1))
                    return false;

                a.First = n1;

                if (!TryConsumeToken(TokenId.Dot))
                    return false;

                SimpleName n2;

                if (!ParseIdentifier2(out n2))
                    return false;

                a.Second = n2;

                if (!TryConsumeToken(TokenId.Dot))
                    return false;

                SimpleName n3;

                if (!ParseIdentifier2(out n3))
                    return false;

                a.Third = n3;
            }
            else
                return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region alterQueue

    /// <summary>
    /// Reads the queue name, then either a WITH list of settings or a single action; nothing else
    /// may follow the name.
    /// </summary>
    private bool ParseAlterQueue(out AlterQueueStatement a)
    {
        TokenId tk;

        a = new(LookAheadToken.TextRange);
        Advance();

        SimpleName son;

        if (!ParseIdentifier2(out son))
            return false;

        a.QueueName = son;

        // WITH takes one or more comma-separated settings, collected in QueueOptions, and sets the
        // type to Settings.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            a.SetAlterQueueType(AlterQueueType.Settings);

            QueueSettingsNode qo;

            if (!ParseQueueSettings(out qo))
                return false;

            a.QueueOptions.Add(qo);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                QueueSettingsNode qo1;

                if (!ParseQueueSettings(out qo1))
                    return false;

                a.QueueOptions.Add(qo1);
            }
        }
        else
        {
            tk = GetLookAheadTokenKind();

            // Without WITH, the lookahead must be marked in QueueActionTokens. A single action is
            // parsed into Target, and the type is set to Action only after that parse succeeds.
            if (QueueActionTokens[(int)LookAheadToken.Id] != 0)
            {
                QueueAlterStatement qs;

                if (!ParseQueueAction(out qs))
                    return false;

                a.Target = qs;

                a.SetAlterQueueType(AlterQueueType.Action);
            }
            else
                return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region alterResource

    /// <summary>
    /// Parse SQL statements alter resource
    /// </summary>

    private bool ParseAlterResourceGovernor(out AlterResourceGovernorStatement a)
    {
        TokenId tk;
        Token st = LookAheadToken;
        a = new(st.TextRange);
        // The leading keyword is consumed unchecked, and the token after it picks one of four
        // forms; anything else fails.
        Advance();

        tk = GetLookAheadTokenKind();

        switch (tk)
        {
            case TokenId.Disable:
                Advance();

                a.SetResourceGovernorType(AlterResourceGovernorType.Disable);
                break;

            case TokenId.Reconfigure:
                Advance();

                a.SetResourceGovernorType(AlterResourceGovernorType.Reconfigure);
                break;

            // RESET must be followed by STATISTICS; RESET alone fails.
            case TokenId.Reset:
                Advance();

                if (!TryConsumeToken(TokenId.Statistics))
                    return false;

                a.SetResourceGovernorType(AlterResourceGovernorType.ResetStatistics);
                break;

            // WITH holds exactly one setting in parentheses. There is no comma loop, so two
            // settings fail at the closing parenthesis.
            case TokenId.With:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.OpenParen))
                        return false;

                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Classifier_Function:
                            Advance();

                            a.SetResourceGovernorType(AlterResourceGovernorType.WithClassifierFunction);

                            if (!TryConsumeToken(TokenId.Equality))
                                return false;

                            // The classifier is a multi-part name when the lookahead is marked in
                            // ClassifierNameTokens or is an identifier. Otherwise only NULL is
                            // allowed; it is consumed and leaves Name null, so a null Name with
                            // type WithClassifierFunction means NULL was written.
                            if (ClassifierNameTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
                            {
                                FullyQualifiedNameNode son;

                                if (!ParseMultiPartIdentifier(out son))
                                    return false;

                                a.Name = son;
                            }
                            else
                    if (GetLookAheadTokenKind() == TokenId.Null)
                            {
                                if (!TryConsumeToken(TokenId.Null))
                                    return false;
                            }
                            else
                                return false;
                            break;

                        // The I/O limit is parsed as a full expression by ParseOrExpression and
                        // kept in Classifier, so a plain number and a compound expression are both
                        // accepted.
                        case TokenId.Max_Outstanding_Io_Per_Volume:
                            Advance();

                            a.SetResourceGovernorType(AlterResourceGovernorType.WithMaxOutstandingIoPerVolume);

                            if (!TryConsumeToken(TokenId.Equality))
                                return false;

                            SqlExpression fl;

                            if (!ParseOrExpression(out fl))
                                return false;

                            a.Classifier = fl;
                            break;

                        default:
                            return false;
                    }

                    if (!TryConsumeToken(TokenId.CloseParen))
                        return false;
                    break;
                }

            default:
                return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region alterResourcePool

    /// <summary>
    /// Reads a pool name or DEFAULT, then an optional parenthesised WITH list of pool items.
    /// </summary>
    private bool ParseAlterResourcePool(out ValueListStatement a)
    {
        a = new(LookAheadToken.TextRange);
        Advance();

        // A name fills Header. DEFAULT is consumed and leaves Header null, which is the only way
        // the two are told apart. Any other token fails.
        if (AheadIsIdentifier())
        {
            SimpleName id;

            if (!ParseIdentifier2(out id))
                return false;

            a.Header = id;
        }
        else

        if (GetLookAheadTokenKind() == TokenId.Default)
        {
            if (!TryConsumeToken(TokenId.Default))
                return false;
        }
        else
            return false;

        // WITH is optional; without it, the statement ends after the name. With it, at least one
        // item must follow, and the items are comma-separated and appended to Items in order.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            if (!TryConsumeToken(TokenId.OpenParen))
                return false;

            ResourcePoolDefinition ai;

            if (!ParseResourcePoolItem(out ai))
                return false;

            a.Items.Add(ai);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                ResourcePoolDefinition ai1;

                if (!ParseResourcePoolItem(out ai1))
                    return false;

                a.Items.Add(ai1);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region AlterRoute

    /// <summary>
    /// Reads the route name, a required WITH and at least one comma-separated item. The items are
    /// not checked for repeats, so ADDRESS given twice yields two entries in IndexItems.
    /// </summary>
    private bool ParseAlterRoute(out AlterIndexStatement3 a)
    {
        Token st = LookAheadToken;
        a = new(st.TextRange);
        Advance();

        SimpleName id1;

        if (!ParseIdentifier2(out id1))
            return false;

        a.IndexName = id1;

        if (!TryConsumeToken(TokenId.With))
            return false;

        AlterRouteNode ai;

        if (!ParseAlterRouteItem(out ai))
            return false;

        a.IndexItems.Add(ai);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            AlterRouteNode ai1;

            if (!ParseAlterRouteItem(out ai1))
                return false;

            a.IndexItems.Add(ai1);
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one item of the form keyword = value, without consuming anything before its keyword.
    /// SERVICE_NAME fills Status, BROKER_INSTANCE fills Port, ADDRESS fills Address and
    /// MIRROR_ADDRESS fills Priority, all as quoted strings.
    /// </summary>
    private bool ParseAlterRouteItem(out AlterRouteNode a)
    {
        a = new(LookAheadToken.TextRange);
        TokenId tk = GetLookAheadTokenKind();

        switch (tk)
        {
            case TokenId.Service_Name:
                Advance();

                a.SetItemType(AlterRouteItemType.ServiceName);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                QuotedStringLiteral sn;

                if (!ParseStringLiteral(out sn))
                    return false;

                a.Status = sn;
                break;

            case TokenId.Broker_Instance:
                Advance();

                a.SetItemType(AlterRouteItemType.BrokerInstance);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                QuotedStringLiteral bi;

                if (!ParseStringLiteral(out bi))
                    return false;

                a.Port = bi;
                break;

            case TokenId.Lifetime:
                Advance();

                a.SetItemType(AlterRouteItemType.Lifetime);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                SqlExpression lt;

                // LIFETIME is the only route item whose value is a full expression rather than a
                // string literal; the result is stored in RouteName.
                if (!ParseOrExpression(out lt))
                    return false;

                a.RouteName = lt;
                break;

            case TokenId.Address:
                Advance();

                a.SetItemType(AlterRouteItemType.Address);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                QuotedStringLiteral ad;

                if (!ParseStringLiteral(out ad))
                    return false;

                a.Address = ad;
                break;

            case TokenId.Mirror_Address:
                Advance();

                a.SetItemType(AlterRouteItemType.MirrorAddress);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                QuotedStringLiteral ma;

                if (!ParseStringLiteral(out ma))
                    return false;

                a.Priority = ma;
                break;

            default:
                return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region alterSearchPropertyList

    /// <summary>
    /// Parses one search property item from its keyword, consuming nothing first. PROPERTY_SET_GUID
    /// takes a string into Target, PROPERTY_INT_ID takes a number through ParseKeyword into
    /// Property, and PROPERTY_DESCRIPTION takes a string into Option.
    /// </summary>
    private bool ParseAlterSearchPropertyListItem(out SearchPropertyAlter a)
    {
        a = new(LookAheadToken.TextRange);
        TokenId tk = GetLookAheadTokenKind();

        switch (tk)
        {
            case TokenId.Property_Set_Guid:
                Advance();

                a.SetAlterType(AlterSearchPropertyListAddItemType.SetGuid);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                QuotedStringLiteral pt;

                if (!ParseStringLiteral(out pt))
                    return false;

                a.Target = pt;
                break;

            case TokenId.Property_Int_Id:
                Advance();

                a.SetAlterType(AlterSearchPropertyListAddItemType.IntId);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                NumericLiteral nl;

                if (!ParseKeyword(out nl))
                    return false;

                a.Property = nl;
                break;

            case TokenId.Property_Description:
                Advance();

                a.SetAlterType(AlterSearchPropertyListAddItemType.Description);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                QuotedStringLiteral pd;

                if (!ParseStringLiteral(out pd))
                    return false;

                a.Option = pd;
                break;

            default:
                return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region alterRole

    /// <summary>
    /// The role name fills FirstPart, followed by exactly one clause. ADD MEMBER fills SecondPart,
    /// DROP MEMBER fills ThirdPart, and WITH NAME = fills FourthPart, so only one of the three is
    /// set per statement.
    /// </summary>
    private bool ParseAlterRole(out AlterRoleStatement a)
    {
        TokenId tk;

        a = new(LookAheadToken.TextRange);
        Advance();

        SimpleName id1;

        if (!ParseIdentifier2(out id1))
            return false;

        a.FirstPart = id1;

        tk = GetLookAheadTokenKind();

        switch (tk)
        {
            case TokenId.Add:
                Advance();

                a.SetRoleType(AlterRoleType.AddMember);

                if (!TryConsumeToken(TokenId.Member))
                    return false;

                SimpleName id;

                if (!ParseIdentifier2(out id))
                    return false;

                a.SecondPart = id;
                break;

            case TokenId.Drop:
                Advance();

                a.SetRoleType(AlterRoleType.DropMember);

                if (!TryConsumeToken(TokenId.Member))
                    return false;

                SimpleName id1a;

                if (!ParseIdentifier2(out id1a))
                    return false;

                a.ThirdPart = id1a;
                break;

            case TokenId.With:
                Advance();

                // WITH must be followed by NAME and then =; the type is recorded once NAME has
                // matched, so a failure at = leaves the type already set on the partial node.
                if (!TryConsumeToken(TokenId.Name))
                    return false;

                a.SetRoleType(AlterRoleType.WithName);

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                SimpleName id1b;

                if (!ParseIdentifier2(out id1b))
                    return false;

                a.FourthPart = id1b;
                break;

            default:
                return false;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region alterNamedItemList

    /// <summary>
    /// Reads a multi-part name into Table, then one or more sequence options written back to back,
    /// with no separators.
    /// </summary>
    private bool ParseAlterSequence(out ConstraintListStatement a)
    {
        Token st = LookAheadToken;
        a = new(st.TextRange);
        Advance();

        FullyQualifiedNameNode son;

        if (!ParseMultiPartIdentifier(out son))
            return false;

        a.Table = son;

        SequenceOptions so;

        // The first option is parsed without a table check, so whether it is valid rests on
        // ParseSequenceOption. A name with no option after it fails.
        if (!ParseSequenceOption(out so))
            return false;

        a.Constraints.Add(so);

        // Later options continue while SequenceOptionTokens marks the lookahead. Each one is
        // appended to Constraints, and a repeated option is kept twice; the loop stops at the
        // first unmarked token, which is left for the caller.
        while (SequenceOptionTokens[(int)LookAheadToken.Id] != 0)
        {
            SequenceOptions so1;

            if (!ParseSequenceOption(out so1))
                return false;

            a.Constraints.Add(so1);
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion
}
