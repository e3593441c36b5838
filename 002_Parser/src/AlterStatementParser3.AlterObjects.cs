internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    /// <summary>
    /// Parses a stoplist change: a name, then an ADD or a DROP clause. ADD takes a string literal,
    /// the LANGUAGE keyword and a second literal. DROP takes a literal and then either ALL,
    /// optionally followed by LANGUAGE and a literal, or LANGUAGE and a literal. Any other token
    /// where a clause keyword is expected makes it return false. Because the node is built before
    /// anything can fail, the out parameter is always assigned, even when the result is false.
    /// </summary>
    private bool ParseAlterFulltextStoplist(out AlterFulltextStoplistStatement result)
    {
        var t0 = LookAheadToken;
        // The node takes its start from the lookahead token before it is consumed, so its range
        // begins at that first keyword. Building it here, before any early return, keeps the out
        // parameter assigned on every path.
        result = new AlterFulltextStoplistStatement(t0.TextRange);
        // The leading token is consumed without a check of its kind. This routine therefore
        // depends on being entered only when that token is already known to start the statement.
        Advance();
        SimpleName tf;
        // The stoplist name is a single identifier; a multipart name is not accepted here.
        if (!ParseIdentifier2(out tf))
        {
            return false;
        }
        result.StoplistName = tf;
        Parser.TSQL.Base.TokenId tmp222;
        // The kind is read without consuming, so the token is still in place when a case calls
        // Advance or the default returns false.
        tmp222 = GetLookAheadTokenKind();
        switch (tmp222)
        {
            case Parser.TSQL.Base.TokenId.Add:
                Advance();
                // The statement type is set as soon as ADD is consumed, before its operands. A
                // node returned with false after this point still carries the Add type.
                result.SetStoplistType(Parser.TSQL.Base.AlterFulltextStoplistType.Add);
                QuotedStringLiteral t1;
                if (!ParseStringLiteral(out t1))
                {
                    return false;
                }
                // For ADD 'word' LANGUAGE 'English', the first literal goes to LanguageOption and,
                // after LANGUAGE is required and consumed, the second goes to TargetOption. A
                // missing LANGUAGE keyword fails between the two literals.
                result.LanguageOption = t1;
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Language))
                {
                    return false;
                }
                QuotedStringLiteral t2;
                if (!ParseStringLiteral(out t2))
                {
                    return false;
                }
                result.TargetOption = t2;
                break;
            case Parser.TSQL.Base.TokenId.Drop:
                Advance();
                // As with ADD, the type is fixed before the operand is read, so a failed DROP
                // still reports the Drop type.
                result.SetStoplistType(Parser.TSQL.Base.AlterFulltextStoplistType.Drop);
                QuotedStringLiteral t3;
                if (!ParseStringLiteral(out t3))
                {
                    return false;
                }
                // The literal after DROP is always required and is stored in SourceOption,
                // whichever drop form follows.
                result.SourceOption = t3;
                var id0 = GetLookAheadTokenKind();
                // t4 is declared once and shared by both drop forms, because each of them stores
                // at most one language literal in OwnerOption.
                QuotedStringLiteral t4;
                switch (id0)
                {
                    case Parser.TSQL.Base.TokenId.All:
                        Advance();
                        // ALL alone leaves the drop type as All. If LANGUAGE follows, the type is
                        // raised to AllLanguage and a literal becomes mandatory, so DROP 'w' ALL
                        // LANGUAGE 'x' sets OwnerOption to 'x'.
                        result.SetStoplistDropType(Parser.TSQL.Base.AlterFulltextStoplistDropType.All);
                        // The empty statement marks the plain ALL case: nothing more is consumed
                        // and control falls to the break.
                        if (GetLookAheadTokenKind() != Parser.TSQL.Base.TokenId.Language)
                        ;
                        else
                        {
                            Advance();
                            result.SetStoplistDropType(Parser.TSQL.Base.AlterFulltextStoplistDropType.AllLanguage);
                            if (!ParseStringLiteral(out t4))
                            {
                                return false;
                            }
                            result.OwnerOption = t4;
                        }
                        break;
                    case Parser.TSQL.Base.TokenId.Language:
                        Advance();
                        // LANGUAGE without a preceding ALL gives the Language drop type, and its
                        // literal is just as mandatory as in the ALL LANGUAGE form.
                        result.SetStoplistDropType(Parser.TSQL.Base.AlterFulltextStoplistDropType.Language);
                        if (!ParseStringLiteral(out t4))
                        {
                            return false;
                        }
                        result.OwnerOption = t4;
                        break;
                    default:
                        // After the DROP literal, only ALL or LANGUAGE may follow. A statement
                        // that ends right after the literal is rejected.
                        return false;
                }
                break;
            default:
                return false;
        }
        // The end offset is copied from Token once every part has been consumed, so the node spans
        // the whole statement. Failed paths return before this, which leaves EndOffset unset on
        // those nodes.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an index change. The target before ON is an identifier or ALL, and it is followed by
    /// ON and a multipart name. Then comes one of two things: an action keyword admitted by
    /// AlterIndexActionStart (REBUILD, DISABLE, REORGANIZE, SET, RESUME, PAUSE, ABORT), or WITH
    /// XMLNAMESPACES and a list of string literals. Each action fills a different list or field on
    /// the node, and the same AlterIndexStatement carries whichever one was parsed.
    /// </summary>
    private bool ParseAlterIndex(out AlterIndexStatement result)
    {
        Parser.TSQL.Base.TokenId id;
        var t0 = LookAheadToken;
        result = new AlterIndexStatement(t0.TextRange);
        Advance();
        // The identifier test comes first, so ALL is taken only when the lookahead is not treated
        // as an identifier.
        if (AheadIsIdentifier())
        {
            SimpleName t1;
            if (!ParseIdentifier2(out t1))
            {
                return false;
            }
            // The identifier before ON is stored in TableName, and the multipart name after ON
            // goes to IndexName.
            result.TableName = t1;
        }
        else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.All)
        {
            // This consumes the ALL just seen. No name is recorded, so TableName stays unset when
            // the target is ALL.
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.All))
            {
                return false;
            }
        }
        else
        {
            return false;
        }
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.On))
        {
            return false;
        }
        FullyQualifiedNameNode t2;
        if (!ParseMultipartName(out t2))
        {
            return false;
        }
        result.IndexName = t2;
        // The table is indexed by the lookahead token id, and a nonzero entry admits the action
        // switch. The default case below still rejects any admitted token that has no case here.
        if (AlterIndexActionStart[(int)LookAheadToken.Id] != 0)
        {
            id = GetLookAheadTokenKind();
            switch (id)
            {
                case Parser.TSQL.Base.TokenId.Rebuild:
                    Advance();
                    // REBUILD always sets RebuildPartition, whether or not a PARTITION clause
                    // follows.
                    result.SetAlterIndexType(Parser.TSQL.Base.AlterIndexType.RebuildPartition);
                    if (GetLookAheadTokenKind() != Parser.TSQL.Base.TokenId.Partition)
                    ;
                    else
                    {
                        Advance();
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                        {
                            return false;
                        }
                        Parser.TSQL.Base.TokenId id0;
                        id0 = GetLookAheadTokenKind();
                        switch (id0)
                        {
                            // PARTITION = n stores the number in FromPartition. PARTITION = ALL
                            // consumes ALL and leaves FromPartition null, so the two forms can be
                            // told apart later only through that field.
                            case Parser.TSQL.Base.TokenId.IntegerLiteral:
                                NumericLiteral t3;
                                if (!ParseTokenValue(out t3))
                                {
                                    return false;
                                }
                                result.FromPartition = t3;
                                break;
                            case Parser.TSQL.Base.TokenId.All:
                                Advance();
                                break;
                            default:
                                return false;
                        }
                    }
                    // The WITH list is optional after REBUILD. When it is absent, the statement
                    // ends after the action and any PARTITION clause.
                    if (GetLookAheadTokenKind() != Parser.TSQL.Base.TokenId.With)
                    ;
                    else
                    {
                        Advance();
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen))
                        {
                            return false;
                        }
                        // FromPartition selects the option grammar. REBUILD PARTITION = 3 WITH
                        // (...) sends every option through ParseIndexRebuildOption into Settings.
                        // REBUILD WITH (...) and REBUILD PARTITION = ALL WITH (...) use
                        // ParseRebuildIndexOption into Options, and only when
                        // RebuildIndexOptionStart admits the first token.
                        if (result.FromPartition != null)
                        {
                            PartitionRebuildOptions t4;
                            if (!ParseIndexRebuildOption(out t4))
                            {
                                return false;
                            }
                            result.Settings.Add(t4);
                            // Options are separated by commas. After a comma another option is
                            // mandatory, so a trailing comma before the close parenthesis fails
                            // inside the option parser.
                            while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                            {
                                Advance();
                                PartitionRebuildOptions t5;
                                if (!ParseIndexRebuildOption(out t5))
                                {
                                    return false;
                                }
                                result.Settings.Add(t5);
                            }
                        }
                        else if (RebuildIndexOptionStart[(int)LookAheadToken.Id] != 0)
                        {
                            RebuildIndexStatement t6;
                            if (!ParseRebuildIndexOption(out t6))
                            {
                                return false;
                            }
                            result.Options.Add(t6);
                            while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                            {
                                Advance();
                                RebuildIndexStatement t7;
                                if (!ParseRebuildIndexOption(out t7))
                                {
                                    return false;
                                }
                                result.Options.Add(t7);
                            }
                        }
                        else
                        {
                            // This is reached for WITH () or for a first option token the table
                            // does not admit, so an empty rebuild list is rejected.
                            return false;
                        }
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                        {
                            return false;
                        }
                    }
                    break;
                case Parser.TSQL.Base.TokenId.Disable:
                    Advance();
                    // DISABLE takes no operands; the statement ends right after the keyword.
                    result.SetAlterIndexType(Parser.TSQL.Base.AlterIndexType.Disable);
                    break;
                case Parser.TSQL.Base.TokenId.Reorganize:
                    Advance();
                    result.SetAlterIndexType(Parser.TSQL.Base.AlterIndexType.Reorganize);
                    // REORGANIZE accepts an optional PARTITION = number, stored in ToPartition.
                    // Unlike REBUILD there is no ALL alternative, so PARTITION = ALL fails in
                    // ParseTokenValue.
                    if (GetLookAheadTokenKind() != Parser.TSQL.Base.TokenId.Partition)
                    ;
                    else
                    {
                        Advance();
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                        {
                            return false;
                        }
                        NumericLiteral t8;
                        if (!ParseTokenValue(out t8))
                        {
                            return false;
                        }
                        result.ToPartition = t8;
                    }
                    if (GetLookAheadTokenKind() != Parser.TSQL.Base.TokenId.With)
                    ;
                    else
                    {
                        Advance();
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen))
                        {
                            return false;
                        }
                        // Exactly one reorganize option is allowed inside the parentheses, with no
                        // comma loop. It is stored in Filter, and a second option fails at the
                        // close-parenthesis check.
                        ReorganizeIndexOptionNode t9;
                        if (!ParseReorganizeOption(out t9))
                        {
                            return false;
                        }
                        result.Filter = t9;
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                        {
                            return false;
                        }
                    }
                    break;
                case Parser.TSQL.Base.TokenId.Set:
                    Advance();
                    // SET requires a parenthesized list of at least one index option, collected
                    // into Constraints. Unlike the REBUILD and RESUME lists, this list is not
                    // optional.
                    result.SetAlterIndexType(Parser.TSQL.Base.AlterIndexType.SetOption);
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen))
                    {
                        return false;
                    }
                    SetIndexOptionsNode ta;
                    if (!ParseIndexOption(out ta))
                    {
                        return false;
                    }
                    result.Constraints.Add(ta);
                    while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                    {
                        Advance();
                        SetIndexOptionsNode tb;
                        if (!ParseIndexOption(out tb))
                        {
                            return false;
                        }
                        result.Constraints.Add(tb);
                    }
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                    {
                        return false;
                    }
                    break;
                case Parser.TSQL.Base.TokenId.Resume:
                    Advance();
                    result.SetAlterIndexType(Parser.TSQL.Base.AlterIndexType.Resume);
                    // RESUME may take an optional parenthesized, comma-separated option list,
                    // collected into Columns.
                    if (GetLookAheadTokenKind() != Parser.TSQL.Base.TokenId.With)
                    ;
                    else
                    {
                        Advance();
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen))
                        {
                            return false;
                        }
                        ResumableIndexOptionNode t10;
                        if (!ParseResumableOption(out t10))
                        {
                            return false;
                        }
                        result.Columns.Add(t10);
                        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                        {
                            Advance();
                            ResumableIndexOptionNode t11;
                            if (!ParseResumableOption(out t11))
                            {
                                return false;
                            }
                            result.Columns.Add(t11);
                        }
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                        {
                            return false;
                        }
                    }
                    break;
                case Parser.TSQL.Base.TokenId.Pause:
                    Advance();
                    // PAUSE and ABORT, like DISABLE, take no operands.
                    result.SetAlterIndexType(Parser.TSQL.Base.AlterIndexType.Pause);
                    break;
                case Parser.TSQL.Base.TokenId.Abort:
                    Advance();
                    result.SetAlterIndexType(Parser.TSQL.Base.AlterIndexType.Abort);
                    break;
                default:
                    return false;
            }
        }
        else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
        {
            if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
            {
                Advance();
                // After the WITH branch is taken, XMLNAMESPACES must follow. The type is set only
                // after that keyword, so a failure here leaves the type unset.
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Xmlnamespaces))
                {
                    return false;
                }
                result.SetAlterIndexType(Parser.TSQL.Base.AlterIndexType.XmlNamespaces);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen))
                {
                    return false;
                }
                QuotedStringLiteral t12;
                if (!ParseStringLiteral(out t12))
                {
                    return false;
                }
                // The namespace list needs at least one string literal, and each comma must be
                // followed by another literal. All of them are appended to Partitions in source
                // order.
                result.Partitions.Add(t12);
                while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                {
                    Advance();
                    QuotedStringLiteral t13;
                    if (!ParseStringLiteral(out t13))
                    {
                        return false;
                    }
                    result.Partitions.Add(t13);
                }
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                {
                    return false;
                }
            }
        }
        else
        {
            // A statement that stops after the name following ON, with neither an action nor WITH,
            // is rejected.
            return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a login change. A login name is followed by exactly one clause: ENABLE, DISABLE, WITH
    /// and a comma-separated option list, ADD CREDENTIAL name, or DROP CREDENTIAL name. The WITH
    /// options are parsed one at a time by ParseAlterLoginSetOption, while this method owns the
    /// commas between them.
    /// </summary>
    private bool ParseAlterLogin(out AlterLoginStatement result)
    {
        Parser.TSQL.Base.TokenId id;
        var t0 = LookAheadToken;
        result = new AlterLoginStatement(t0.TextRange);
        Advance();
        SimpleName t1;
        if (!ParseIdentifier2(out t1))
        {
            return false;
        }
        result.LoginName = t1;
        id = GetLookAheadTokenKind();
        switch (id)
        {
            case Parser.TSQL.Base.TokenId.Enable:
                Advance();
                // ENABLE and DISABLE only set the type; nothing follows them.
                result.SetLoginType(Parser.TSQL.Base.AlterLoginType.Enable);
                break;
            case Parser.TSQL.Base.TokenId.Disable:
                Advance();
                result.SetLoginType(Parser.TSQL.Base.AlterLoginType.Disable);
                break;
            case Parser.TSQL.Base.TokenId.With:
                Advance();
                result.SetLoginType(Parser.TSQL.Base.AlterLoginType.WithSetOption);
                AlterLoginStatement2 t2;
                // WITH needs at least one option. The type is already WithSetOption even when this
                // first option fails.
                if (!ParseAlterLoginSetOption(out t2))
                {
                    return false;
                }
                result.Options.Add(t2);
                // Commas are consumed here and never inside ParseAlterLoginSetOption. A comma
                // ending an option's MUST_CHANGE or UNLOCK run is therefore picked up by this loop
                // as a separator.
                while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                {
                    Advance();
                    AlterLoginStatement2 t3;
                    if (!ParseAlterLoginSetOption(out t3))
                    {
                        return false;
                    }
                    result.Options.Add(t3);
                }
                break;
            case Parser.TSQL.Base.TokenId.Add:
                Advance();
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Credential))
                {
                    return false;
                }
                // For ADD and DROP the type is set only after CREDENTIAL has been matched, so ADD
                // or DROP without CREDENTIAL fails with the type unset.
                result.SetLoginType(Parser.TSQL.Base.AlterLoginType.AddCredential);
                SimpleName t4;
                if (!ParseIdentifier2(out t4))
                {
                    return false;
                }
                // The credential name of ADD CREDENTIAL is stored in NewName.
                result.NewName = t4;
                break;
            case Parser.TSQL.Base.TokenId.Drop:
                Advance();
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Credential))
                {
                    return false;
                }
                result.SetLoginType(Parser.TSQL.Base.AlterLoginType.DropCredential);
                SimpleName t5;
                if (!ParseIdentifier2(out t5))
                {
                    return false;
                }
                // The credential name of DROP CREDENTIAL is stored in NewPassword, a different
                // field from the one ADD uses.
                result.NewPassword = t5;
                break;
            default:
                return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one option of the login WITH list. The node starts at the option keyword, which is
    /// read without consuming so the switch can choose a case. Most options have the form KEYWORD =
    /// value, and each value type goes to its own field. PASSWORD additionally allows a trailing
    /// suffix, and NO CREDENTIAL has no value at all.
    /// </summary>
    private bool ParseAlterLoginSetOption(out AlterLoginStatement2 result)
    {
        result = new AlterLoginStatement2(LookAheadToken.TextRange);
        var id = GetLookAheadTokenKind();
        switch (id)
        {
            case Parser.TSQL.Base.TokenId.Password:
                Advance();
                result.SetOptionType(Parser.TSQL.Base.AlterLoginSetOptionType.Password);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                // A password value is either a hex literal, which must be followed by HASHED, or a
                // string literal. No other token kind is accepted.
                var tmp252 = GetLookAheadTokenKind();
                QuotedStringLiteral tc;
                switch (tmp252)
                {
                    case Parser.TSQL.Base.TokenId.HexIntegerLiteral:
                        NamedNode3 t6;
                        if (!ParseTextLiteral(out t6))
                        {
                            return false;
                        }
                        // The hex form is read through ParseTextLiteral into KeyOption, and HASHED
                        // is mandatory after it.
                        result.KeyOption = t6;
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Hashed))
                        {
                            return false;
                        }
                        break;
                    case Parser.TSQL.Base.TokenId.StringLiteral:
                        if (!ParseStringLiteral(out tc))
                        {
                            return false;
                        }
                        // A string-literal password goes to Password, so exactly one of Password
                        // and KeyOption is filled.
                        result.Password = tc;
                        break;
                    default:
                        return false;
                }
                // The suffix table, indexed by token id, decides whether a password suffix
                // follows. A zero entry ends the option after the password value.
                if (LoginPasswordSuffixStart[(int)LookAheadToken.Id] == 0)
                ;
                else
                {
                    // OLD_PASSWORD = 'literal' stores the old password literal in Amount. It
                    // excludes the MUST_CHANGE/UNLOCK run, because the two forms are alternatives
                    // in this if.
                    if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Old_Password)
                    {
                        Advance();
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                        {
                            return false;
                        }
                        QuotedStringLiteral t7;
                        if (!ParseStringLiteral(out t7))
                        {
                            return false;
                        }
                        result.Amount = t7;
                    }
                    else
                    {
                        var tmp253 = GetLookAheadTokenKind();
                        // This flag is true only for MUST_CHANGE or UNLOCK, the two tokens the run
                        // below accepts.
                        bool tmp254;if (tmp253 == Parser.TSQL.Base.TokenId.Must_Change || tmp253 == Parser.TSQL.Base.TokenId.Unlock)
                        {
                            tmp254 = true;
                        }
                        else
                        {
                            tmp254 = false;
                        }
                        if (tmp254)
                        {
                            PasswordOptionNode t8;
                            if (!ParsePasswordOption(out t8))
                            {
                                return false;
                            }
                            result.Options.Add(t8);
                            var id1 = GetLookAheadTokenKind();
                            // Password options repeat with no separator. For PASSWORD = 'x'
                            // MUST_CHANGE UNLOCK, the first call takes MUST_CHANGE, the loop takes
                            // UNLOCK, and Options ends with two entries. The kind is re-read after
                            // each option so the loop stops at the first other token, such as a
                            // comma.
                            while (id1 == Parser.TSQL.Base.TokenId.Must_Change || id1 == Parser.TSQL.Base.TokenId.Unlock)
                            {
                                PasswordOptionNode t9;
                                if (!ParsePasswordOption(out t9))
                                {
                                    return false;
                                }
                                result.Options.Add(t9);
                                id1 = GetLookAheadTokenKind();
                            }
                        }
                        else
                        {
                            // This is reached when the suffix table admits a token that is neither
                            // OLD_PASSWORD, MUST_CHANGE nor UNLOCK, which makes the whole option
                            // fail.
                            return false;
                        }
                    }
                }
                break;
            case Parser.TSQL.Base.TokenId.Default_Database:
                Advance();
                // The remaining options map their values to fixed fields: DEFAULT_DATABASE to
                // OldName, DEFAULT_LANGUAGE to NewName, NAME to Credential, CHECK_POLICY to
                // EnableOption, CHECK_EXPIRATION to DisableOption, and CREDENTIAL to Certificate.
                // Each requires = before its value.
                result.SetOptionType(Parser.TSQL.Base.AlterLoginSetOptionType.DefaultDatabase);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                SimpleName t10;
                if (!ParseIdentifier2(out t10))
                {
                    return false;
                }
                result.OldName = t10;
                break;
            case Parser.TSQL.Base.TokenId.Default_Language:
                Advance();
                result.SetOptionType(Parser.TSQL.Base.AlterLoginSetOptionType.DefaultLanguage);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                SimpleName t11;
                if (!ParseIdentifier2(out t11))
                {
                    return false;
                }
                result.NewName = t11;
                break;
            case Parser.TSQL.Base.TokenId.Name:
                Advance();
                result.SetOptionType(Parser.TSQL.Base.AlterLoginSetOptionType.Name);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                SimpleName t12;
                if (!ParseIdentifier2(out t12))
                {
                    return false;
                }
                result.Credential = t12;
                break;
            case Parser.TSQL.Base.TokenId.Check_Policy:
                Advance();
                result.SetOptionType(Parser.TSQL.Base.AlterLoginSetOptionType.CheckPolicy);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                OnOffOptionNode t13;
                // CHECK_POLICY and CHECK_EXPIRATION take an on/off value through ParseOnOffOption
                // rather than an identifier.
                if (!ParseOnOffOption(out t13))
                {
                    return false;
                }
                result.EnableOption = t13;
                break;
            case Parser.TSQL.Base.TokenId.Check_Expiration:
                Advance();
                result.SetOptionType(Parser.TSQL.Base.AlterLoginSetOptionType.CheckExpiration);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                OnOffOptionNode t14;
                if (!ParseOnOffOption(out t14))
                {
                    return false;
                }
                result.DisableOption = t14;
                break;
            case Parser.TSQL.Base.TokenId.Credential:
                Advance();
                result.SetOptionType(Parser.TSQL.Base.AlterLoginSetOptionType.Credential);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                SimpleName t15;
                if (!ParseIdentifier2(out t15))
                {
                    return false;
                }
                result.Certificate = t15;
                break;
            case Parser.TSQL.Base.TokenId.No:
                Advance();
                // NO must be followed by CREDENTIAL, and the NoCredential type is set only after
                // both are consumed. No value is read.
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Credential))
                {
                    return false;
                }
                result.SetOptionType(Parser.TSQL.Base.AlterLoginSetOptionType.NoCredential);
                break;
            default:
                return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a procedure change. The steps run in a fixed order: keyword, multipart name, an
    /// optional ;number, optional parameters (bare or in parentheses), optional WITH options,
    /// optional FOR REPLICATION, then AS. After AS comes a body chosen from four forms: an atomic
    /// block, a BEGIN...END block, a statement list, or EXTERNAL NAME with three parts. Every
    /// optional step only peeks at the lookahead, so skipping a step consumes nothing.
    /// </summary>
    private bool ParseAlterProcedure(out CompoundStatement8 result)
    {
        bool tmp255;
        Parser.TSQL.Base.TokenId id;
        var t0 = LookAheadToken;
        result = new CompoundStatement8(t0.TextRange);
        // Unlike the other routines here, this one checks the first token against
        // ProcedureKeywordStart before consuming it, and returns false if the table does not admit
        // it.
        if (ProcedureKeywordStart[(int)LookAheadToken.Id] != 0)
        {
            Advance();
        }
        else
        {
            return false;
        }
        FullyQualifiedNameNode t1;
        if (!ParseMultipartName(out t1))
        {
            return false;
        }
        result.Header = t1;
        // A semicolon directly after the name introduces a number stored in Condition, so name;2
        // records 2. If the number is missing, ParseTokenValue fails.
        if (GetLookAheadTokenKind() != Parser.TSQL.Base.TokenId.Semicolon)
        ;
        else
        {
            Advance();
            NumericLiteral t2;
            if (!ParseTokenValue(out t2))
            {
                return false;
            }
            result.Condition = t2;
        }
        id = GetLookAheadTokenKind();
        // Parameters are parsed only when the next token is a local variable or an open
        // parenthesis. Otherwise Clauses stays empty and parsing moves on to WITH.
        if (id == Parser.TSQL.Base.TokenId.LocalVar || id == Parser.TSQL.Base.TokenId.OpenParen)
        {
            tmp255 = true;
        }
        else
        {
            tmp255 = false;
        }
        if (tmp255)
        {
            id = GetLookAheadTokenKind();
            switch (id)
            {
                case Parser.TSQL.Base.TokenId.LocalVar:
                    OptionFlagsNode t3;
                    // In the bare form the local variable is not consumed here;
                    // ParseProcedureParameter starts on it. Commas separate further parameters
                    // until a non-comma token appears.
                    if (!ParseProcedureParameter(out t3))
                    {
                        return false;
                    }
                    result.Clauses.Add(t3);
                    while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                    {
                        Advance();
                        OptionFlagsNode t6;
                        if (!ParseProcedureParameter(out t6))
                        {
                            return false;
                        }
                        result.Clauses.Add(t6);
                    }
                    break;
                case Parser.TSQL.Base.TokenId.OpenParen:
                    // In the parenthesized form the open parenthesis is consumed and at least one
                    // parameter is required, so an empty () fails. A matching close parenthesis is
                    // then mandatory.
                    Advance();
                    OptionFlagsNode t4;
                    if (!ParseProcedureParameter(out t4))
                    {
                        return false;
                    }
                    result.Clauses.Add(t4);
                    while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                    {
                        Advance();
                        OptionFlagsNode t7;
                        if (!ParseProcedureParameter(out t7))
                        {
                            return false;
                        }
                        result.Clauses.Add(t7);
                    }
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                    {
                        return false;
                    }
                    break;
                default:
                    return false;
            }
        }
        if (GetLookAheadTokenKind() != Parser.TSQL.Base.TokenId.With)
        ;
        else
        {
            // The WITH token is left in place and ParseProcedureOptionList starts on it, unlike
            // the other WITH clauses in this class, which are consumed before their contents.
            OptionListNode2 t5;
            if (!ParseProcedureOptionList(out t5))
            {
                return false;
            }
            result.Body = t5;
        }
        if (GetLookAheadTokenKind() != Parser.TSQL.Base.TokenId.For)
        ;
        else
        {
            Advance();
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Replication))
            {
                return false;
            }
            // FOR must be followed by REPLICATION, and that pair sets the Checked flag to true.
            result.SetChecked(true);
        }
        // AS is mandatory. Everything before it is optional except the keyword and the name.
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.As))
        {
            return false;
        }
        // The body is parsed only if one of four tests holds: the ProcedureBodyStart table, BEGIN
        // ATOMIC, a BEGIN not followed by TRAN or TRANSACTION, or EXEC with
        // HasNoTrailingStatement. If none holds, nothing follows AS and the routine still succeeds
        // with an empty Statements list.
        if (ProcedureBodyStart[(int)LookAheadToken.Id] != 0 || AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Begin, Parser.TSQL.Base.TokenId.Atomic) || AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Begin) && !AheadSecondIsAnyOf(new Parser.TSQL.Base.TokenId[] { Parser.TSQL.Base.TokenId.Tran, Parser.TSQL.Base.TokenId.Transaction }) || AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Exec) && HasNoTrailingStatement())
        {
            // BEGIN ATOMIC must be tested before plain BEGIN, because BEGIN ATOMIC also passes the
            // plain BEGIN test (ATOMIC is neither TRAN nor TRANSACTION) and would otherwise reach
            // ParseBeginEndBlock.
            if (AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Begin, Parser.TSQL.Base.TokenId.Atomic))
            {
                StatementAndBlockNode t8;
                if (!ParseAtomicBlock(out t8))
                {
                    return false;
                }
                result.Statements.Add(t8);
            }
            else if (AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Begin) && !AheadSecondIsAnyOf(new Parser.TSQL.Base.TokenId[] { Parser.TSQL.Base.TokenId.Tran, Parser.TSQL.Base.TokenId.Transaction }))
            {
                StatementBlock3 t9;
                if (!ParseBeginEndBlock(out t9))
                {
                    return false;
                }
                result.Statements.Add(t9);
            }
            else if (StatementListStart[(int)LookAheadToken.Id] != 0 || AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Exec) && HasNoTrailingStatement())
            {
                System.Collections.Generic.List<Parser.TSQL.Base.Ast.Statement> t10;
                if (!ParseStmtBlock(out t10))
                {
                    return false;
                }
                // The parsed statements are appended individually, so Statements holds them flat
                // rather than as one nested node.
                result.Statements.AddRange(t10);
            }
            else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.External)
            {
                // EXTERNAL NAME requires exactly three identifiers joined by dots. For EXTERNAL
                // NAME a.b.c, First is a, Second is b and Third is c, and a missing dot or part
                // fails.
                Advance();
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Name))
                {
                    return false;
                }
                SimpleName t11;
                if (!ParseIdentifier2(out t11))
                {
                    return false;
                }
                result.First = t11;
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Dot))
                {
                    return false;
                }
                SimpleName t12;
                if (!ParseIdentifier2(out t12))
                {
                    return false;
                }
                result.Second = t12;
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Dot))
                {
                    return false;
                }
                SimpleName t13;
                if (!ParseIdentifier2(out t13))
                {
                    return false;
                }
                result.Third = t13;
            }
            else
            {
                return false;
            }
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a queue change. A queue name is followed either by WITH and a comma-separated list of
    /// settings, or by one queue action admitted by QueueActionStart. WITH is tested first, so a
    /// WITH token is never offered to the action table.
    /// </summary>
    private bool ParseAlterQueue(out AlterQueueStatement result)
    {
        result = new AlterQueueStatement(LookAheadToken.TextRange);
        Advance();
        SimpleName t0;
        if (!ParseIdentifier2(out t0))
        {
            return false;
        }
        result.QueueName = t0;
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
        {
            Advance();
            // For settings the type is set before any setting is parsed, and at least one setting
            // is required after WITH.
            result.SetAlterQueueType(Parser.TSQL.Base.AlterQueueType.Settings);
            QueueSettingsNode t1;
            if (!ParseQueueSettings(out t1))
            {
                return false;
            }
            result.QueueOptions.Add(t1);
            while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
            {
                Advance();
                QueueSettingsNode t2;
                if (!ParseQueueSettings(out t2))
                {
                    return false;
                }
                result.QueueOptions.Add(t2);
            }
        }
        else if (QueueActionStart[(int)LookAheadToken.Id] != 0)
        {
            QueueAlterStatement t5;
            if (!ParseQueueAction(out t5))
            {
                return false;
            }
            result.Target = t5;
            // For actions the type is set only after the action parses, so a failed action leaves
            // the type unset.
            result.SetAlterQueueType(Parser.TSQL.Base.AlterQueueType.Action);
        }
        else
        {
            // A name followed by neither WITH nor an admitted action token is rejected.
            return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a resource governor change. It has no object name: after the leading token comes
    /// DISABLE, RECONFIGURE, RESET STATISTICS, or WITH with exactly one parenthesized option. That
    /// option is either CLASSIFIER_FUNCTION = name-or-NULL or MAX_OUTSTANDING_IO_PER_VOLUME =
    /// expression.
    /// </summary>
    private bool ParseAlterResourceGovernor(out AlterResourceGovernorStatement result)
    {
        result = new AlterResourceGovernorStatement(LookAheadToken.TextRange);
        Advance();
        var id = GetLookAheadTokenKind();
        switch (id)
        {
            case Parser.TSQL.Base.TokenId.Disable:
                Advance();
                result.SetResourceGovernorType(Parser.TSQL.Base.AlterResourceGovernorType.Disable);
                break;
            case Parser.TSQL.Base.TokenId.Reconfigure:
                Advance();
                result.SetResourceGovernorType(Parser.TSQL.Base.AlterResourceGovernorType.Reconfigure);
                break;
            case Parser.TSQL.Base.TokenId.Reset:
                Advance();
                // RESET must be followed by STATISTICS, and the type is set only after both tokens
                // are consumed.
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Statistics))
                {
                    return false;
                }
                result.SetResourceGovernorType(Parser.TSQL.Base.AlterResourceGovernorType.ResetStatistics);
                break;
            case Parser.TSQL.Base.TokenId.With:
                Advance();
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen))
                {
                    return false;
                }
                // Only one option is allowed inside the parentheses, with no comma loop. A second
                // option fails at the close-parenthesis check.
                SqlExpression t6;
                var id2 = GetLookAheadTokenKind();
                switch (id2)
                {
                    case Parser.TSQL.Base.TokenId.Classifier_Function:
                        Advance();
                        result.SetResourceGovernorType(Parser.TSQL.Base.AlterResourceGovernorType.WithClassifierFunction);
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                        {
                            return false;
                        }
                        // The name test comes before the NULL test. A token admitted by
                        // MultipartNameStart or recognized as an identifier is parsed as a
                        // multipart name into Name.
                        if (MultipartNameStart[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
                        {
                            FullyQualifiedNameNode t0;
                            if (!ParseMultipartName(out t0))
                            {
                                return false;
                            }
                            result.Name = t0;
                        }
                        else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Null)
                        {
                            // CLASSIFIER_FUNCTION = NULL consumes NULL and leaves Name unset. The
                            // empty Name is what marks the NULL form.
                            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Null))
                            {
                                return false;
                            }
                        }
                        else
                        {
                            return false;
                        }
                        break;
                    case Parser.TSQL.Base.TokenId.Max_Outstanding_Io_Per_Volume:
                        Advance();
                        result.SetResourceGovernorType(Parser.TSQL.Base.AlterResourceGovernorType.WithMaxOutstandingIoPerVolume);
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                        {
                            return false;
                        }
                        // The I/O limit is parsed as a general expression through
                        // ParseBooleanExpression and stored in Classifier.
                        if (!ParseBooleanExpression(out t6))
                        {
                            return false;
                        }
                        result.Classifier = t6;
                        break;
                    default:
                        return false;
                }
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                {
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
    /// Parses a target that is an identifier or DEFAULT, followed by an optional WITH and a
    /// parenthesized, comma-separated option list. Each option is read by ParseResourcePoolOption
    /// and appended to Items.
    /// </summary>
    private bool ParseAlterResourcePool(out ValueListStatement result)
    {
        result = new ValueListStatement(LookAheadToken.TextRange);
        Advance();
        if (AheadIsIdentifier())
        {
            SimpleName t0;
            if (!ParseIdentifier2(out t0))
            {
                return false;
            }
            result.Header = t0;
        }
        else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Default)
        {
            // DEFAULT is consumed without being recorded, so Header stays unset for it, just as
            // TableName does for ALL in the index form.
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Default))
            {
                return false;
            }
        }
        else
        {
            return false;
        }
        // Without WITH the statement ends after the target. With WITH, at least one option and a
        // closing parenthesis are required.
        if (GetLookAheadTokenKind() != Parser.TSQL.Base.TokenId.With)
        ;
        else
        {
            Advance();
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen))
            {
                return false;
            }
            ResourcePoolDefinition t1;
            if (!ParseResourcePoolDefinition(out t1))
            {
                return false;
            }
            result.Items.Add(t1);
            while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
            {
                Advance();
                ResourcePoolDefinition t2;
                if (!ParseResourcePoolDefinition(out t2))
                {
                    return false;
                }
                result.Items.Add(t2);
            }
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
            {
                return false;
            }
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a role change. A role name is followed by exactly one clause: ADD MEMBER, DROP MEMBER
    /// or WITH NAME =. Each clause fills its own part field, so only FirstPart and one other part
    /// are ever set.
    /// </summary>
    private bool ParseAlterRole(out AlterRoleStatement result)
    {
        Parser.TSQL.Base.TokenId id;
        var t0 = LookAheadToken;
        result = new AlterRoleStatement(t0.TextRange);
        Advance();
        SimpleName t1;
        if (!ParseIdentifier2(out t1))
        {
            return false;
        }
        result.FirstPart = t1;
        id = GetLookAheadTokenKind();
        switch (id)
        {
            case Parser.TSQL.Base.TokenId.Add:
                Advance();
                // For ADD and DROP the type is set before MEMBER is checked, so ADD or DROP
                // without MEMBER fails with the type already set.
                result.SetRoleType(Parser.TSQL.Base.AlterRoleType.AddMember);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Member))
                {
                    return false;
                }
                SimpleName t2;
                if (!ParseIdentifier2(out t2))
                {
                    return false;
                }
                // The member added goes to SecondPart, and the member dropped goes to ThirdPart.
                result.SecondPart = t2;
                break;
            case Parser.TSQL.Base.TokenId.Drop:
                Advance();
                result.SetRoleType(Parser.TSQL.Base.AlterRoleType.DropMember);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Member))
                {
                    return false;
                }
                SimpleName t3;
                if (!ParseIdentifier2(out t3))
                {
                    return false;
                }
                result.ThirdPart = t3;
                break;
            case Parser.TSQL.Base.TokenId.With:
                Advance();
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Name))
                {
                    return false;
                }
                // For WITH, the type is set only after NAME is matched. The new name after = is
                // stored in FourthPart.
                result.SetRoleType(Parser.TSQL.Base.AlterRoleType.WithName);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                SimpleName t4;
                if (!ParseIdentifier2(out t4))
                {
                    return false;
                }
                result.FourthPart = t4;
                break;
            default:
                return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a route change. The route name, stored in IndexName, must be followed by WITH and at
    /// least one route item. Items are separated by commas and appended to IndexItems in source
    /// order.
    /// </summary>
    private bool ParseAlterRoute(out AlterIndexStatement3 result)
    {
        result = new AlterIndexStatement3(LookAheadToken.TextRange);
        Advance();
        SimpleName t0;
        if (!ParseIdentifier2(out t0))
        {
            return false;
        }
        result.IndexName = t0;
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.With))
        {
            return false;
        }
        AlterRouteNode t1;
        if (!ParseAlterRouteItem(out t1))
        {
            return false;
        }
        result.IndexItems.Add(t1);
        // Each comma must be followed by another item. The first token that is not a comma ends
        // the list and is left for the caller.
        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            AlterRouteNode t2;
            if (!ParseAlterRouteItem(out t2))
            {
                return false;
            }
            result.IndexItems.Add(t2);
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one route item of the form KEYWORD = value. The node starts at the item keyword,
    /// which the switch reads without consuming, so an unknown keyword is left in place on failure.
    /// </summary>
    private bool ParseAlterRouteItem(out AlterRouteNode result)
    {
        result = new AlterRouteNode(LookAheadToken.TextRange);
        var id = GetLookAheadTokenKind();
        switch (id)
        {
            case Parser.TSQL.Base.TokenId.Service_Name:
                Advance();
                result.SetItemType(Parser.TSQL.Base.AlterRouteItemType.ServiceName);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                QuotedStringLiteral t5;
                if (!ParseStringLiteral(out t5))
                {
                    return false;
                }
                // SERVICE_NAME stores its string in Status, BROKER_INSTANCE in Port, ADDRESS in
                // Address and MIRROR_ADDRESS in Priority.
                result.Status = t5;
                break;
            case Parser.TSQL.Base.TokenId.Broker_Instance:
                Advance();
                result.SetItemType(Parser.TSQL.Base.AlterRouteItemType.BrokerInstance);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                QuotedStringLiteral t6;
                if (!ParseStringLiteral(out t6))
                {
                    return false;
                }
                result.Port = t6;
                break;
            case Parser.TSQL.Base.TokenId.Lifetime:
                Advance();
                result.SetItemType(Parser.TSQL.Base.AlterRouteItemType.Lifetime);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                SqlExpression t7;
                // LIFETIME is the only item whose value is a general expression rather than a
                // string literal, and it is stored in RouteName.
                if (!ParseBooleanExpression(out t7))
                {
                    return false;
                }
                result.RouteName = t7;
                break;
            case Parser.TSQL.Base.TokenId.Address:
                Advance();
                result.SetItemType(Parser.TSQL.Base.AlterRouteItemType.Address);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                QuotedStringLiteral t8;
                if (!ParseStringLiteral(out t8))
                {
                    return false;
                }
                result.Address = t8;
                break;
            case Parser.TSQL.Base.TokenId.Mirror_Address:
                Advance();
                result.SetItemType(Parser.TSQL.Base.AlterRouteItemType.MirrorAddress);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                QuotedStringLiteral t9;
                if (!ParseStringLiteral(out t9))
                {
                    return false;
                }
                result.Priority = t9;
                break;
            default:
                return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one property-list item of the form KEYWORD = value. PROPERTY_SET_GUID takes a string
    /// stored in Target, PROPERTY_INT_ID takes a number stored in Property, and
    /// PROPERTY_DESCRIPTION takes a string stored in Option. One call reads exactly one item.
    /// </summary>
    private bool ParseAlterSearchPropertyListAddItem(out SearchPropertyAlter result)
    {
        result = new SearchPropertyAlter(LookAheadToken.TextRange);
        var id = GetLookAheadTokenKind();
        switch (id)
        {
            case Parser.TSQL.Base.TokenId.Property_Set_Guid:
                Advance();
                result.SetAlterType(Parser.TSQL.Base.AlterSearchPropertyListAddItemType.SetGuid);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                QuotedStringLiteral t5;
                if (!ParseStringLiteral(out t5))
                {
                    return false;
                }
                result.Target = t5;
                break;
            case Parser.TSQL.Base.TokenId.Property_Int_Id:
                Advance();
                result.SetAlterType(Parser.TSQL.Base.AlterSearchPropertyListAddItemType.IntId);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                NumericLiteral t6;
                if (!ParseTokenValue(out t6))
                {
                    return false;
                }
                result.Property = t6;
                break;
            case Parser.TSQL.Base.TokenId.Property_Description:
                Advance();
                result.SetAlterType(Parser.TSQL.Base.AlterSearchPropertyListAddItemType.Description);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                QuotedStringLiteral t7;
                if (!ParseStringLiteral(out t7))
                {
                    return false;
                }
                result.Option = t7;
                break;
            default:
                return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a property-list change as a multipart name, stored in Table, followed by one or more
    /// options read by ParseSequenceOption. The options have no separators: the loop continues
    /// while SequenceOptionStart, indexed by the lookahead token id, has a nonzero entry. Two
    /// options written back to back give two Constraints entries, and a name with no option fails
    /// on the first call.
    /// </summary>
    private bool ParseAlterSequence(out ConstraintListStatement result)
    {
        var t0 = LookAheadToken;
        result = new ConstraintListStatement(t0.TextRange);
        Advance();
        FullyQualifiedNameNode t1;
        if (!ParseMultipartName(out t1))
        {
            return false;
        }
        result.Table = t1;
        SequenceOptions t2;
        if (!ParseSequenceOption(out t2))
        {
            return false;
        }
        result.Constraints.Add(t2);
        // The table is checked before each further option, so the first token it does not admit
        // ends the list without consuming anything.
        while (SequenceOptionStart[(int)LookAheadToken.Id] != 0)
        {
            SequenceOptions t3;
            if (!ParseSequenceOption(out t3))
            {
                return false;
            }
            result.Constraints.Add(t3);
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
}
