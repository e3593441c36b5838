/*
 * Column rules of TeradataSemanticParser, written from their callers: TryParseTargetClause reads
 * one column of a table, row type or RETURNS TABLE list (a name, a data type and the column
 * attributes that follow), and ParseColumnOption reads one of those attributes into a
 * ColumnDefinition3, whose attribute type says which form it was.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    /// <summary>
    /// Reads the name, the data type, then attributes until IsColumnOptionStart fails; for c
    /// INTEGER NOT NULL DEFAULT 0 the node gets name c, the type, and two attributes in source
    /// order, NotNull then Default.
    /// </summary>
    private bool TryParseTargetClause(out ColumnDefinitionNode3 result)
    {
        // The node is built before anything is read and is handed out even when a step fails, so
        // on false the caller holds a partly filled column.
        result = new ColumnDefinitionNode3(LookAheadToken.TextRange);
        if (!ParseObjectName(out IdentifierNode name)) return false;
        result.ColumnName = name;
        if (!ParseDataType(out DataTypeNode2 dataType)) return false;
        result.DataType = dataType;
        // The loop ends at the first token that starts no attribute, such as the comma or closing
        // parenthesis after the column, and that token is left unread.
        while (IsColumnOptionStart())
        {
            if (!ParseColumnOption(out ColumnDefinition3 option)) return false;
            result.Constraints.Add(option);
        }
        // Token is the last token consumed, so the column ends where its last attribute, or else
        // its data type, ends.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The test the column loops of the parser make before each attribute.
    /// </summary>
    private bool IsColumnOptionStart()
        => GetParseTable34()[(int)LookAheadToken.Id] != 0
            || (!IsConstraintDefinitionStart() && (IsCurrentToken(TokenId.Constraint) || IsCurrentToken(TokenId.Unique) || IsCurrentToken(TokenId.Primary) || IsCurrentToken(TokenId.Check) || IsCurrentToken(TokenId.References)))
            || (IsCurrentToken(TokenId.As) && IsTemporalAsClause())
            || IsCurrentTokenPair(TokenId.No, TokenId.Compress)
            || IsCharacterLengthStart()
            || IsFormatClauseStart();

    /// <summary>
    /// Dispatches on the lookahead kind: each case consumes its keywords, records the attribute
    /// type and fills the one field that form uses; an unknown kind returns false with nothing
    /// consumed, while a later failure leaves the keywords consumed.
    /// </summary>
    private bool ParseColumnOption(out ColumnDefinition3 option)
    {
        option = new ColumnDefinition3(LookAheadToken.TextRange);
        switch (PeekTokenKind())
        {
            // UC is read the same as UPPERCASE, and CS below is read the same as CASESPECIFIC.
            case TokenId.Uppercase:
            case TokenId.Uc:
                Advance();
                option.SetAttributeType(ColumnAttributeType.Uppercase);
                break;
            case TokenId.Casespecific:
            case TokenId.Cs:
                Advance();
                option.SetAttributeType(ColumnAttributeType.CaseSpecific);
                break;
            case TokenId.Format:
                Advance();
                option.SetAttributeType(ColumnAttributeType.Format);
                // The text after FORMAT must be a string literal; anything else fails without
                // being consumed.
                if (!ParseQuotedText(out var format)) return false;
                option.FormatNode = format;
                break;
            case TokenId.Title:
                Advance();
                option.SetAttributeType(ColumnAttributeType.Title);
                if (!ParseQuotedText(out var title)) return false;
                option.TitleNode = title;
                break;
            case TokenId.Named:
                Advance();
                option.SetAttributeType(ColumnAttributeType.Named);
                if (!ParseObjectName(out IdentifierNode alias)) return false;
                option.AliasName = alias;
                break;
            case TokenId.Default:
                Advance();
                option.SetAttributeType(ColumnAttributeType.Default);
                // ParseColumnDefault records on this same option which default form was read.
                if (!ParseColumnDefault(option)) return false;
                break;
            // WITH DEFAULT takes no value and gets its own attribute type, distinct from DEFAULT
            // followed by a value.
            case TokenId.With:
                Advance();
                if (!ExpectToken(TokenId.Default)) return false;
                option.SetAttributeType(ColumnAttributeType.WithDefault);
                break;
            case TokenId.Character:
                Advance();
                if (!ExpectToken(TokenId.Set)) return false;
                option.SetAttributeType(ColumnAttributeType.CharacterSet);
                if (!ParseObjectName(out IdentifierNode charset)) return false;
                option.CharacterSetName = charset;
                break;
            case TokenId.Null:
                Advance();
                option.SetAttributeType(ColumnAttributeType.Null);
                break;
            case TokenId.Not:
                Advance();
                // After NOT, only NULL, CASESPECIFIC or CS may follow; any other token fails with
                // NOT already consumed.
                if (PeekTokenKind() == TokenId.Null)
                {
                    Advance();
                    option.SetAttributeType(ColumnAttributeType.NotNull);
                }
                else if (PeekTokenKind() is TokenId.Casespecific or TokenId.Cs)
                {
                    Advance();
                    option.SetAttributeType(ColumnAttributeType.NotCaseSpecific);
                }
                else
                {
                    return false;
                }
                break;
            case TokenId.No:
                Advance();
                if (!ExpectToken(TokenId.Compress)) return false;
                option.SetAttributeType(ColumnAttributeType.NoCompress);
                break;
            case TokenId.Compress:
                Advance();
                option.SetAttributeType(ColumnAttributeType.Compress);
                // The value list is optional: COMPRESS, COMPRESS 'x' and COMPRESS ('x', 'y').
                if (PeekTokenKind() == TokenId.OpenParen)
                {
                    Advance();
                    // Only the first listed value is kept; for COMPRESS ('a', 'b'),
                    // DefaultExpression holds 'a' while 'b' is parsed and dropped.
                    if (!ParseOrExpression(out Expression first)) return false;
                    option.DefaultExpression = first;
                    while (PeekTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseOrExpression(out Expression _)) return false;
                    }
                    if (!ExpectToken(TokenId.CloseParen)) return false;
                }
                else if (GetParseTable05()[(int)LookAheadToken.Id] != 0 && PeekTokenKind() is not (TokenId.Not or TokenId.Default))
                {
                    // A bare value is read only when the parse-table entry for the lookahead kind
                    // is non-zero and the token is not NOT or DEFAULT, so in COMPRESS NOT NULL the
                    // NOT NULL is left for the next attribute.
                    if (!ParseOrExpression(out Expression value)) return false;
                    option.DefaultExpression = value;
                }
                break;
            case TokenId.Generated:
                Advance();
                option.SetAttributeType(ColumnAttributeType.Generated);
                // The two forms are GENERATED ALWAYS and GENERATED BY DEFAULT, each followed by AS
                // IDENTITY, and they differ only in the generated type set here.
                if (PeekTokenKind() == TokenId.Always)
                {
                    Advance();
                    option.SetGeneratedType(GeneratedType.Always);
                }
                else
                {
                    // The checks short-circuit, so a missing BY fails before DEFAULT is looked at.
                    if (!ExpectToken(TokenId.By) || !ExpectToken(TokenId.Default)) return false;
                    option.SetGeneratedType(GeneratedType.ByDefault);
                }
                if (!ExpectToken(TokenId.As) || !ExpectToken(TokenId.Identity)) return false;
                if (PeekTokenKind() == TokenId.OpenParen)
                {
                    // The identity options (START WITH, INCREMENT BY, MINVALUE, ...) are kept in
                    // the source only; the group is read up to its closing parenthesis.
                    if (!SkipParenthesizedGroup()) return false;
                }
                break;
            case TokenId.Inline:
                Advance();
                Advance(); // LENGTH
                option.SetAttributeType(ColumnAttributeType.InlineLength);
                if (!ExpectToken(TokenId.IntegerLiteral)) return false;
                // Token is the literal ExpectToken just consumed, so for INLINE LENGTH 64 the
                // Identity slot holds 64.
                option.Identity = new IntegerLiteralNode(TokenText, Token.TextRange);
                break;
            case TokenId.Storage:
                Advance();
                Advance(); // FORMAT
                option.SetAttributeType(ColumnAttributeType.StorageFormat);
                if (!ParseNameToken(out StringLiteral2 storageFormat)) return false;
                // The storage format name is kept in the DataType slot of the option.
                option.DataType = storageFormat;
                break;
            case TokenId.As:
                Advance();
                option.SetAttributeType(ColumnAttributeType.AsTemporal);
                // IsColumnOptionStart lets AS in only when IsTemporalAsClause holds; the period
                // keyword is consumed here but not recorded.
                Advance(); // VALIDTIME or TRANSACTIONTIME
                break;
            case TokenId.Constraint:
            case TokenId.Unique:
            case TokenId.Primary:
            case TokenId.Check:
            case TokenId.References:
                // The constraint keywords are not consumed here; ParseColumnConstraint reads them
                // itself, CONSTRAINT included.
                option.SetAttributeType(ColumnAttributeType.Constraint);
                if (!ParseColumnConstraint(option)) return false;
                break;
            default:
                return false;
        }

        // Only a successful parse moves the end offset to the last consumed token.
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>DEFAULT USER, DATE, TIME, NULL or an expression.</summary>
    private bool ParseColumnDefault(ColumnDefinition3 option)
    {
        // USER, and DATE or TIME when not followed by a string literal, are stored as default
        // kinds with no expression; DATE or TIME before a string literal, NULL and anything else
        // go to ParseOrExpression and get DefaultType.Expression.
        switch (PeekTokenKind())
        {
            case TokenId.User:
                Advance();
                option.SetDefaultType(DefaultType.User);
                return true;
            case TokenId.Date when !IsNextToken(TokenId.StringLiteral):
                Advance();
                option.SetDefaultType(DefaultType.Date);
                return true;
            case TokenId.Time when !IsNextToken(TokenId.StringLiteral):
                Advance();
                option.SetDefaultType(DefaultType.Time);
                return true;
        }
        if (!ParseOrExpression(out Expression value)) return false;
        option.SetDefaultType(DefaultType.Expression);
        option.DefaultExpression = value;
        return true;
    }

    /// <summary>
    /// [CONSTRAINT name] then UNIQUE, PRIMARY KEY, CHECK (condition) or REFERENCES table [(column)].
    /// </summary>
    private bool ParseColumnConstraint(ColumnDefinition3 option)
    {
        // The constraint name is optional: after CONSTRAINT, a name is read only when the
        // lookahead is an identifier or quoted identifier, so CONSTRAINT UNIQUE parses with no
        // name.
        if (PeekTokenKind() == TokenId.Constraint)
        {
            Advance();
            if (IsCurrentToken(TokenId.Identifier) || IsCurrentToken(TokenId.QuotedIdentifier))
            {
                if (!ParseObjectName(out IdentifierNode constraintName)) return false;
                option.ConstraintName = constraintName;
            }
        }
        switch (PeekTokenKind())
        {
            case TokenId.Unique:
                Advance();
                option.SetConstraintType(ColumnConstraintType.Unique);
                return true;
            case TokenId.Primary:
                Advance();
                if (!ExpectToken(TokenId.Key)) return false;
                option.SetConstraintType(ColumnConstraintType.PrimaryKey);
                return true;
            case TokenId.Check:
                Advance();
                if (!ExpectToken(TokenId.OpenParen)) return false;
                if (!ParseOrExpression(out Expression condition)) return false;
                option.CheckExpression = condition;
                option.SetConstraintType(ColumnConstraintType.Check);
                // The closing parenthesis is checked last, so on failure the option already holds
                // the condition and the Check kind.
                return ExpectToken(TokenId.CloseParen);
            case TokenId.References:
                Advance();
                // Token is the REFERENCES keyword just consumed, so the reference node starts
                // there.
                var references = new NullableOptionNode(Token.TextRange);
                // WITH [NO] CHECK OPTION sets the check flag of the reference.
                if (IsCurrentToken(TokenId.With))
                {
                    Advance();
                    var check = true;
                    if (PeekTokenKind() == TokenId.No)
                    {
                        Advance();
                        check = false;
                    }
                    if (!ExpectToken(TokenId.Check) || !ExpectToken(TokenId.Option)) return false;
                    // The flag is set only when a WITH ... CHECK OPTION clause is present: WITH
                    // CHECK OPTION gives true and WITH NO CHECK OPTION gives false.
                    references.SetNullableFlag(check);
                }
                // The column list is optional but needs at least one name when present; for
                // REFERENCES t (a, b), Expression holds t and Arguments holds a then b.
                if (!ParseObjectName(out QualifiedNameExpression table)) return false;
                references.Expression = table;
                if (PeekTokenKind() == TokenId.OpenParen)
                {
                    Advance();
                    if (!ParseObjectName(out IdentifierNode column)) return false;
                    references.Arguments.Add(column);
                    while (PeekTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseObjectName(out IdentifierNode nextColumn)) return false;
                        references.Arguments.Add(nextColumn);
                    }
                    if (!ExpectToken(TokenId.CloseParen)) return false;
                }
                // The reference ends at its last consumed token, which is the closing parenthesis
                // when a column list was given.
                references.EndOffset = Token.EndOffset;
                option.ReferencesClause = references;
                option.SetConstraintType(ColumnConstraintType.Referential);
                return true;
            default:
                return false;
        }
    }

    /// <summary>A quoted string, kept as a StringLiteral2.</summary>
    private bool ParseQuotedText(out StringLiteral2 text)
    {
        // Set before the check, so the out value is null whenever the current token is not a
        // string literal, and that token is left unread.
        text = null;
        if (!IsCurrentToken(TokenId.StringLiteral)) return false;
        return ParseNameToken(out text);
    }

    /// <summary>
    /// Consumes a parenthesized group, nested parentheses included; false when the script ends
    /// before the group closes.
    /// </summary>
    private bool SkipParenthesizedGroup()
    {
        // Tracks nesting depth: for (START WITH 1 (x)) the depth starts at 1, rises to 2 at the
        // inner open, falls to 1 and then 0 at the two closes, and the loop stops just after the
        // outer one.
        if (!ExpectToken(TokenId.OpenParen)) return false;
        var depth = 1;
        while (depth > 0)
        {
            // Reaching the end of input before the depth gets to zero means the group never
            // closed.
            if (IsAtEnd) return false;
            var kind = PeekTokenKind();
            // The kind is read before Advance, so the token just consumed decides the depth
            // change.
            Advance();
            if (kind == TokenId.OpenParen) depth++;
            else if (kind == TokenId.CloseParen) depth--;
        }
        return true;
    }
}

internal sealed partial class TeradataSemanticParser
{
    /// <summary>
    /// One table option after the table name. The option runs up to the next comma or the opening
    /// parenthesis of the column list; its first keyword (after NO, DUAL, LOCAL, NOT LOCAL,
    /// BEFORE, AFTER, DEFAULT, MINIMUM or MAXIMUM) tells which option it is.
    /// </summary>
    private bool ParseTableOption(out TableOption option)
    {
        // Consumes every token up to a comma, opening parenthesis, semicolon or end of input; for
        // NO FALLBACK the node is negated with kind Fallback, and for FREESPACE = 10 PERCENT the
        // kind is FreeSpace while the rest is consumed with no effect.
        option = new TableOption(LookAheadToken.TextRange);
        // The start offset tells whether the loop consumed anything.
        var start = Offset;
        while (!IsAtEnd && !IsCurrentToken(TokenId.Comma) && !IsCurrentToken(TokenId.OpenParen)
            && !IsCurrentToken(TokenId.Semicolon))
        {
            var kind = PeekTokenKind();
            Advance();
            switch (kind)
            {
                // NO anywhere in the option sets the negated flag, not only in first position.
                case TokenId.No: option.SetIsNegated(true); break;
                case TokenId.Map: SetTableOptionType(option, TableOptionType.Map); break;
                case TokenId.Fallback: SetTableOptionType(option, TableOptionType.Fallback); break;
                case TokenId.Journal: SetTableOptionType(option, TableOptionType.Journal); break;
                case TokenId.Log: SetTableOptionType(option, TableOptionType.Log); break;
                case TokenId.Checksum: SetTableOptionType(option, TableOptionType.Checksum); break;
                case TokenId.Freespace: SetTableOptionType(option, TableOptionType.FreeSpace); break;
                case TokenId.Mergeblockratio: SetTableOptionType(option, TableOptionType.MergeBlockRatio); break;
                case TokenId.Datablocksize: SetTableOptionType(option, TableOptionType.DataBlockSize); break;
                case TokenId.Blockcompression: SetTableOptionType(option, TableOptionType.BlockCompression); break;
                case TokenId.Isolated: SetTableOptionType(option, TableOptionType.IsolatedLoading); break;
                case TokenId.Queue: SetTableOptionType(option, TableOptionType.Queue); break;
                case TokenId.External: SetTableOptionType(option, TableOptionType.ExternalSecurity); break;
                case TokenId.Rowformat: SetTableOptionType(option, TableOptionType.RowFormat); break;
                case TokenId.Pathpattern: SetTableOptionType(option, TableOptionType.PathPattern); break;
                case TokenId.Location: SetTableOptionType(option, TableOptionType.Location); break;
                case TokenId.Manifest: SetTableOptionType(option, TableOptionType.Manifest); break;
                // There is no default case, so unlisted keywords, values and punctuation are
                // consumed without effect.
                case TokenId.Auto: SetTableOptionType(option, TableOptionType.AutoColumn); break;
            }
        }
        // If nothing was consumed, as when a comma or opening parenthesis comes first, there is no
        // option; an option with none of the listed keywords still succeeds with the kind it was
        // created with.
        if (Offset == start)
            return false;
        option.EndOffset = Token.EndOffset;
        return true;
    }

    private static void SetTableOptionType(TableOption option, TableOptionType type)
    {
        // The first option keyword decides, so the value after "=" (which may be a keyword such as
        // DEFAULT or MAP) doesn't change the kind.
        if (option.GetOptionType() == TableOptionType.Invalid)
            option.SetOptionType(type);
    }
}
