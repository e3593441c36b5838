/*
 * Recursive-descent rules that turn SQL Server CREATE TABLE, CREATE USER, column lists, DECLARE
 * CURSOR, file-stream options, authentication sources and retention options into syntax nodes.
 * Each rule peeks at the lookahead token and consumes it with Advance or TryConsumeToken. It reads
 * Token and TokenText after consuming to capture the text and range of the token just read. Every
 * rule assigns its out node before parsing anything, so the node is never null. A rule returns
 * false at the first token that does not fit, leaving a partly filled node that the caller is
 * expected to discard. On success, EndOffset is set from the last consumed token. The lookup
 * tables indexed by token id, such as TableElementLoopSet, treat any nonzero entry as membership.
 */
using System.Linq;
using Parser.TSQL.Base;

/// <summary>
/// CREATE TABLE / CREATE USER / DECLARE CURSOR parser methods.
/// </summary>
internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    // ===== CREATE TABLE =====

    private bool ParseCreateTable(out CreateTableStatement6 ast)
    {
        // The node's range starts at the CREATE TABLE keyword still in lookahead. The Advance
        // below consumes it before the table name is read.
        ast = new CreateTableStatement6(LookAheadToken.TextRange);
        ListNode selectOptions = null;
        bool parseAsSelect = false;

        Advance();
        if (!ParseColumnReference(out FullyQualifiedNameNode tableName)) return false;
        ast.TableName = tableName;
        // Standard is the default type. It changes to Select only once AS has been consumed
        // further down.
        ast.SetCreateTableType(Parser.TSQL.Synapse.CreateTableType.Standard);

        // Three starts are accepted: a parenthesised element list, AS, or WITH followed by an
        // opening paren. Any other token fails the rule.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            // At least one element is required, so an empty "()" fails here.
            if (!ParseTableElement(out var firstItem)) return false;
            ast.TableItems.Add(firstItem);

            // The loop keeps going while the lookahead's id is marked in TableElementLoopSet.
            // Inside, only a comma or a token from IndexOrConstraintStartSet is accepted, so any
            // other marked token ends the parse with false.
            while (TableElementLoopSet[(int)LookAheadToken.Id] != 0)
            {
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    // A comma directly followed by the closing paren ends the list. This makes "(a
                    // INT,)" acceptable.
                    if (AheadIsTokenSequence(TokenId.CloseParen)) break;
                    if (!ParseTableElement(out var item)) return false;
                    ast.TableItems.Add(item);
                }
                else if (IndexOrConstraintStartSet[(int)LookAheadToken.Id] != 0)
                {
                    if (!ParseIndexOrConstraint(out var item)) return false;
                    ast.TableItems.Add(item);
                }
                else
                {
                    return false;
                }
            }

            if (!TryConsumeToken(TokenId.CloseParen)) return false;

            // ON { PRIMARY | filegroup } [ ( column ) ]
            if (GetLookAheadTokenKind() == TokenId.On)
            {
                // ON must be followed by PRIMARY or an identifier; anything else fails. TokenText
                // and Token at the next step refer to the PRIMARY token that Advance has just
                // consumed.
                Advance();
                if (GetLookAheadTokenKind() == TokenId.Primary)
                {
                    Advance();
                    ast.IndexOption = new SimpleName(TokenText, Token.TextRange);
                }
                else if (AheadIsIdentifier())
                {
                    if (!ParseObjectNameToken(out var fileGroup)) return false;
                    ast.IndexOption = fileGroup;
                }
                else
                {
                    return false;
                }

                // When a parenthesised column follows the placement name, the name moves from
                // IndexOption to DistributionOption and IndexOption is cleared. For example, "ON
                // ps(col)" leaves DistributionOption = ps, StorageOption = col and IndexOption
                // null.
                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                {
                    Advance();
                    ast.DistributionOption = ast.IndexOption;
                    ast.IndexOption = null;
                    if (!ParseObjectNameToken(out var partitionColumn)) return false;
                    ast.StorageOption = partitionColumn;
                    if (!TryConsumeToken(TokenId.CloseParen)) return false;
                }
            }

            // TEXTIMAGE_ON { PRIMARY | filegroup }
            if (GetLookAheadTokenKind() == TokenId.Textimage_On)
            {
                // TEXTIMAGE_ON is only checked after the ON clause, so the two clauses must appear
                // in that order. PRIMARY is captured from the consumed token, just as it is for
                // ON.
                Advance();
                if (GetLookAheadTokenKind() == TokenId.Primary)
                {
                    Advance();
                    ast.LocationOption = new SimpleName(TokenText, Token.TextRange);
                }
                else if (AheadIsIdentifier())
                {
                    if (!ParseObjectNameToken(out var textImageGroup)) return false;
                    ast.LocationOption = textImageGroup;
                }
                else
                {
                    return false;
                }
            }

            // Table options here only follow an element list. When the statement has no list, WITH
            // options are handled in the AS SELECT branch below.
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                if (!ParseTableWithOptions(out var tableOptions)) return false;
                ast.WithClause = tableOptions;
            }
        }
        else if (GetLookAheadTokenKind() == TokenId.As || AheadIsTokenSequence(TokenId.With, TokenId.OpenParen))
        {
            // No element list was parsed, so control goes straight to the AS SELECT handling
            // below.
            parseAsSelect = true;
        }
        else
        {
            return false;
        }

        // [ WITH ( ... ) ] AS SELECT, also after a plain column name list
        if (parseAsSelect || ast.TableItems.Any(item => item.GetItemType() == TableItemType.ColumnName))
        {
            // This block also runs when the list held any bare column name, which is what makes
            // "CREATE TABLE t (a, b) AS SELECT ..." parse. A list of full column definitions skips
            // it, so a trailing AS is not consumed there. Optional "WITH (" options come before
            // the AS, which is mandatory.
            if (AheadIsTokenSequence(TokenId.With, TokenId.OpenParen))
            {
                if (!ParseTableWithOptions(out var withOptions)) return false;
                ast.WithClause = withOptions;
            }

            if (!TryConsumeToken(TokenId.As)) return false;
            ast.SetCreateTableType(Parser.TSQL.Synapse.CreateTableType.Select);

            // A WITH after AS is parsed by ParseSelectOptions before the query. The `&&`
            // short-circuit means the call happens only when WITH is present.
            if (GetLookAheadTokenKind() == TokenId.With && !ParseSelectOptions(out selectOptions)) return false;
            if (!ParseSelectStatement(out var select)) return false;
            ast.CollationOption = select;
            // When no WITH preceded the query, selectOptions is still null, so the query's
            // WithClause is set to null.
            ast.CollationOption.WithClause = selectOptions;
        }

        // Token is the last consumed token, so the node's range ends at the final token of
        // whichever optional clause came last.
        ast.EndOffset = Token.EndOffset;
        return true;
    }

    // rule: table element (index, constraint, column definition or column name)
    private bool ParseTableElement(out TableItem ast)
    {
        // The offset is saved before any parsing so that a failed column-definition attempt can be
        // rewound.
        ast = new TableItem(LookAheadToken.TextRange);
        var ofs = Offset;
        // Order matters: INDEX and constraint starts are tested before the identifier case. As a
        // result, a token matching both is never read as a column.
        if (GetLookAheadTokenKind() == TokenId.Index)
        {
            if (!ParseTableIndexDefinition(out var index)) return false;
            ast.Name = index;
            ast.SetItemType(TableItemType.Index);
        }
        else if (ConstraintStartSet[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseTableConstraint(out TableConstraintNode constraint)) return false;
            ast.Options = constraint;
            ast.SetItemType(TableItemType.Constraint);
        }
        else if (AheadIsIdentifier())
        {
            // A column definition is tried first. If ParseColumnDefinition rejects the input,
            // GoToOffset rewinds to the element's start and the same tokens are reread as a single
            // object name typed ColumnName. Only the bare name's own failure fails the element.
            if (ParseColumnDefinition(out ColumnDefinitionNode2 columnDefinition))
            {
                ast.DefaultValue = columnDefinition;
                ast.SetItemType(TableItemType.ColumnDefinition);
            }
            else
            {
                GoToOffset(ofs);
                if (!ParseObjectNameToken(out var columnName)) return false;
                ast.Expression = columnName;
                ast.SetItemType(TableItemType.ColumnName);
            }
        }
        else
        {
            return false;
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    // rule: table element without comma (index or constraint only)
    private bool ParseIndexOrConstraint(out TableItem ast)
    {
        // Same as the index and constraint branches of ParseTableElement, but with no column cases
        // and no backtracking. It is used for elements that follow another element without a
        // comma.
        ast = new TableItem(LookAheadToken.TextRange);
        if (GetLookAheadTokenKind() == TokenId.Index)
        {
            if (!ParseTableIndexDefinition(out var index)) return false;
            ast.Name = index;
            ast.SetItemType(TableItemType.Index);
        }
        else if (ConstraintStartSet[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseTableConstraint(out TableConstraintNode constraint)) return false;
            ast.Options = constraint;
            ast.SetItemType(TableItemType.Constraint);
        }
        else
        {
            return false;
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    // ===== CREATE USER =====

    private bool ParseCreateUser(out CreateUserTypeStatement ast)
    {
        // The CREATE USER keyword token is held in lookahead and consumed by the Advance below.
        var ft = LookAheadToken;
        ast = new CreateUserTypeStatement(ft.TextRange);

        Advance();
        if (!ParseObjectNameToken(out var userName)) return false;
        ast.Name = userName;

        // When neither a source keyword nor an identifier follows the user name, the whole source
        // part is skipped. So "CREATE USER u" alone, or followed only by WITH options, is
        // accepted.
        if (CreateUserSourceStartSet[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            var kind = GetLookAheadTokenKind();
            if (kind == TokenId.For || kind == TokenId.From)
            {
                // FOR and FROM are interchangeable here. Both lead to the same source kinds.
                if (ForOrFromSet[(int)LookAheadToken.Id] != 0)
                    Advance();
                else
                    return false;

                // Certificate, asymmetric key and login sources each need a trailing object name,
                // stored in DefaultValue. ASYMMETRIC must be followed by KEY before that name.
                if (UserSourceKindSet[(int)LookAheadToken.Id] != 0)
                {
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Certificate:
                            Advance();
                            ast.SetUserTypeKind(CreateUserType.FromCertificate);
                            break;
                        case TokenId.Asymmetric:
                            Advance();
                            if (!TryConsumeToken(TokenId.Key)) return false;
                            ast.SetUserTypeKind(CreateUserType.FromAsymmetricKey);
                            break;
                        case TokenId.Login:
                            Advance();
                            ast.SetUserTypeKind(CreateUserType.FromLogin);
                            break;
                        default:
                            return false;
                    }

                    if (!ParseObjectNameToken(out var sourceName)) return false;
                    ast.DefaultValue = sourceName;
                }
                else if (GetLookAheadTokenKind() == TokenId.External)
                {
                    // EXTERNAL must be followed by PROVIDER. This source takes no name.
                    Advance();
                    if (!TryConsumeToken(TokenId.Provider)) return false;
                    ast.SetUserTypeKind(CreateUserType.FromExternalProvider);
                }
                else
                {
                    return false;
                }
            }
            else if (GetLookAheadTokenKind() == TokenId.Without)
            {
                // WITHOUT must be followed by LOGIN, and no name is read afterward.
                Advance();
                if (!TryConsumeToken(TokenId.Login)) return false;
                ast.SetUserTypeKind(CreateUserType.WithoutLogin);
            }
            else if (AheadIsIdentifier())
            {
                // A plain identifier after the user name is taken as a principal name and stored
                // in CheckValue. It may be followed by FOR or FROM LOGIN and a login name, which
                // is stored in Extra.
                if (!ParseObjectNameToken(out var principal)) return false;
                ast.CheckValue = principal;
                ast.SetUserTypeKind(CreateUserType.WindowsPrincipal);

                var next = GetLookAheadTokenKind();
                if (next == TokenId.For || next == TokenId.From)
                {
                    if (ForOrFromSet[(int)LookAheadToken.Id] != 0)
                        Advance();
                    else
                        return false;

                    if (!TryConsumeToken(TokenId.Login)) return false;
                    if (!ParseObjectNameToken(out var loginName)) return false;
                    ast.Extra = loginName;
                }
            }
            else
            {
                return false;
            }
        }

        // User options form a comma-separated list after a single WITH. At least one option is
        // required once WITH is present, and duplicates are not rejected.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!ParseCreateUserOption(out var option)) return false;
            ast.Members.Add(option);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseCreateUserOption(out var nextOption)) return false;
                ast.Members.Add(nextOption);
            }
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    // rule: CreateUserOption
    private bool ParseCreateUserOption(out CreateUserNode ast)
    {
        // Every option has the form "KEYWORD = value", and the equals sign is mandatory. The
        // option type is set before the equals sign is checked, so a failed node still carries its
        // type.
        ast = new CreateUserNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Default_Schema:
                Advance();
                ast.SetCreateUserOptionType(CreateUserOptionType.DefaultSchema);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseObjectNameToken(out var schema)) return false;
                ast.Principal = schema;
                break;
            case TokenId.Default_Language:
                Advance();
                ast.SetCreateUserOptionType(CreateUserOptionType.DefaultLanguage);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                // DEFAULT_LANGUAGE accepts the LCID or NONE keyword, or an identifier name. Only
                // the name form stores a value node; the other two set just the language type.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Lcid:
                        Advance();
                        ast.SetLanguageType(LanguageType.Lcid);
                        break;
                    case TokenId.None:
                        Advance();
                        ast.SetLanguageType(LanguageType.None);
                        break;
                    default:
                        if (!AheadIsIdentifier()) return false;
                        if (!ParseObjectNameToken(out var language)) return false;
                        ast.Password = language;
                        ast.SetLanguageType(LanguageType.Name);
                        break;
                }
                break;
            case TokenId.Sid:
                Advance();
                ast.SetCreateUserOptionType(CreateUserOptionType.Sid);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                // SID only accepts a string literal token. PASSWORD below goes through
                // ParseStringOperand instead.
                if (!ParseStringLiteralToken(out var sid)) return false;
                ast.DefaultLanguage = sid;
                break;
            case TokenId.Allow_Encrypted_Value_Modifications:
                Advance();
                ast.SetCreateUserOptionType(CreateUserOptionType.AllowEncryptedValueModifications);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                // The value is parsed by ParseOnOffOption after the equals sign.
                if (!ParseOnOffOption(out var onOff)) return false;
                ast.Options = onOff;
                break;
            case TokenId.Password:
                Advance();
                ast.SetCreateUserOptionType(CreateUserOptionType.Password);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringOperand(out var password)) return false;
                ast.Role = password;
                break;
            default:
                return false;
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    // ===== COLUMN LIST =====

    private bool ParseColumnNameList(out ColumnList3 ast)
    {
        // The first token is consumed without being checked, so the caller must have matched it
        // already. An opening paren has to follow it.
        ast = new ColumnList3(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        // The list needs at least one entry, and commas are only allowed between entries. So both
        // "()" and a trailing comma fail.
        if (!ParseColumnReference(out ColumnReference column)) return false;
        ast.Names.Add(column);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseColumnReference(out ColumnReference nextColumn)) return false;
            ast.Names.Add(nextColumn);
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    // ===== DECLARE CURSOR =====

    private bool ParseDeclareCursor(out StatementBlock6 ast)
    {
        ast = new StatementBlock6(LookAheadToken.TextRange);
        ListNode selectOptions = null;

        // The two optional keywords before CURSOR must come in this order. SCROLL here calls the
        // same setter as SCROLL inside the option loop.
        if (GetLookAheadTokenKind() == TokenId.Insensitive)
        {
            Advance();
            ast.SetLocal(true);
        }
        if (GetLookAheadTokenKind() == TokenId.Scroll)
        {
            Advance();
            ast.SetGlobal(false);
        }
        if (!TryConsumeToken(TokenId.Cursor)) return false;
        // The cursor type defaults to Default. It is changed only if one of the type options
        // appears in the loop below.
        ast.SetCursorType(CursorType.Default);
        ast.SetUpdateMode(CursorUpdateMode.Unknown);

        // Options may appear in any order and may repeat. Options that call the same setter
        // overwrite each other, so "STATIC KEYSET" ends with cursor type Keyset. GLOBAL is
        // consumed without changing the node.
        while (CursorOptionSet[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Local:
                    Advance();
                    ast.SetInsensitive(true);
                    break;
                case TokenId.Global:
                    Advance();
                    break;
                case TokenId.Static:
                    Advance();
                    ast.SetCursorType(CursorType.Static);
                    break;
                case TokenId.Scroll:
                    Advance();
                    ast.SetGlobal(false);
                    break;
                case TokenId.Dynamic:
                    Advance();
                    ast.SetCursorType(CursorType.Dynamic);
                    break;
                case TokenId.Forward_Only:
                    Advance();
                    ast.SetGlobal(true);
                    break;
                case TokenId.Keyset:
                    Advance();
                    ast.SetCursorType(CursorType.Keyset);
                    break;
                case TokenId.Fast_Forward:
                    Advance();
                    ast.SetCursorType(CursorType.FastForward);
                    break;
                case TokenId.Read_Only:
                    Advance();
                    ast.SetUpdateMode(CursorUpdateMode.ReadOnly);
                    break;
                case TokenId.Scroll_Locks:
                    Advance();
                    ast.SetUpdateMode(CursorUpdateMode.ScrollLocks);
                    break;
                case TokenId.Optimistic:
                    Advance();
                    ast.SetUpdateMode(CursorUpdateMode.Optimistic);
                    break;
                case TokenId.Type_Warning:
                    Advance();
                    ast.SetForwardOnly(true);
                    break;
                // This is only reached if CursorOptionSet marks a token that has no case above,
                // and it makes the whole declaration fail.
                default:
                    return false;
            }
        }

        // FOR is required before the query, and an optional WITH before the query is parsed into
        // selectOptions. As in CREATE TABLE, a null selectOptions is still assigned to the query's
        // WithClause.
        if (!TryConsumeToken(TokenId.For)) return false;
        if (GetLookAheadTokenKind() == TokenId.With && !ParseSelectOptions(out selectOptions)) return false;
        if (!ParseSelectStatement(out var select)) return false;
        ast.Name = select;
        ast.Name.WithClause = selectOptions;

        // An optional second FOR ends the declaration with either READ ONLY or UPDATE. FOR
        // followed by anything else fails.
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            Advance();
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Read:
                    Advance();
                    if (!TryConsumeToken(TokenId.Only)) return false;
                    ast.SetReadOnly(true);
                    break;
                case TokenId.Update:
                    Advance();
                    ast.SetScrollable(true);
                    // UPDATE may be followed by OF and a comma-separated list of one or more names
                    // or variables, which are stored in Items. Without OF, Items stays empty.
                    if (GetLookAheadTokenKind() == TokenId.Of)
                    {
                        Advance();
                        if (!ParseVariableOrIdentifier(out var column)) return false;
                        ast.Items.Add(column);
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            if (!ParseVariableOrIdentifier(out var nextColumn)) return false;
                            ast.Items.Add(nextColumn);
                        }
                    }
                    break;
                default:
                    return false;
            }
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    // ===== FILESTREAM =====

    private bool ParseFilestreamDirectory(out FilestreamOptionNode ast)
    {
        var ft = LookAheadToken;
        ast = new FilestreamOptionNode(ft.TextRange);
        // The rule parses one file-stream option per call, and each option needs an equals sign.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Directory_Name:
                Advance();
                ast.SetOptionType(DatabaseFilestreamOptionType.DirectoryName);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringOperand(out var directoryName)) return false;
                ast.OptionValue = directoryName;
                break;
            case TokenId.Non_Transacted_Access:
                Advance();
                ast.SetOptionType(DatabaseFilestreamOptionType.NonTransactedAccess);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                // NON_TRANSACTED_ACCESS accepts only OFF, READ_ONLY or FULL. The value is
                // consumed, and no value node is set.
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

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    // ===== AUTHENTICATION =====

    private bool ParseAuthenticationSource(out WrapperNode9 ast)
    {
        var ft = LookAheadToken;
        ast = new WrapperNode9(ft.TextRange);
        // CERTIFICATE must be followed by an object name, which becomes the node's Inner.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Certificate:
                Advance();
                if (!ParseObjectNameToken(out var certificate)) return false;
                ast.Inner = certificate;
                break;
            case TokenId.Windows:
                Advance();
                // After WINDOWS, one extra token is consumed if WindowsAuthOptionSet marks it, and
                // nothing else is read. So WINDOWS alone is accepted.
                if (WindowsAuthOptionSet[(int)LookAheadToken.Id] != 0)
                    Advance();
                break;
            default:
                return false;
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    // ===== DATA RETENTION =====

    private bool ParseRetentionOption(out TemporalPeriodNode ast)
    {
        ast = new TemporalPeriodNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            // FILTER_COLUMN = name stores the column as StartNode. The equals sign is mandatory
            // for both options.
            case TokenId.Filter_Column:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseObjectNameToken(out var filterColumn)) return false;
                ast.StartNode = filterColumn;
                break;
            case TokenId.Retention_Period:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                // RETENTION_PERIOD accepts INFINITE or an integer literal followed by a unit.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Infinite:
                        Advance();
                        break;
                    case TokenId.IntegerLiteral:
                        // The integer literal token is read through ParseIdentifierToken and kept
                        // as EndNode.
                        if (!ParseIdentifierToken(out NumericLiteral period)) return false;
                        ast.EndNode = period;
                        // A unit must follow the number, or the rule fails. Singular and plural
                        // forms are kept as separate enum values. For example, "6 MONTHS" gives
                        // EndNode 6 with unit Months, while "1 MONTH" gives unit Month.
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.Day:
                                Advance();
                                ast.SetPeriodUnit(PeriodUnit.Day);
                                break;
                            case TokenId.Days:
                                Advance();
                                ast.SetPeriodUnit(PeriodUnit.Days);
                                break;
                            case TokenId.Week:
                                Advance();
                                ast.SetPeriodUnit(PeriodUnit.Week);
                                break;
                            case TokenId.Weeks:
                                Advance();
                                ast.SetPeriodUnit(PeriodUnit.Weeks);
                                break;
                            case TokenId.Month:
                                Advance();
                                ast.SetPeriodUnit(PeriodUnit.Month);
                                break;
                            case TokenId.Months:
                                Advance();
                                ast.SetPeriodUnit(PeriodUnit.Months);
                                break;
                            case TokenId.Year:
                                Advance();
                                ast.SetPeriodUnit(PeriodUnit.Year);
                                break;
                            case TokenId.Years:
                                Advance();
                                ast.SetPeriodUnit(PeriodUnit.Years);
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

        // The end comes from the last consumed token. After INFINITE, that token is INFINITE
        // itself.
        ast.EndOffset = Token.EndOffset;
        return true;
    }
}
