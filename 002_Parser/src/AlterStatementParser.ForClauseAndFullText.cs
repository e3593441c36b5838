/*
 * Parses pieces of T-SQL into syntax nodes by recursive descent. Each method creates its node at
 * the lookahead token's range, consumes tokens with Advance and TryConsumeToken, and fills node
 * properties from helper parsers. It returns false as soon as a required token or sub-part is
 * missing, and nothing here rewinds tokens already consumed. On success each method sets EndOffset
 * to the last consumed token, so a node spans from where parsing began to the final token taken.
 * Several methods skip their first token without checking it, and comma loops repeat a single-item
 * parser until no comma follows.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Reads a column name, a data type, an optional COLLATE name and an optional NULL or NOT NULL
    /// marker, in that fixed order. It returns false on the first missing part. The node is already
    /// assigned at that point, so callers must go by the return value rather than by the node.
    /// </summary>
    private bool ParseColumnDefinition(out ColumnDefinitionNode7 node)
    {
        // The node is created with the range of the token about to be read, before any checks, so
        // even a failed call hands back a non-null node.
        node = new ColumnDefinitionNode7(LookAheadToken.TextRange);

        SimpleName column;

        if (!ParseIdentifier2(out column))
        {
            return false;
        }

        node.Column = column;

        DataTypeSpecifier dataType;

        if (!ParseDataType(out dataType))
        {
            return false;
        }

        // The parsed data type is kept in DefaultValue, and later readers of this node find it
        // there.
        node.DefaultValue = dataType;

        // COLLATE is optional, but once it is seen a name must follow or the whole definition
        // fails.
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();

            SimpleName collation;

            if (!ParseIdentifier2(out collation))
            {
                return false;
            }

            node.Extra = collation;
        }

        // Only one nullability marker is read. Any other token leaves the nullable flag untouched
        // and ends the definition.
        switch (GetLookAheadTokenKind())
        {
            // NOT commits the parser: with no NULL after it the method fails, and the NOT token
            // stays consumed.
            case TokenId.Not:
                Advance();

                if (!TryConsumeToken(TokenId.Null))
                {
                    return false;
                }

                node.SetNullable(true);
                break;

            case TokenId.Null:
                Advance();
                node.SetNullable(false);
                break;
        }

        // Token is the last consumed token, so the range ends at the data type, collation or
        // nullability marker, whichever came last.
        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads one option inside an external table's option list. DATA_SOURCE and FILE_FORMAT take "=
    /// identifier" and LOCATION takes "= string literal". Any token marked in RejectOptionTokens
    /// starts a run of comma-separated reject options, all collected into this one node.
    /// </summary>
    private bool ParseExternalTableOption(out ExternalTableStatement node)
    {
        node = new ExternalTableStatement(LookAheadToken.TextRange);

        // Each named branch records its kind with SetOption before checking '=', so a failed call
        // still carries the option kind that was recognised.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Data_Source:
                Advance();

                node.SetOption(ExternalTableOptionType.DataSource);

                // '=' is required between keyword and value in every branch; without it the call
                // fails with the keyword already consumed.
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                SimpleName dataSource;

                if (!ParseIdentifier2(out dataSource))
                {
                    return false;
                }

                node.Location = dataSource;
                break;
            case TokenId.File_Format:
                Advance();

                node.SetOption(ExternalTableOptionType.FileFormat);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                SimpleName fileFormat;

                if (!ParseIdentifier2(out fileFormat))
                {
                    return false;
                }

                node.FileFormat = fileFormat;
                break;
            case TokenId.Location:
                Advance();

                node.SetOption(ExternalTableOptionType.Location);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                QuotedStringLiteral location;

                if (!ParseStringLiteral(out location))
                {
                    return false;
                }

                node.DataSource = location;
                break;
            default:
                {
                    // RejectOptionTokens is a table indexed by token id. A zero entry means the
                    // token cannot open a reject option, and the call fails without consuming
                    // anything.
                    if (RejectOptionTokens[(int)LookAheadToken.Id] == 0)
                    {
                        return false;
                    }

                    RejectClause rejectOption;

                    if (!ParseRejectOption(out rejectOption))
                    {
                        return false;
                    }

                    node.Options.Add(rejectOption);
                    node.SetOption(ExternalTableOptionType.RejectOption);

                    // This loop takes every following comma, so reject options must be the last
                    // entries of the list. A comma followed by, say, LOCATION is handed to
                    // ParseRejectOption, which returns false. For example, "REJECT_TYPE = VALUE,
                    // REJECT_VALUE = 5" yields one node with two entries in Options.
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseRejectOption(out rejectOption))
                        {
                            return false;
                        }

                        node.Options.Add(rejectOption);
                    }

                    break;
                }
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Skips the current token, then reads "( option [, option]... )". At least one option is
    /// required, so "()" fails on the first ParseExternalTableOption call.
    /// </summary>
    private bool ParseExternalTableOptions(out ItemListNode10 node)
    {
        // The node is created before Advance, so its range starts at the skipped keyword.
        node = new ItemListNode10(LookAheadToken.TextRange);

        // The leading keyword is taken without a check, so callers must call this only when that
        // keyword is the lookahead.
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        ExternalTableStatement tableOption;

        if (!ParseExternalTableOption(out tableOption))
        {
            return false;
        }

        node.Items.Add(tableOption);

        // Commas between plain options are consumed here, while commas between reject options are
        // consumed inside ParseExternalTableOption, so one list item may hold several reject
        // clauses.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseExternalTableOption(out tableOption))
            {
                return false;
            }

            node.Items.Add(tableOption);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads one "keyword = value" reject setting. REJECT_TYPE accepts only PERCENTAGE or VALUE,
    /// REJECT_VALUE and REJECT_SAMPLE_VALUE take a full expression via ParseOrExpression, and
    /// REJECTED_ROW_LOCATION takes a string literal. Any other leading token fails before anything
    /// is consumed.
    /// </summary>
    private bool ParseRejectOption(out RejectClause node)
    {
        node = new RejectClause(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Reject_Type:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // Any word other than PERCENTAGE or VALUE after '=' fails, with REJECT_TYPE and
                // '=' already consumed.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Percentage:
                        Advance();
                        node.SetRejectType(RejectTypeType.Percentage);
                        break;

                    case TokenId.Value:
                        Advance();
                        node.SetRejectType(RejectTypeType.Value);
                        break;

                    default:
                        return false;
                }

                break;
            case TokenId.Reject_Value:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                SqlExpression rejectValue;

                if (!ParseOrExpression(out rejectValue))
                {
                    return false;
                }

                // REJECT_VALUE fills Secondary while REJECT_SAMPLE_VALUE fills Primary. Each
                // clause holds only the one setting its keyword introduced.
                node.Secondary = rejectValue;
                break;

            case TokenId.Reject_Sample_Value:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                SqlExpression sampleValue;

                if (!ParseOrExpression(out sampleValue))
                {
                    return false;
                }

                node.Primary = sampleValue;
                break;

            case TokenId.Rejected_Row_Location:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                QuotedStringLiteral rowLocation;

                if (!ParseStringLiteral(out rowLocation))
                {
                    return false;
                }

                node.Option = rowLocation;
                break;

            default:
                return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses a cursor fetch after its first keyword. The parts are an optional orientation
    /// followed by FROM, an optional GLOBAL, a cursor given as identifier, local variable or
    /// TempVar token, and an optional INTO list of variables.
    /// </summary>
    private bool ParseFetchStatement(out FetchStatement node)
    {
        node = new FetchStatement(LookAheadToken.TextRange);

        // The first token is skipped unchecked, so the caller must already have matched it.
        Advance();

        // FetchPrefixTokens marks tokens that may come before FROM. When the lookahead is marked
        // here but not in FetchOrientationTokens, no orientation is read and FROM is still
        // required, so such a token must itself be FROM for the call to succeed.
        if (FetchPrefixTokens[(int)LookAheadToken.Id] != 0)
        {
            // Orientation keywords are marked in FetchOrientationTokens; a marked keyword the
            // switch doesn't list fails the call.
            if (FetchOrientationTokens[(int)LookAheadToken.Id] != 0)
            {
                SqlExpression offset;

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Next:
                        Advance();
                        node.SetFetchMode(FetchMode.Next);
                        break;

                    case TokenId.Prior:
                        Advance();
                        node.SetFetchMode(FetchMode.Prior);
                        break;

                    case TokenId.First:
                        Advance();
                        node.SetFetchMode(FetchMode.First);
                        break;

                    case TokenId.Last:
                        Advance();
                        node.SetFetchMode(FetchMode.Last);
                        break;

                    // ABSOLUTE and RELATIVE need a row offset, parsed as a full expression and
                    // kept in VariableNode; the other four orientations take no operand. For
                    // example, "ABSOLUTE @n FROM c" leaves @n in VariableNode.
                    case TokenId.Absolute:
                        Advance();
                        node.SetFetchMode(FetchMode.Absolute);
                        if (!ParseOrExpression(out offset))
                        {
                            return false;
                        }
                        node.VariableNode = offset;
                        break;

                    case TokenId.Relative:
                        Advance();
                        node.SetFetchMode(FetchMode.Relative);
                        if (!ParseOrExpression(out offset))
                        {
                            return false;
                        }
                        node.VariableNode = offset;
                        break;

                    default:
                        return false;
                }
            }

            if (!TryConsumeToken(TokenId.From))
            {
                return false;
            }
        }

        // GLOBAL is optional and is recorded through SetIsAbsolute.
        if (GetLookAheadTokenKind() == TokenId.Global)
        {
            Advance();
            node.SetIsAbsolute(true);
        }

        // Identifiers are tested first; only when the lookahead is not an identifier do LocalVar
        // and TempVar tokens get their own handling.
        if (AheadIsIdentifier())
        {
            SimpleName cursorName;

            if (!ParseIdentifier2(out cursorName))
            {
                return false;
            }
            node.CursorExpression = cursorName;
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                // A local-variable cursor is stored in OffsetExpression rather than
                // CursorExpression, so consumers must check both properties to find the cursor.
                case TokenId.LocalVar:
                    {
                        SimpleName cursorVariable;
                        if (!ParseTextKeyword(out cursorVariable))
                        {
                            return false;
                        }
                        node.OffsetExpression = cursorVariable;
                    }

                    break;

                // A TempVar token is consumed and wrapped as a SimpleName built from its own text
                // and range.
                case TokenId.TempVar:
                    Advance();
                    node.CursorExpression = new SimpleName(TokenText, Token.TextRange);
                    break;

                default:
                    return false;
            }
        }

        // INTO needs at least one variable. Each is read by ParseTextKeyword and appended in
        // source order, and a trailing comma with no variable fails the call.
        if (GetLookAheadTokenKind() == TokenId.Into)
        {
            Advance();

            SimpleName variable;

            if (!ParseTextKeyword(out variable))
            {
                return false;
            }

            node.Variables.Add(variable);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseTextKeyword(out variable))
                {
                    return false;
                }
                node.Variables.Add(variable);
            }
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads either "FILE = expression" or "FILEGROUP = expression". The file value goes to
    /// FirstPart and the filegroup value to SecondPart, so exactly one of them is set on success.
    /// Any other leading token fails without consuming anything.
    /// </summary>
    private bool ParseFileOrFilegroup(out FileOrFilegroupSpec node)
    {
        node = new FileOrFilegroupSpec(LookAheadToken.TextRange);

        SqlExpression value;

        switch (GetLookAheadTokenKind())
        {
            case TokenId.File:
                Advance();
                node.SetFileType(FileOrFilegroupType.File);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out value))
                {
                    return false;
                }

                node.FirstPart = value;
                break;

            case TokenId.Filegroup:
                Advance();

                node.SetFileType(FileOrFilegroupType.Filegroup);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out value))
                {
                    return false;
                }

                node.SecondPart = value;
                break;

            default:
                return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Skips the keyword unchecked, reads "= 'string'" and stores the literal in Expression. The
    /// next four methods have the same shape and differ only in node type and target property, so a
    /// change to this syntax must be made in all five.
    /// </summary>
    private bool ParseIdentifierSetting(out SingleExpressionNode node)
    {
        node = new SingleExpressionNode(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }

        QuotedStringLiteral value;

        if (!ParseStringLiteral(out value))
        {
            return false;
        }

        node.Expression = value;

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Same shape as ParseIdentifierSetting, but yields a SingleExpressionNode3.
    /// </summary>
    private bool ParseNameSetting(out SingleExpressionNode3 node)
    {
        node = new SingleExpressionNode3(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }

        QuotedStringLiteral value;

        if (!ParseStringLiteral(out value))
        {
            return false;
        }

        node.Expression = value;

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Same shape; the literal becomes the wrapper's Child.
    /// </summary>
    private bool ParseOwnerSetting(out WrapperNode5 node)
    {
        node = new WrapperNode5(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }

        QuotedStringLiteral value;

        if (!ParseStringLiteral(out value))
        {
            return false;
        }

        node.Child = value;

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Same shape; the literal is stored in Value.
    /// </summary>
    private bool ParseTargetSetting(out AssignedIdentifierOption node)
    {
        node = new AssignedIdentifierOption(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }

        QuotedStringLiteral value;

        if (!ParseStringLiteral(out value))
        {
            return false;
        }

        node.Value = value;

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Same shape; the literal is stored in InnerNode.
    /// </summary>
    private bool ParseSchemaSetting(out ExpressionHolderNode node)
    {
        node = new ExpressionHolderNode(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }

        QuotedStringLiteral value;

        if (!ParseStringLiteral(out value))
        {
            return false;
        }

        node.InnerNode = value;

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Skips the leading token, then reads "( [expression] )" followed by an over clause. The
    /// argument is parsed only when a lookahead check says an expression can start, so "()" passes
    /// with Right unset. ParseOverClause must succeed, so its failure fails the whole call even
    /// after ')' was read.
    /// </summary>
    private bool ParseFirstValueCall(out ComparisonNode2 node)
    {
        node = new ComparisonNode2(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        // ExpressionStartTokens is a table indexed by token id. Any nonzero entry, or any of the
        // AheadIs checks, counts as the start of an argument.
        if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            SqlExpression argument;

            if (!ParseOrExpression(out argument))
            {
                return false;
            }

            node.Right = argument;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        FourPartNode overClause;

        if (!ParseOverClause(out overClause))
        {
            return false;
        }

        // The over clause is stored in Left and the argument in Right.
        node.Left = overClause;

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses the part after the first, unchecked keyword: BROWSE, XML with a mode and directives,
    /// or JSON with a mode and directives. A mode is required after XML and after JSON. An unknown
    /// mode or directive fails the call with earlier tokens already consumed.
    /// </summary>
    private bool ParseForClause(out ForClauseNode node)
    {
        node = new ForClauseNode(LookAheadToken.TextRange);

        Advance();

        // token and literal are scratch variables reused across the nested switches.
        TokenId token;
        QuotedStringLiteral literal;

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Browse:
                Advance();
                node.SetForClauseType(ForClauseType.Browse);
                break;
            case TokenId.Xml:
                Advance();
                node.SetForClauseType(ForClauseType.Xml);

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Path:
                        Advance();
                        node.SetForClauseXml(ForClauseXmlType.Path);

                        // The "('name')" suffix of PATH is optional: with no '(' the branch ends.
                        // Once '(' is seen, a string literal and ')' are required, and the literal
                        // is stored in Source.
                        if (GetLookAheadTokenKind() != TokenId.OpenParen)
                        {
                            break;
                        }

                        Advance();

                        if (!ParseStringLiteral(out literal))
                        {
                            return false;
                        }

                        node.Source = literal;

                        if (!TryConsumeToken(TokenId.CloseParen))
                        {
                            return false;
                        }

                        break;

                    // RAW uses the same optional suffix and also writes Source, so PATH and RAW
                    // share that property.
                    case TokenId.Raw:
                        Advance();

                        node.SetForClauseXml(ForClauseXmlType.Raw);

                        if (GetLookAheadTokenKind() != TokenId.OpenParen)
                        {
                            break;
                        }

                        Advance();

                        if (!ParseStringLiteral(out literal))
                        {
                            return false;
                        }

                        node.Source = literal;

                        if (!TryConsumeToken(TokenId.CloseParen))
                        {
                            return false;
                        }

                        break;

                    case TokenId.Auto:
                        Advance();
                        node.SetForClauseXml(ForClauseXmlType.Auto);
                        break;

                    case TokenId.Explicit:
                        Advance();
                        node.SetForClauseXml(ForClauseXmlType.Explicit);
                        break;

                    default:
                        return false;
                }

                // Each comma must be followed by a known directive. Directives are appended to
                // XmlDirectives in order with no duplicate check, so "TYPE, TYPE" adds Type twice.
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    switch (GetLookAheadTokenKind())
                    {
                        // BINARY must be followed by the BaseTerm token, and the pair is recorded
                        // as one Base64 directive.
                        case TokenId.Binary:
                            Advance();
                            if (!TryConsumeToken(TokenId.Base64))
                            {
                                return false;
                            }

                            node.XmlDirectives.Add(ForXmlDirective.Base64);
                            break;

                        case TokenId.Type:
                            Advance();
                            node.XmlDirectives.Add(ForXmlDirective.Type);
                            break;

                        // The optional ROOT name goes to Filter, so a second ROOT('x') overwrites
                        // the first.
                        case TokenId.Root:
                            Advance();
                            node.XmlDirectives.Add(ForXmlDirective.Root);

                            if (GetLookAheadTokenKind() != TokenId.OpenParen)
                            {
                                break;
                            }

                            Advance();

                            if (!ParseStringLiteral(out literal))
                            {
                                return false;
                            }

                            node.Filter = literal;

                            if (!TryConsumeToken(TokenId.CloseParen))
                            {
                                return false;
                            }

                            break;

                        case TokenId.Xmldata:
                            Advance();
                            node.XmlDirectives.Add(ForXmlDirective.XmlData);
                            break;

                        // The optional XMLSCHEMA argument goes to Condition, a separate property
                        // from the ROOT name.
                        case TokenId.Xmlschema:
                            Advance();
                            node.XmlDirectives.Add(ForXmlDirective.XmlSchema);

                            if (GetLookAheadTokenKind() != TokenId.OpenParen)
                            {
                                break;
                            }

                            Advance();

                            if (!ParseStringLiteral(out literal))
                            {
                                return false;
                            }

                            node.Condition = literal;

                            if (!TryConsumeToken(TokenId.CloseParen))
                            {
                                return false;
                            }

                            break;

                        case TokenId.Elements:
                            Advance();

                            node.XmlDirectives.Add(ForXmlDirective.Elements);

                            // ELEMENTS may take one modifier, ABSENT or XSINIL, and any other
                            // token leaves the modifier unset. Only one SetForClauseElements value
                            // is kept, so a later ELEMENTS with a different modifier replaces the
                            // earlier one.
                            token = GetLookAheadTokenKind();
                            if (token == TokenId.Absent || token == TokenId.Xsinil)
                            {
                                switch (token)
                                {
                                    case TokenId.Xsinil:
                                        Advance();
                                        node.SetForClauseElements(ForClauseElementsModifierType.XsInil);
                                        break;

                                    case TokenId.Absent:
                                        Advance();
                                        node.SetForClauseElements(ForClauseElementsModifierType.Absent);
                                        break;
                                }
                            }

                            break;

                        default:
                            return false;
                    }
                }

                break;

            case TokenId.Json:
                Advance();
                node.SetForClauseType(ForClauseType.Json);

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Auto:
                        Advance();
                        node.SetForClauseJson(ForClauseJsonType.Auto);
                        break;

                    case TokenId.Path:
                        Advance();
                        node.SetForClauseJson(ForClauseJsonType.Path);
                        break;

                    default:
                        return false;
                }

                // The if followed by the while accepts one or more directives after the mode, each
                // parsed by ParseJsonDirective. A comma with no valid directive after it fails the
                // call.
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    JsonDirectiveNode directive;

                    if (!ParseJsonDirective(out directive))
                    {
                        return false;
                    }

                    node.Items.Add(directive);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseJsonDirective(out directive))
                        {
                            return false;
                        }

                        node.Items.Add(directive);
                    }
                }

                break;

            default:
                return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Skips the function keyword, then reads "( columns , expression [, LANGUAGE expression] )".
    /// Columns are a parenthesised list of multi-part names, a single name, or '*', and
    /// SetFreeTextType records which form was used.
    /// </summary>
    private bool ParseFreeTextFunction(out FreeTextFunctionNode node)
    {
        node = new FreeTextFunctionNode(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        FullyQualifiedNameNode column;

        // A '(' right after the opening one selects the list form, which needs at least one name.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            node.SetFreeTextType(FreeTextFunctionParameterType.ColumnList);

            if (!ParseMultiPartIdentifier(out column))
            {
                return false;
            }

            node.Items.Add(column);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseMultiPartIdentifier(out column))
                {
                    return false;
                }

                node.Items.Add(column);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (ColumnNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            // Reached when ColumnNameStartTokens marks the lookahead or the lookahead is an
            // identifier; the single name becomes the only item.
            if (!ParseMultiPartIdentifier(out column))
            {
                return false;
            }

            node.Items.Add(column);
            node.SetFreeTextType(FreeTextFunctionParameterType.SingleColumn);
        }
        else if (GetLookAheadTokenKind() == TokenId.Multiplication)
        {
            // For '*' no name is added, so Items stays empty and only the Star type shows what was
            // written.
            if (!TryConsumeToken(TokenId.Multiplication))
            {
                return false;
            }

            node.SetFreeTextType(FreeTextFunctionParameterType.Star);
        }
        else
        {
            return false;
        }

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        SqlExpression value;

        if (!ParseOrExpression(out value))
        {
            return false;
        }

        node.Primary = value;

        // A second comma must introduce LANGUAGE, and any other token fails. The language
        // expression goes to Secondary, beside the search expression in Primary.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Language))
            {
                return false;
            }

            SqlExpression language;

            if (!ParseOrExpression(out language))
            {
                return false;
            }

            node.Secondary = language;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Skips the function keyword, then reads "( table , columns , source key [, LANGUAGE
    /// expression [, expression] | , expression] )". Columns are parsed with ParseSelectElement,
    /// either as a parenthesised list or as one element.
    /// </summary>
    private bool ParseFreeTextTableFunction(out TableOptionsNode3 node)
    {
        node = new TableOptionsNode3(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        FullyQualifiedNameNode table;

        if (!ParseMultiPartIdentifier(out table))
        {
            return false;
        }

        node.Table = table;

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        AssignmentNode2 column;

        // A '(' right after the comma selects the list form. Its elements are read until no comma
        // follows, and ')' then closes the list.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (!ParseSelectElement(out column))
            {
                return false;
            }

            node.Items.Add(column);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseSelectElement(out column))
                {
                    return false;
                }

                node.Items.Add(column);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsNamedArgument() || AheadIsCompoundAssignment() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            // The single-element lookahead test also admits named arguments and compound
            // assignments, which the argument test in ParseFirstValueCall does not.
            if (!ParseSelectElement(out column))
            {
                return false;
            }

            node.Items.Add(column);
        }
        else
        {
            return false;
        }

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        SqlExpression sourceKey;

        if (!ParseOrExpression(out sourceKey))
        {
            return false;
        }

        node.FirstBound = sourceKey;

        // After the source key, an optional comma introduces either LANGUAGE with an expression
        // and an optional further ", expression", or an expression directly. Both paths put the
        // last value in ThirdBound. For example, ", LANGUAGE @l, 5)" sets SecondBound to @l and
        // ThirdBound to 5, while ", 5)" sets only ThirdBound.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (GetLookAheadTokenKind() == TokenId.Language)
            {
                Advance();

                SqlExpression language;

                if (!ParseOrExpression(out language))
                {
                    return false;
                }

                node.SecondBound = language;

                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    SqlExpression lastValue;

                    if (!ParseOrExpression(out lastValue))
                    {
                        return false;
                    }

                    node.ThirdBound = lastValue;
                }
            }
            else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
            {
                // Without LANGUAGE, the comma must be followed by something the lookahead checks
                // accept as an expression start.
                SqlExpression lastValue;

                if (!ParseOrExpression(out lastValue))
                {
                    return false;
                }

                node.ThirdBound = lastValue;
            }
            else
            {
                return false;
            }
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Skips its first token and reads one or more comma-separated table sources with no
    /// surrounding parentheses. The list ends at the first token that is not a comma.
    /// </summary>
    private bool ParseSearchKeyList(out TableSourceList node)
    {
        node = new TableSourceList(LookAheadToken.TextRange);

        Advance();

        TableSourceNode tableSource;

        if (!ParseTableSource(out tableSource))
        {
            return false;
        }

        node.TableSources.Add(tableSource);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseTableSource(out tableSource))
            {
                return false;
            }

            node.TableSources.Add(tableSource);
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads a dotted name of one to four parts, optionally preceded by a dot and followed by
    /// COLLATE, and maps the parts onto server, database, schema and object counted from the right.
    /// A lone '*' is also accepted as the object name.
    /// </summary>
    private bool ParseMultiPartIdentifier(out FullyQualifiedNameNode node)
    {
        node = new FullyQualifiedNameNode(LookAheadToken.TextRange);

        SimpleName first = null;
        SimpleName second = null;
        SimpleName third = null;
        SimpleName fourth = null;
        SimpleName collation = null;

        // A leading dot is skipped without being recorded.
        if (GetLookAheadTokenKind() == TokenId.Dot)
        {
            Advance();
        }

        TokenId token = GetLookAheadTokenKind();

        // The first part may be an identifier, a local variable read by ParseTextKeyword, or a
        // TempVar token read by ParseIdentifier3; identifiers are tried first.
        if (token == TokenId.LocalVar || token == TokenId.TempVar || AheadIsIdentifier())
        {
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier2(out first))
                {
                    return false;
                }
            }
            else if (token == TokenId.LocalVar)
            {
                if (!ParseTextKeyword(out first))
                {
                    return false;
                }
            }
            else
            {
                if (!ParseIdentifier3(out first))
                {
                    return false;
                }
            }

            // After the first dot the second part is optional. If the lookahead is not a name or
            // '*', second stays null and the next dot moves on to the third part; for example,
            // "db..t" leaves second null and third "t".
            if (GetLookAheadTokenKind() == TokenId.Dot)
            {
                Advance();

                token = GetLookAheadTokenKind();

                if (token == TokenId.TempVar || token == TokenId.Multiplication || AheadIsIdentifier())
                {
                    if (!ParseNamePart(out second))
                    {
                        return false;
                    }
                }

                // Once the dot before a third or fourth part is seen, that part must parse, so
                // "a.b." fails the call.
                if (GetLookAheadTokenKind() == TokenId.Dot)
                {
                    Advance();

                    if (!ParseNamePart(out third))
                    {
                        return false;
                    }
                }

                if (GetLookAheadTokenKind() == TokenId.Dot)
                {
                    Advance();

                    if (!ParseNamePart(out fourth))
                    {
                        return false;
                    }
                }
            }

            // COLLATE is accepted only after a name, not after '*', and the collation goes to
            // Inner.
            if (GetLookAheadTokenKind() == TokenId.Collate)
            {
                Advance();

                if (!ParseIdentifier2(out collation))
                {
                    return false;
                }
            }
        }
        else if (token == TokenId.Multiplication)
        {
            if (!TryConsumeToken(TokenId.Multiplication))
            {
                return false;
            }

            // The '*' is consumed and kept as a SimpleName holding its own text.
            first = new SimpleName(TokenText, Token.TextRange);
        }
        else
        {
            return false;
        }

        SimpleName server = null;
        SimpleName database = null;
        SimpleName schema = null;
        SimpleName objectName;

        // Parts map from the right. One part is the object, two are schema.object, four are
        // server.database.schema.object, and three fall to the last branch as
        // database.schema.object. That branch also covers "db..t": second is null, giving database
        // "db", no schema and object "t".
        if (second == null && third == null && fourth == null)
        {
            objectName = first;
        }
        else if (third == null && fourth == null)
        {
            schema = first;
            objectName = second;
        }
        else if (third != null && fourth != null)
        {
            server = first;
            database = second;
            schema = third;
            objectName = fourth;
        }
        else
        {
            database = first;
            schema = second;
            objectName = third;
        }

        node.ServerIdentifier = server;
        node.DatabaseIdentifier = database;
        node.SchemaIdentifier = schema;
        node.ObjectIdentifier = objectName;
        node.Inner = collation;

        node.EndOffset = Token.EndOffset;
        return true;

        // Reads one later part: an identifier, a TempVar token or '*'. Anything else returns false
        // without consuming, and the caller turns that into failure.
        bool ParseNamePart(out SimpleName part)
        {
            part = null;

            if (AheadIsIdentifier())
            {
                return ParseIdentifier2(out part);
            }

            switch (GetLookAheadTokenKind())
            {
                case TokenId.TempVar:
                    return ParseIdentifier3(out part);

                case TokenId.Multiplication:
                    Advance();
                    part = new SimpleName(TokenText, Token.TextRange);
                    return true;

                default:
                    return false;
            }
        }
    }
    /// <summary>
    /// Reads a column name, then optional "TYPE COLUMN name", optional "LANGUAGE name" and an
    /// optional STATISTICAL_SEMANTICS keyword, in that fixed order. The trailing keyword is
    /// consumed but not stored, so the node does not show whether it was present.
    /// </summary>
    private bool ParseStatisticalSemantics(out RangeExpressionNode node)
    {
        node = new RangeExpressionNode(LookAheadToken.TextRange);

        SimpleName column;

        if (!ParseIdentifier2(out column))
        {
            return false;
        }

        node.FirstOperand = column;

        // TYPE must be followed by COLUMN and a name; if either is missing the call fails with
        // TYPE already consumed.
        if (GetLookAheadTokenKind() == TokenId.Type)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Column))
            {
                return false;
            }

            SimpleName typeColumn;

            if (!ParseIdentifier2(out typeColumn))
            {
                return false;
            }

            node.SecondOperand = typeColumn;
        }

        if (GetLookAheadTokenKind() == TokenId.Language)
        {
            Advance();

            SimpleName language;

            if (!ParseIdentifier2(out language))
            {
                return false;
            }

            node.ThirdOperand = language;
        }

        if (GetLookAheadTokenKind() == TokenId.Statistical_Semantics)
        {
            Advance();
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses CONTAINSTABLE or FREETEXTTABLE as "( table , columns , search condition [, LANGUAGE
    /// expression] [, expression] )" followed by an optional alias. The function kind is set first.
    /// The column part accepts a parenthesised list or one name, and ColumnNameStartTokens or the
    /// identifier check decides the single-name case.
    /// </summary>
    private bool ParseFullTextTableFunction(out FullTextSearchNode node)
    {
        node = new FullTextSearchNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Containstable:
                Advance();
                node.SetFunctionType(FullTextSearchFunctionType.ContainsTable);
                break;

            case TokenId.Freetexttable:
                Advance();
                node.SetFunctionType(FullTextSearchFunctionType.FreeTextTable);
                break;

            default:
                return false;
        }

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        FullyQualifiedNameNode table;

        if (!ParseMultiPartIdentifier(out table))
        {
            return false;
        }

        node.Language = table;

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        FullyQualifiedNameNode column;

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (!ParseMultiPartIdentifier(out column))
            {
                return false;
            }

            node.Columns.Add(column);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseMultiPartIdentifier(out column))
                {
                    return false;
                }

                node.Columns.Add(column);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (ColumnNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseMultiPartIdentifier(out column))
            {
                return false;
            }

            node.Columns.Add(column);
        }
        else
        {
            return false;
        }

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        SqlExpression searchCondition;

        if (!ParseOrExpression(out searchCondition))
        {
            return false;
        }

        node.SearchKey = searchCondition;

        // The first comma after the search condition must introduce LANGUAGE, so a final value is
        // read only when a language argument comes before it. For example, ", LANGUAGE @l, 10)"
        // stores @l in SearchValue and 10 in Options, while ", 10)" fails.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Language))
            {
                return false;
            }

            SqlExpression language;

            if (!ParseOrExpression(out language))
            {
                return false;
            }

            node.SearchValue = language;
        }

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            SqlExpression topCount;

            if (!ParseOrExpression(out topCount))
            {
                return false;
            }

            node.Options = topCount;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // AheadIsAliasName decides whether an alias follows. AS is optional, and the alias name is
        // kept in Query.
        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }

            SimpleName alias;

            if (!ParseIdentifier2(out alias))
            {
                return false;
            }

            node.Query = alias;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
}
