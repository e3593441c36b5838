/*
 * Parses Transact-SQL ALTER statements into syntax tree nodes by recursive descent over a shared
 * lookahead token. Each statement routine creates its node starting at the current token, skips
 * one token for ALTER (except the procedure routine, which checks a keyword set first), reads the
 * object name, and then branches on the kind of the next token. Helpers such as
 * ParseLoginSetOption, ParseRouteItem and ParseSearchPropertyItem parse a single list element; the
 * statement routines call them in comma-driven loops. A routine returns false on the first token
 * that does not fit and does not rewind the tokens it already consumed. On success it sets
 * EndOffset from Token, the last consumed token, so the node's range ends at the final token of
 * the statement.
 */
#pragma warning disable CS0168

using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed partial class
    TSqlClauseParser : TSqlSemanticLookahead
                               {

#region Alter_Fulltext_Stoplist
/// <summary>
/// Accepts NAME ADD 'word' LANGUAGE 'lang', NAME DROP 'word' ALL [LANGUAGE 'lang'], or NAME DROP
/// 'word' LANGUAGE 'lang'. Only one token is skipped before the name is read.
/// </summary>
private bool ParseAlterFulltextStoplist(out AlterFulltextStoplistStatement node)
{
    // The first token is saved so that the node's text range starts at it rather than at the name.
    var init = LookAheadToken;
    node = new AlterFulltextStoplistStatement(init.TextRange);
    Advance(); // ALTER

    if (!ParseObjectNameToken(out var stoplistName) )
        return false;

    node.StoplistName = stoplistName;
    // The token after the name picks the action. Any other token fails before anything more is
    // consumed.
    var kind = GetLookAheadTokenKind(); // Typ_Alter_Fulltext_Stoplist
    switch (kind)
    {
        case TokenId.Add: // Alter_Fulltext_Stoplist: 'Add'
            Advance(); // 'Add'
            node.SetStoplistType(AlterFulltextStoplistType.Add);

            // In the ADD form the stopword string goes into LanguageOption and the language string
            // goes into TargetOption. Code that reads the node must look in those properties.
            if (!ParseStringOperand(out var stopword) ) // string
                return false;

            node.LanguageOption = stopword;
            if (!TryConsumeToken(TokenId.Language) ) // 'Language'
                return false;

            if (!ParseStringOperand(out var language) ) // string
                return false;

            node.TargetOption = language;
            break;
        case TokenId.Drop: // Alter_Fulltext_Stoplist: 'Drop'
            Advance(); // 'Drop'
            node.SetStoplistType(AlterFulltextStoplistType.Drop);

            // In the DROP form a string is required first, and only then does ALL or LANGUAGE
            // choose the drop type. The string is kept in SourceOption.
            if (!ParseStringOperand(out var text) ) // string
                return false;

            node.SourceOption = text;
            var dropKind = GetLookAheadTokenKind(); // Typ_Alter_Fulltext_Stoplist_Drop
            switch (dropKind)
            {
                case TokenId.All: // Typ_Alter_Fulltext_Stoplist_Drop: 'ALL'
                    Advance(); // 'ALL'
                    node.SetStoplistDropType(AlterFulltextStoplistDropType.All);

                    // ALL alone completes the statement. If LANGUAGE follows, the drop type is
                    // changed to AllLanguage and a string becomes required. For example, DROP 'x'
                    // ALL LANGUAGE 'English' ends with type AllLanguage and OwnerOption holding
                    // 'English'.
                    if (GetLookAheadTokenKind() != TokenId.Language)
                        break;

                    Advance(); // 'Language'
                    node.SetStoplistDropType(AlterFulltextStoplistDropType.AllLanguage);
                    if (!ParseStringOperand(out text) ) // string
                        return false;

                    node.OwnerOption = text;
                    break;
                // Both language-bearing drop forms store the language string in OwnerOption, so
                // the drop type is what tells them apart.
                case TokenId.Language: // Typ_Alter_Fulltext_Stoplist_Drop: 'Language'
                    Advance(); // 'Language'
                    node.SetStoplistDropType(AlterFulltextStoplistDropType.Language);

                    if (!ParseStringOperand(out text) ) // string
                        return false;

                    node.OwnerOption = text;
                    break;
                default:
                    return false;
            }
            break;
        default:
            return false;
    }

    // Token is the last consumed token here, so the node's range ends after the final string.
    node.EndOffset = Token.EndOffset;
    return true;
}
#endregion

#region Alter_Index
/// <summary>
/// Accepts a name or ALL, then ON and a table name, then exactly one action: REBUILD, DISABLE,
/// REORGANIZE, SET, RESUME, PAUSE or ABORT. Instead of an action, a WITH XMLNAMESPACES string list
/// is also accepted.
/// </summary>
private bool ParseAlterIndex(out AlterIndexStatement node)
{
    var init = LookAheadToken;
    node = new AlterIndexStatement(init.TextRange);
    Advance(); // ALTER

    FullyQualifiedNameNode target;
    // Alter_Index
    if (AheadIsIdentifier())
    {
        // The identifier before ON is stored in TableName. When ALL is written instead, TableName
        // stays null.
        if (!ParseObjectNameToken(out var name) )
            return false;

        node.TableName = name;
    }
    else if (GetLookAheadTokenKind() != TokenId.All)
    {
        return false;
    }
    else
    {
        if (!TryConsumeToken(TokenId.All) ) // 'ALL'
            return false;
    }

    if (!TryConsumeToken(TokenId.On) ) // 'ON'
        return false;

    // The possibly qualified name after ON is stored in IndexName.
    if (!ParseColumnReference(out target) ) // complete_table_name
        return false;

    node.IndexName = target;
    {
        // The first-set table is indexed by token id, and a nonzero entry means the lookahead can
        // start one of the actions in the switch below. If it cannot, only the WITH XMLNAMESPACES
        // form is left to try.
        if (AlterIndexActionFirstSet[(int)LookAheadToken.Id] != 0)
        {
            var action = GetLookAheadTokenKind(); // Typ_Alter_Index_package
            switch (action)
            {
                case TokenId.Rebuild: // Typ_Alter_Index_package: 'Rebuild'
                    Advance(); // 'Rebuild'
                    // The type is set before any PARTITION clause is seen, so a plain REBUILD is
                    // also typed RebuildPartition.
                    node.SetAlterIndexType(AlterIndexType.RebuildPartition);

                    if (GetLookAheadTokenKind() == TokenId.Partition)
                    {
                        Advance(); // 'Partition'
                        if (!TryConsumeToken(TokenId.Equality) ) // '='
                            return false;

                        var partitionKind = GetLookAheadTokenKind(); // Typ_Alter_Index_package
                        // PARTITION = ALL consumes ALL but stores nothing, so FromPartition stays
                        // null. An integer literal is stored in FromPartition. Any other token
                        // fails.
                        switch (partitionKind)
                        {
                            case TokenId.All: // Typ_Alter_Index_package: 'All'
                                Advance(); // 'All'
                                break;
                            case TokenId.IntegerLiteral: // Typ_Alter_Index_package
                                if (!ParseIdentifierToken(out NumericLiteral partition) )
                                    return false;

                                node.FromPartition = partition;
                                break;
                            default:
                                return false;
                        }
                    }

                    if (GetLookAheadTokenKind() != TokenId.With)
                        break;

                    Advance(); // 'With'
                    if (!TryConsumeToken(TokenId.OpenParen) ) // '('
                        return false;

                    // Rebuild_Index_Option
                    if (node.FromPartition is not null) // rebuild_index_option_with_partition
                    {
                        if (!ParseRebuildPartitionOption(out var setting) ) // Rebuild_Index_Option
                            return false;

                        node.Settings.Add(setting);
                        while (GetLookAheadTokenKind() == TokenId.Comma) // ','
                        {
                            Advance(); // ','
                            if (!ParseRebuildPartitionOption(out var nextSetting) ) // Rebuild_Index_Option
                                return false;

                            node.Settings.Add(nextSetting);
                        }
                    }
                    else
                    {
                        // At least one option must start inside the parentheses. An empty WITH ()
                        // fails at this check.
                        if (RebuildIndexOptionFirstSet[(int)LookAheadToken.Id] != 0)
                        {
                            if (!ParseRebuildIndexOption(out var option) ) // Rebuild_Index_Option_without_Partition
                                return false;

                            node.Options.Add(option);
                            while (GetLookAheadTokenKind() == TokenId.Comma) // ','
                            {
                                Advance(); // ','
                                if (!ParseRebuildIndexOption(out var nextOption) ) // Rebuild_Index_Option_without_Partition
                                    return false;

                                node.Options.Add(nextOption);
                            }
                        }
                        else
                        {
                            return false;
                        }
                    }
                    // After the last comma-separated option, a closing parenthesis is required or
                    // the statement fails.
                    if (!TryConsumeToken(TokenId.CloseParen) ) // ')'
                        return false;

                    break;
                case TokenId.Disable: // Typ_Alter_Index_package: 'Disable'
                    Advance(); // 'Disable'
                    node.SetAlterIndexType(AlterIndexType.Disable);
                    break;
                case TokenId.Reorganize: // Typ_Alter_Index_package: 'Reorganize'
                    {
                        Advance(); // 'Reorganize'
                        node.SetAlterIndexType(AlterIndexType.Reorganize);

                        // This local is only assigned when PARTITION is present.
                        NumericLiteral reorganizePartition;
                        if (GetLookAheadTokenKind() == TokenId.Partition)
                        {
                            Advance(); // 'Partition'
                            if (!TryConsumeToken(TokenId.Equality) ) // '='
                                return false;

                            // The REORGANIZE partition number goes into ToPartition, whereas
                            // REBUILD uses FromPartition.
                            if (!ParseIdentifierToken(out reorganizePartition) )
                                return false;

                            node.ToPartition = reorganizePartition;
                        }

                        // WITH is optional after REORGANIZE. Without it, the action ends after the
                        // keyword or the partition clause.
                        if (GetLookAheadTokenKind() != TokenId.With)
                            break;
                        Advance(); // 'WITH'
                        if (!TryConsumeToken(TokenId.OpenParen) ) // '('
                            return false;

                        // Only one reorganize option is read inside the parentheses. A comma after
                        // it makes the closing-parenthesis check fail. The option is stored in
                        // Filter.
                        if (!ParseReorganizeIndexOption(out ReorganizeIndexOptionNode reorganizeOption) ) // Reorganize_Index_Option
                            return false;

                        node.Filter = reorganizeOption;
                        if (!TryConsumeToken(TokenId.CloseParen) ) // ')'
                            return false;

                        break;
                    }
                case TokenId.Set: // Typ_Alter_Index_package: 'Set'
                    Advance(); // 'Set'
                    node.SetAlterIndexType(AlterIndexType.SetOption);

                    // SET requires parentheses holding at least one option. The options are
                    // collected in Constraints.
                    if (!TryConsumeToken(TokenId.OpenParen) ) // '('
                        return false;

                    if (!ParseIndexOption(out SetIndexOptionsNode indexOption) ) // Index_Option
                        return false;

                    node.Constraints.Add(indexOption);
                    while (GetLookAheadTokenKind() == TokenId.Comma) // ','
                    {
                        Advance(); // ','
                        if (!ParseIndexOption(out SetIndexOptionsNode nextIndexOption) ) // Index_Option
                            return false;

                        node.Constraints.Add(nextIndexOption);
                    }
                    if (!TryConsumeToken(TokenId.CloseParen) ) // ')'
                        return false;

                    break;
                case TokenId.Resume: // Typ_Alter_Index_package: 'Resume'
                    {
                        Advance(); // 'Resume'
                        node.SetAlterIndexType(AlterIndexType.Resume);

                        // WITH is optional after RESUME. When it is present, the resumable options
                        // are collected in Columns.
                        if (GetLookAheadTokenKind() != TokenId.With)
                            break;
                        Advance(); // 'WITH'
                        if (!TryConsumeToken(TokenId.OpenParen) ) // '('
                            return false;

                        if (!ParseResumableIndexOption(out ResumableIndexOptionNode resumeOption) ) // Resumable_Index_Option
                            return false;

                        node.Columns.Add(resumeOption);
                        while (GetLookAheadTokenKind() == TokenId.Comma) // ','
                        {
                            Advance(); // ','
                            if (!ParseResumableIndexOption(out ResumableIndexOptionNode nextResumeOption) ) // Resumable_Index_Option
                                return false;

                            node.Columns.Add(nextResumeOption);
                        }
                        if (!TryConsumeToken(TokenId.CloseParen) ) // ')'
                            return false;

                        break;
                    }
                case TokenId.Pause: // Typ_Alter_Index_package: 'Pause'
                    Advance(); // 'Pause'
                    node.SetAlterIndexType(AlterIndexType.Pause);
                    break;
                case TokenId.Abort: // Typ_Alter_Index_package: 'Abort'
                    Advance(); // 'Abort'
                    node.SetAlterIndexType(AlterIndexType.Abort);
                    break;
                default:
                    return false;
            }
        }
        else if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // 'With'

            if (!TryConsumeToken(TokenId.Xmlnamespaces) ) // 'XMLNAMESPACES'
                return false;

            node.SetAlterIndexType(AlterIndexType.XmlNamespaces);
            if (!TryConsumeToken(TokenId.OpenParen) ) // '('
                return false;

            if (!ParseStringOperand(out var xmlNamespace) ) // string
                return false;

            // The first string is required. Further strings are read only while a comma follows.
            node.Partitions.Add(xmlNamespace);
            while (GetLookAheadTokenKind() == TokenId.Comma) // ','
            {
                Advance(); // ','
                if (!ParseStringOperand(out var nextXmlNamespace) ) // string
                    return false;

                node.Partitions.Add(nextXmlNamespace);
            }
            if (!TryConsumeToken(TokenId.CloseParen) ) // ')'
                return false;
        }
        else
        {
            return false;
        }
    }

    node.EndOffset = Token.EndOffset;
    return true;
}
#endregion

#region Alter_Login
/// <summary>
/// Accepts a login name followed by ENABLE, DISABLE, WITH and an option list, ADD CREDENTIAL name,
/// or DROP CREDENTIAL name.
/// </summary>
private bool ParseAlterLogin(out AlterLoginStatement node)
{
    var init = LookAheadToken;
    node = new AlterLoginStatement(init.TextRange);
    Advance(); // ALTER

    if (!ParseObjectNameToken(out var loginName) )
        return false;

    node.LoginName = loginName;
    var kind = GetLookAheadTokenKind(); // Alter_Login
    switch (kind)
    {
        case TokenId.Enable: // Alter_Login: 'Enable'
            Advance(); // 'Enable'
            node.SetLoginType(AlterLoginType.Enable);
            break;
        case TokenId.Disable: // Alter_Login: 'Disable'
            Advance(); // 'Disable'
            node.SetLoginType(AlterLoginType.Disable);
            break;
        // WITH needs at least one option. Each option becomes its own AlterLoginStatement2 from
        // ParseLoginSetOption, and the loop continues while a comma follows. For example, WITH
        // NAME = x, CHECK_POLICY = ON adds two entries to Options.
        case TokenId.With: // Alter_Login: 'With' login_set_option_comma
            Advance(); // 'With'
            node.SetLoginType(AlterLoginType.WithSetOption);
            if (!ParseLoginSetOption(out var option) ) // login_set_option
                return false;

            node.Options.Add(option);
            while (GetLookAheadTokenKind() == TokenId.Comma) // ','
            {
                Advance(); // ','
                if (!ParseLoginSetOption(out var nextOption) ) // login_set_option
                    return false;

                node.Options.Add(nextOption);
            }
            break;
        // CREDENTIAL must follow ADD before the type is set. The added credential name is stored
        // in NewName.
        case TokenId.Add: // Alter_Login: 'Add' 'CREDENTIAL'
            Advance(); // 'Add'
            if (!TryConsumeToken(TokenId.Credential) ) // 'CREDENTIAL'
                return false;

            node.SetLoginType(AlterLoginType.AddCredential);

            if (!ParseObjectNameToken(out var addedCredential) )
                return false;

            node.NewName = addedCredential;
            break;
        case TokenId.Drop: // Alter_Login: 'Drop' 'CREDENTIAL'
            Advance(); // 'Drop'
            if (!TryConsumeToken(TokenId.Credential) ) // 'CREDENTIAL'
                return false;

            // The dropped credential name is stored in NewPassword rather than NewName.
            node.SetLoginType(AlterLoginType.DropCredential);

            if (!ParseObjectNameToken(out var droppedCredential) )
                return false;

            node.NewPassword = droppedCredential;
            break;
        default:
            return false;
    }

    node.EndOffset = Token.EndOffset;
    return true;
}
#endregion

#region Login_Set_Option
/// <summary>
/// Parses one option of the login WITH list, starting at the option keyword. Separating commas are
/// consumed by the caller, not here.
/// </summary>
private bool ParseLoginSetOption(out AlterLoginStatement2 node)
{
    node = new AlterLoginStatement2(LookAheadToken.TextRange);

    var kind = GetLookAheadTokenKind(); // Typ_Login_Set_Option

    switch (kind)
    {
        case TokenId.Password: // Typ_Login_Set_Option: 'Password' '='
            Advance(); // 'Password'
            // PASSWORD = value can be followed by either OLD_PASSWORD = string or a run of
            // MUST_CHANGE and UNLOCK options, but not both.
            node.SetOptionType(AlterLoginSetOptionType.Password);

            if (!TryConsumeToken(TokenId.Equality) ) // '='
                return false;

            // A hexadecimal literal must be followed by HASHED and is stored in KeyOption. A
            // quoted string is stored in Password. Any other value token fails.
            var passwordKind = GetLookAheadTokenKind();
            switch (passwordKind)
            {
                case TokenId.HexIntegerLiteral: // Typ_Login_Set_Option: hexadecimal
                    if (!ParseStringLiteralToken(out NamedNode3 hashedPassword) ) // hexadecimal
                        return false;

                    node.KeyOption = hashedPassword;
                    if (!TryConsumeToken(TokenId.Hashed) ) // 'HASHED'
                        return false;

                    break;
                case TokenId.StringLiteral: // Typ_Login_Set_Option: string
                    if (!ParseStringOperand(out QuotedStringLiteral password) ) // string
                        return false;

                    node.Password = password;
                    break;
                default:
                    return false;
            }

            // The suffix is parsed only when the next token is in LoginPasswordSuffixFirstSet.
            // Otherwise the option ends after the password value.
            if (LoginPasswordSuffixFirstSet[(int)LookAheadToken.Id] != 0)
            {
                if (GetLookAheadTokenKind() == TokenId.Old_Password) // 'Old_Password'
                {
                    Advance(); // 'Old_Password'
                    if (!TryConsumeToken(TokenId.Equality) ) // '='
                        return false;

                    if (!ParseStringOperand(out var oldPassword) ) // string
                        return false;

                    // The OLD_PASSWORD string is kept in Amount.
                    node.Amount = oldPassword;
                }
                else
                {
                    var optionKind = GetLookAheadTokenKind();
                    // If the lookahead is in the suffix first set but is neither MUST_CHANGE nor
                    // UNLOCK, the option fails.
                    if (optionKind != TokenId.Must_Change && optionKind != TokenId.Unlock)
                        return false;

                    // ParsePasswordOption runs at least once and repeats while MUST_CHANGE or
                    // UNLOCK follows, with no commas between them. For example, PASSWORD = 'p'
                    // MUST_CHANGE UNLOCK yields two password options.
                    do
                    {
                        if (!ParsePasswordOption(out PasswordOptionNode passwordOption) ) // password_option
                            return false;

                        node.Options.Add(passwordOption);
                        optionKind = GetLookAheadTokenKind();
                    } while (optionKind == TokenId.Must_Change || optionKind == TokenId.Unlock);
                }
            }
            break;
        // Each remaining option keeps its value in a differently named property. DEFAULT_DATABASE
        // goes to OldName, DEFAULT_LANGUAGE to NewName, NAME to Credential, CHECK_POLICY to
        // EnableOption, CHECK_EXPIRATION to DisableOption, and CREDENTIAL to Certificate.
        case TokenId.Default_Database: // Typ_Login_Set_Option: 'Default_Database' '=' complete_database_name
            Advance(); // 'Default_Database'
            node.SetOptionType(AlterLoginSetOptionType.DefaultDatabase);

            if (!TryConsumeToken(TokenId.Equality) ) // '='
                return false;

            if (!ParseObjectNameToken(out SimpleName defaultDatabase) ) // complete_database_name
                return false;

            node.OldName = defaultDatabase;
            break;
        case TokenId.Default_Language: // Typ_Login_Set_Option: 'Default_Language' '='
            Advance(); // 'Default_Language'
            node.SetOptionType(AlterLoginSetOptionType.DefaultLanguage);

            if (!TryConsumeToken(TokenId.Equality) ) // '='
                return false;

            if (!ParseObjectNameToken(out SimpleName defaultLanguage) )
                return false;

            node.NewName = defaultLanguage;
            break;
        case TokenId.Name: // Typ_Login_Set_Option: 'Name' '='
            Advance(); // 'Name'
            node.SetOptionType(AlterLoginSetOptionType.Name);

            if (!TryConsumeToken(TokenId.Equality) ) // '='
                return false;

            if (!ParseObjectNameToken(out SimpleName newName) )
                return false;

            node.Credential = newName;
            break;
        case TokenId.Check_Policy: // Typ_Login_Set_Option: 'Check_Policy' '=' off_on
            Advance(); // 'Check_Policy'
            node.SetOptionType(AlterLoginSetOptionType.CheckPolicy);

            if (!TryConsumeToken(TokenId.Equality) ) // '='
                return false;

            // ParseOnOffOption reads the ON or OFF value after the equals sign.
            if (!ParseOnOffOption(out OnOffOptionNode checkPolicy) ) // off_on
                return false;

            node.EnableOption = checkPolicy;
            break;
        case TokenId.Check_Expiration: // Typ_Login_Set_Option: 'Check_Expiration' '=' off_on
            Advance(); // 'Check_Expiration'
            node.SetOptionType(AlterLoginSetOptionType.CheckExpiration);

            if (!TryConsumeToken(TokenId.Equality) ) // '='
                return false;

            if (!ParseOnOffOption(out OnOffOptionNode checkExpiration) ) // off_on
                return false;

            node.DisableOption = checkExpiration;
            break;
        case TokenId.Credential: // Typ_Login_Set_Option: 'Credential' '=' credential_name
            Advance(); // 'Credential'
            node.SetOptionType(AlterLoginSetOptionType.Credential);

            if (!TryConsumeToken(TokenId.Equality) ) // '='
                return false;

            if (!ParseObjectNameToken(out SimpleName credential) ) // credential_name
                return false;

            node.Certificate = credential;
            break;
        // NO must be followed by CREDENTIAL. This option carries no value, only its type.
        case TokenId.No: // Typ_Login_Set_Option: 'No' 'CREDENTIAL'
            Advance(); // 'No'
            if (!TryConsumeToken(TokenId.Credential) ) // 'CREDENTIAL'
                return false;

            node.SetOptionType(AlterLoginSetOptionType.NoCredential);
            break;
        default:
            return false;
    }

    node.EndOffset = Token.EndOffset;
    return true;
}
#endregion

#region Alter_Procedure
/// <summary>
/// Accepts a keyword from AlterProcedureKeywordSet, a qualified name, an optional ';number', an
/// optional parameter list, optional WITH options, optional FOR REPLICATION, AS, and then an
/// optional body.
/// </summary>
private bool ParseAlterProcedure(out CompoundStatement8 node)
{
    node = new CompoundStatement8(LookAheadToken.TextRange);
    {
        // Unlike the other routines, the first token is checked against a keyword set and the
        // routine fails before consuming anything if it does not match.
        if (GetLookAheadTokenKind() is TokenId.Proc or TokenId.Procedure)
        {
            Advance();
        }
        else
        {
            return false;
        }
    }

    if (!ParseColumnReference(out FullyQualifiedNameNode procedureName) ) // complete_table_name
        return false;

    node.Header = procedureName;
    // A semicolon directly after the name introduces a procedure number, which is stored in
    // Condition.
    if (GetLookAheadTokenKind() == TokenId.Semicolon)
    {
        Advance(); // ';'
        if (!ParseIdentifierToken(out NumericLiteral number) )
            return false;

        node.Condition = number;
    }

    // A local variable starts a bare parameter list. An opening parenthesis starts a parenthesized
    // list that needs at least one parameter and a closing parenthesis. Any other token means
    // there are no parameters.
    switch (GetLookAheadTokenKind())
    {
        case TokenId.LocalVar:
            if (!ParseParameterDeclaration(out OptionFlagsNode parameter) )
                return false;

            node.Clauses.Add(parameter);
            while (GetLookAheadTokenKind() == TokenId.Comma) // ','
            {
                Advance(); // ','
                if (!ParseParameterDeclaration(out OptionFlagsNode nextParameter) )
                    return false;

                node.Clauses.Add(nextParameter);
            }
            break;
        case TokenId.OpenParen:
            Advance(); // '('
            if (!ParseParameterDeclaration(out OptionFlagsNode firstParameter) )
                return false;

            node.Clauses.Add(firstParameter);
            while (GetLookAheadTokenKind() == TokenId.Comma) // ','
            {
                Advance(); // ','
                if (!ParseParameterDeclaration(out OptionFlagsNode followingParameter) )
                    return false;

                node.Clauses.Add(followingParameter);
            }
            if (!TryConsumeToken(TokenId.CloseParen) ) // ')'
                return false;

            break;
    }

    // WITH is still the lookahead when ParseProcedureOptionList is called, so that routine is
    // expected to consume it.
    if (GetLookAheadTokenKind() == TokenId.With)
    {
        if (!ParseProcedureOptionList(out OptionListNode2 options) )
            return false;

        node.Body = options;
    }

    if (GetLookAheadTokenKind() == TokenId.For)
    {
        Advance(); // 'For'
        if (!TryConsumeToken(TokenId.Replication) ) // 'Replication'
            return false;

        // SetChecked(true) records FOR REPLICATION, and REPLICATION must follow FOR.
        node.SetChecked(true);
    }

    if (!TryConsumeToken(TokenId.As) ) // 'As'
        return false;

    // BEGIN followed by TRAN or TRANSACTION is not counted as a block start. Such input can still
    // enter the body through the first set and reach the statement-list branch.
    bool atomicBlockAhead = AheadIsTokenSequence(TokenId.Begin, TokenId.Atomic);
    bool blockAhead = AheadIsTokenSequence(TokenId.Begin)
        && !AheadSecondIsAnyOf(new[] { TokenId.Tran, TokenId.Transaction });
    // A lone semicolon counts as a body only when HasNoTrailingStatement reports that nothing
    // follows it.
    bool emptyBodyAhead = AheadIsTokenSequence(TokenId.Semicolon) && HasNoTrailingStatement();

    // If none of these tests holds, no body is parsed and the statement still succeeds, ending at
    // AS.
    if (ProcedureBodyStartTokens[(int)LookAheadToken.Id] != 0 || atomicBlockAhead || blockAhead || emptyBodyAhead)
    {
        // BEGIN ATOMIC has to be tested before plain BEGIN, because blockAhead is also true for
        // BEGIN ATOMIC. Swapping the two tests would send atomic blocks to ParseStatementBlock.
        if (AheadIsTokenSequence(TokenId.Begin, TokenId.Atomic))
        {
            if (!ParseAtomicBlock(out StatementAndBlockNode atomicBlock) )
                return false;

            node.Statements.Add(atomicBlock);
        }
        else if (AheadIsTokenSequence(TokenId.Begin) && !AheadSecondIsAnyOf(new[] { TokenId.Tran, TokenId.Transaction }))
        {
            if (!ParseStatementBlock(out StatementBlock3 block) )
                return false;

            node.Statements.Add(block);
        }
        else if (StatementStartTokens[(int)LookAheadToken.Id] != 0
            || AheadIsTokenSequence(TokenId.Semicolon) && HasNoTrailingStatement())
        {
            if (!ParseStatementList(out List<Parser.TSQL.Base.Ast.Statement> statements) )
                return false;

            node.Statements.AddRange(statements);
        }
        else if (GetLookAheadTokenKind() == TokenId.External)
        {
            Advance(); // 'External'
            if (!TryConsumeToken(TokenId.Name) ) // 'Name'
                return false;

            if (!ParseObjectNameToken(out SimpleName assemblyName) )
                return false;

            node.First = assemblyName;
            if (!TryConsumeToken(TokenId.Dot) ) // '.'
                return false;

            if (!ParseObjectNameToken(out SimpleName className) )
                return false;

            node.Second = className;
            if (!TryConsumeToken(TokenId.Dot) ) // '.'
                return false;

            if (!ParseObjectNameToken(out SimpleName methodName) )
                return false;

            node.Third = methodName;
        }
        else
        {
            // The lookahead passed the body entry test but matched none of these forms, so the
            // statement fails.
            return false;
        }
    }

    node.EndOffset = Token.EndOffset;
    return true;
}
#endregion

#region Alter_Queue
/// <summary>
/// Accepts a queue name followed either by WITH and one or more comma-separated settings, or by a
/// single action. Each form sets its own AlterQueueType.
/// </summary>
private bool ParseAlterQueue(out AlterQueueStatement node)
{
    node = new AlterQueueStatement(LookAheadToken.TextRange);
    Advance(); // ALTER

    if (!ParseObjectNameToken(out var queueName) )
        return false;

    node.QueueName = queueName;
    if (GetLookAheadTokenKind() == TokenId.With)
    {
        Advance(); // With
        node.SetAlterQueueType(AlterQueueType.Settings);
        if (!ParseQueueSettingText(out QueueSettingsNode setting) ) // queue_setting
            return false;

        node.QueueOptions.Add(setting);
        while (GetLookAheadTokenKind() == TokenId.Comma) // ','
        {
            Advance(); // ','
            if (!ParseQueueSettingText(out QueueSettingsNode nextSetting) ) // queue_setting
                return false;

            node.QueueOptions.Add(nextSetting);
        }
    }
    else if (QueueActionFirstSet[(int)LookAheadToken.Id] != 0)
    {
        if (!ParseQueueAction(out QueueAlterStatement action) ) // queue_action
            return false;

        node.Target = action;
        node.SetAlterQueueType(AlterQueueType.Action);
    }
    else
    {
        return false;
    }
    node.EndOffset = Token.EndOffset;
    return true;
}
#endregion

#region Alter_Resource_Governor
/// <summary>
/// Accepts exactly one form: DISABLE, RECONFIGURE, RESET STATISTICS, or WITH followed by one
/// parenthesized setting.
/// </summary>
private bool ParseAlterResourceGovernor(out AlterResourceGovernorStatement node)
{
    node = new AlterResourceGovernorStatement(LookAheadToken.TextRange);
    Advance(); // ALTER

    {
        var kind = GetLookAheadTokenKind(); // Typ_Alter_Resource_Governor
        switch (kind)
        {
            case TokenId.Disable: // Typ_Alter_Resource_Governor: 'Disable'
                Advance(); // 'Disable'
                node.SetResourceGovernorType(AlterResourceGovernorType.Disable);
                break;
            case TokenId.Reconfigure: // Typ_Alter_Resource_Governor: 'Reconfigure'
                Advance(); // 'Reconfigure'
                node.SetResourceGovernorType(AlterResourceGovernorType.Reconfigure);
                break;
            case TokenId.Reset: // Typ_Alter_Resource_Governor: 'Reset' 'Statistics'
                Advance(); // 'Reset'
                // STATISTICS is required after RESET, and the type is set only after it has been
                // consumed.
                if (!TryConsumeToken(TokenId.Statistics) ) // 'Statistics'
                    return false;

                node.SetResourceGovernorType(AlterResourceGovernorType.ResetStatistics);
                break;
            case TokenId.With: // Typ_Alter_Resource_Governor: 'With'
                Advance(); // 'With'
                if (!TryConsumeToken(TokenId.OpenParen) ) // '('
                    return false;

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Classifier_Function: // Alter_Resource_Governor_With: 'Classifier_Function' '=' complete_function_name | 'NULL'
                        Advance(); // 'Classifier_Function'
                        node.SetResourceGovernorType(AlterResourceGovernorType.WithClassifierFunction);
                        if (!TryConsumeToken(TokenId.Equality) ) // '='
                            return false;

                        // A function name is accepted when its first token is in
                        // ClassifierFunctionFirstSet or is an identifier, and it is stored in
                        // Name. NULL is consumed without storing anything, so Name stays null and
                        // only the type records the setting.
                        if (ClassifierFunctionFirstSet[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier()) // complete_function_name
                        {
                            if (!ParseColumnReference(out FullyQualifiedNameNode classifierFunction) )
                                return false;

                            node.Name = classifierFunction;
                        }
                        else if (GetLookAheadTokenKind() == TokenId.Null)
                        {
                            if (!TryConsumeToken(TokenId.Null))
                                return false;
                        }
                        else
                        {
                            return false;
                        }
                        break;
                    case TokenId.Max_Outstanding_Io_Per_Volume: // Alter_Resource_Governor_With: 'Max_Outstanding_Io_Per_Volume' '=' BIG_INT
                        Advance(); // 'Max_Outstanding_Io_Per_Volume'
                        node.SetResourceGovernorType(AlterResourceGovernorType.WithMaxOutstandingIoPerVolume);
                        if (!TryConsumeToken(TokenId.Equality) ) // '='
                            return false;

                        // The volume limit is parsed as a full expression through
                        // ParseOrExpression, not as a bare literal. It is stored in Classifier.
                        if (!ParseOrExpression(out SqlExpression ioLimit) ) // BIG_INT
                            return false;

                        node.Classifier = ioLimit;
                        break;
                    default:
                        return false;
                }

                // Only one setting is allowed inside the parentheses, so a comma after it fails at
                // this point.
                if (!TryConsumeToken(TokenId.CloseParen) ) // ')'
                    return false;

                break;
            default:
                return false;
        }
    }

    node.EndOffset = Token.EndOffset;
    return true;
}
#endregion

#region Alter_Resource_Pool
/// <summary>
/// Accepts a pool name or DEFAULT, followed by an optional WITH list of pool options. ALTER with a
/// name and nothing else succeeds.
/// </summary>
private bool ParseAlterResourcePool(out ValueListStatement node)
{
    node = new ValueListStatement(LookAheadToken.TextRange);
    Advance(); // ALTER

    if (AheadIsIdentifier())
    {
        if (!ParseObjectNameToken(out var poolName) )
            return false;

        node.Header = poolName;
    }
    else if (GetLookAheadTokenKind() == TokenId.Default)
    {
        if (!TryConsumeToken(TokenId.Default) ) // 'Default'
            return false;
    }
    else
    {
        return false;
    }

    if (GetLookAheadTokenKind() == TokenId.With)
    {
        Advance(); // 'WITH'
        if (!TryConsumeToken(TokenId.OpenParen) ) // '('
            return false;

        // The parentheses must hold at least one option. The options are collected in Items.
        if (!ParseResourcePoolOption(out ResourcePoolDefinition item) )
            return false;

        node.Items.Add(item);
        while (GetLookAheadTokenKind() == TokenId.Comma) // ','
        {
            Advance(); // ','
            if (!ParseResourcePoolOption(out ResourcePoolDefinition nextItem) )
                return false;

            node.Items.Add(nextItem);
        }
        if (!TryConsumeToken(TokenId.CloseParen) ) // ')'
            return false;
    }

    node.EndOffset = Token.EndOffset;
    return true;
}
#endregion

#region Alter_Role
/// <summary>
/// Accepts a role name, kept in FirstPart, followed by ADD MEMBER name, DROP MEMBER name, or WITH
/// NAME = name. The second name goes into SecondPart, ThirdPart or FourthPart depending on the
/// form.
/// </summary>
private bool ParseAlterRole(out AlterRoleStatement node)
{
    node = new AlterRoleStatement(LookAheadToken.TextRange);
    Advance(); // ALTER

    if (!ParseObjectNameToken(out var roleName) )
        return false;

    node.FirstPart = roleName;
    {
        var kind = GetLookAheadTokenKind(); // Typ_Alter_Role_package
        switch (kind)
        {
            case TokenId.Add: // Typ_Alter_Role_package: 'Add' 'Member'
                Advance(); // 'Add'
                node.SetRoleType(AlterRoleType.AddMember);
                if (!TryConsumeToken(TokenId.Member) ) // 'Member'
                    return false;

                if (!ParseObjectNameToken(out var addedMember) )
                    return false;

                node.SecondPart = addedMember;
                break;
            case TokenId.Drop: // Typ_Alter_Role_package: 'Drop' 'Member'
                Advance(); // 'Drop'
                node.SetRoleType(AlterRoleType.DropMember);
                if (!TryConsumeToken(TokenId.Member) ) // 'Member'
                    return false;

                if (!ParseObjectNameToken(out var droppedMember) )
                    return false;

                node.ThirdPart = droppedMember;
                break;
            case TokenId.With: // Typ_Alter_Role_package: 'WITH' 'NAME' '='
                // NAME must follow WITH, and the type is set only once NAME has been consumed.
                Advance(); // 'With'
                if (!TryConsumeToken(TokenId.Name) ) // 'Name'
                    return false;
                node.SetRoleType(AlterRoleType.WithName);
                if (!TryConsumeToken(TokenId.Equality) ) // '='
                    return false;

                if (!ParseObjectNameToken(out var newName) )
                    return false;

                node.FourthPart = newName;
                break;
            default:
                return false;
        }
    }
    node.EndOffset = Token.EndOffset;
    return true;
}
#endregion

#region Alter_Route
/// <summary>
/// WITH is required and must be followed by at least one route item. Items are separated by commas,
/// and the route name is stored in IndexName.
/// </summary>
private bool ParseAlterRoute(out AlterIndexStatement3 node)
{
    node = new AlterIndexStatement3(LookAheadToken.TextRange);
    Advance(); // ALTER

    if (!ParseObjectNameToken(out var routeName) )
        return false;

    node.IndexName = routeName;
    if (!TryConsumeToken(TokenId.With) ) // 'WITH'
        return false;

    if (!ParseRouteItem(out var item) ) // route_item_comma
        return false;

    node.IndexItems.Add(item);
    // The loop does not check for repeated item kinds, so the same item may appear more than once
    // in IndexItems.
    while (GetLookAheadTokenKind() == TokenId.Comma) // ','
    {
        Advance(); // ','
        if (!ParseRouteItem(out var nextItem) ) // route_item_comma
            return false;

        node.IndexItems.Add(nextItem);
    }
    node.EndOffset = Token.EndOffset;
    return true;
}

/// <summary>
/// Parses one route item of the form KEYWORD = value. SERVICE_NAME goes to Status, BROKER_INSTANCE
/// to Port, LIFETIME to RouteName, ADDRESS to Address, and MIRROR_ADDRESS to Priority.
/// </summary>
private bool ParseRouteItem(out AlterRouteNode node)
{
    node = new AlterRouteNode(LookAheadToken.TextRange);
    {
        var kind = GetLookAheadTokenKind(); // Typ_Route_Item_package
        switch (kind)
        {
            case TokenId.Service_Name: // Typ_Route_Item_package: 'Service_Name' '=' string
                Advance(); // 'Service_Name'
                node.SetItemType(AlterRouteItemType.ServiceName);
                if (!TryConsumeToken(TokenId.Equality) ) // '='
                    return false;

                if (!ParseStringOperand(out var serviceName) ) // string
                    return false;

                node.Status = serviceName;
                break;
            case TokenId.Broker_Instance: // Typ_Route_Item_package: 'Broker_Instance' '=' string
                Advance(); // 'Broker_Instance'
                node.SetItemType(AlterRouteItemType.BrokerInstance);
                if (!TryConsumeToken(TokenId.Equality) ) // '='
                    return false;

                if (!ParseStringOperand(out var brokerInstance) ) // string
                    return false;

                node.Port = brokerInstance;
                break;
            case TokenId.Lifetime: // Typ_Route_Item_package: 'Lifetime' '=' BIG_INT
                Advance(); // 'Lifetime'
                node.SetItemType(AlterRouteItemType.Lifetime);
                if (!TryConsumeToken(TokenId.Equality) ) // '='
                    return false;

                // LIFETIME takes a full expression through ParseOrExpression, while every other
                // route item takes a quoted string.
                if (!ParseOrExpression(out var lifetime) ) // BIG_INT
                    return false;

                node.RouteName = lifetime;
                break;
            case TokenId.Address: // Typ_Route_Item_package: 'Address' '=' string
                Advance(); // 'Address'
                node.SetItemType(AlterRouteItemType.Address);
                if (!TryConsumeToken(TokenId.Equality) ) // '='
                    return false;

                if (!ParseStringOperand(out var address) ) // string
                    return false;

                node.Address = address;
                break;
            case TokenId.Mirror_Address: // Typ_Route_Item_package: 'Mirror_Address' '=' string
                Advance(); // 'Mirror_Address'
                node.SetItemType(AlterRouteItemType.MirrorAddress);
                if (!TryConsumeToken(TokenId.Equality) ) // '='
                    return false;

                if (!ParseStringOperand(out var mirrorAddress) ) // string
                    return false;

                node.Priority = mirrorAddress;
                break;
            default:
                return false;
        }
    }
    node.EndOffset = Token.EndOffset;
    return true;
}
#endregion

#region Alter_Search_Property_List
/// <summary>
/// Parses one search property item of the form KEYWORD = value. PROPERTY_SET_GUID stores a string
/// in Target, PROPERTY_INT_ID stores the token read by ParseIdentifierToken in Property, and
/// PROPERTY_DESCRIPTION stores a string in Option.
/// </summary>
private bool ParseSearchPropertyItem(out SearchPropertyAlter node)
{
    node = new SearchPropertyAlter(LookAheadToken.TextRange);
    {
        var kind = GetLookAheadTokenKind(); // Typ_Alter_Search_Property_List_package
        switch (kind)
        {
            case TokenId.Property_Set_Guid: // Typ_Alter_Search_Property_List_package
                Advance(); // 'Property_Set_Guid'
                node.SetAlterType(AlterSearchPropertyListAddItemType.SetGuid);
                if (!TryConsumeToken(TokenId.Equality) ) // '='
                    return false;

                if (!ParseStringOperand(out var propertySetGuid) ) // string
                    return false;

                node.Target = propertySetGuid;
                break;
            case TokenId.Property_Int_Id: // Typ_Alter_Search_Property_List_package
                Advance(); // 'Property_Int_Id'
                node.SetAlterType(AlterSearchPropertyListAddItemType.IntId);
                if (!TryConsumeToken(TokenId.Equality) ) // '='
                    return false;

                if (!ParseIdentifierToken(out NumericLiteral propertyIntId) )
                    return false;

                node.Property = propertyIntId;
                break;
            case TokenId.Property_Description: // Typ_Alter_Search_Property_List_package
                Advance(); // 'Property_Description'
                node.SetAlterType(AlterSearchPropertyListAddItemType.Description);
                if (!TryConsumeToken(TokenId.Equality) ) // '='
                    return false;

                if (!ParseStringOperand(out var propertyDescription) ) // string
                    return false;

                node.Option = propertyDescription;
                break;
            default:
                return false;
        }
    }
    node.EndOffset = Token.EndOffset;
    return true;
}
#endregion

#region Alter_Sequence
/// <summary>
/// Accepts a qualified sequence name followed by one or more sequence options with no separators
/// between them. The name is stored in Table and the options in Constraints.
/// </summary>
private bool ParseAlterSequence(out ConstraintListStatement node)
{
    var init = LookAheadToken;
    node = new ConstraintListStatement(init.TextRange);
    Advance(); // ALTER
    FullyQualifiedNameNode sequenceName;
    SequenceOptions option;
    if (!ParseColumnReference(out sequenceName) ) // complete_table_name
        return false;

    node.Table = sequenceName;
    // The first option is required, so a name with no option after it fails.
    if (!ParseSequenceOption(out option) )
        return false;

    node.Constraints.Add(option);
    // Options are read for as long as the lookahead is in SequenceOptionFirstSet. For example, two
    // options written one after the other yield two entries, and the first token outside the set
    // ends the statement.
    while (SequenceOptionFirstSet[(int)LookAheadToken.Id] != 0)
    {
        if (!ParseSequenceOption(out SequenceOptions nextOption) )
            return false;

        node.Constraints.Add(nextOption);
    }

    node.EndOffset = Token.EndOffset;
    return true;
}
#endregion

    // ---- written: the sets and the rare option items the ALTER parsers above read and no file held.
    // The option items are read as text (the node covers the item); the sets are the first words
    // of the branches they guard.

    private static readonly byte[] AlterIndexActionFirstSet = TokenSet(
        TokenId.Rebuild, TokenId.Disable, TokenId.Reorganize, TokenId.Set, TokenId.Resume, TokenId.Pause, TokenId.Abort);

    private static readonly byte[] RebuildIndexOptionFirstSet = TokenSet(
        TokenId.Pad_Index, TokenId.Fillfactor, TokenId.Sort_In_Tempdb, TokenId.Ignore_Dup_Key, TokenId.Statistics_Norecompute,
        TokenId.Statistics_Incremental, TokenId.Online, TokenId.Allow_Row_Locks, TokenId.Allow_Page_Locks, TokenId.Maxdop,
        TokenId.Data_Compression, TokenId.Xml_Compression, TokenId.Resumable, TokenId.Max_Duration);

    /// <summary>What may follow a login's PASSWORD = value: HASHED, MUST_CHANGE, UNLOCK, OLD_PASSWORD.</summary>
    private static readonly byte[] LoginPasswordSuffixFirstSet = TokenSet(
        TokenId.Hashed, TokenId.Must_Change, TokenId.Unlock, TokenId.Old_Password);

    /// <summary>The queue actions: REBUILD, REORGANIZE, MOVE TO.</summary>
    private static readonly byte[] QueueActionFirstSet = TokenSet(TokenId.Rebuild, TokenId.Reorganize, TokenId.Move);

    /// <summary>A classifier function name may also open with a bracketed name or a dot.</summary>
    private static readonly byte[] ClassifierFunctionFirstSet = TokenSet(TokenId.BracketedIdentifier, TokenId.Dot);

    /// <summary>The sequence options: RESTART, INCREMENT, MINVALUE, MAXVALUE, NO ..., CYCLE, CACHE.</summary>
    private static readonly byte[] SequenceOptionFirstSet = TokenSet(
        TokenId.Restart, TokenId.Increment, TokenId.Minvalue, TokenId.Maxvalue, TokenId.No, TokenId.Cycle, TokenId.Cache);

    private bool ParseRebuildIndexOption(out RebuildIndexStatement node) => ReadItemText(new RebuildIndexStatement(LookAheadToken.TextRange), out node);
    private bool ParseQueueSettingText(out QueueSettingsNode node) => ReadItemText(new QueueSettingsNode(LookAheadToken.TextRange), out node);
    private bool ParseResourcePoolOption(out ResourcePoolDefinition node) => ReadItemText(new ResourcePoolDefinition(LookAheadToken.TextRange), out node);
}
