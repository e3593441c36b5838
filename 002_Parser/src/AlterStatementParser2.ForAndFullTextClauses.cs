/*
 * Recursive-descent routines that turn T-SQL fragments into syntax nodes: column definitions,
 * external table and reject options, FETCH, FOR XML/JSON, full-text and semantic functions, and
 * multi-part names. Every routine follows the same contract. It creates its out node from the
 * lookahead token's range before consuming anything, so the node is non-null even on failure. It
 * then steps through tokens with Advance and TryConsumeToken and returns false at the first token
 * that does not fit. On success it sets EndOffset from Token, the last consumed token, so the node
 * spans exactly the text read. The routines call one another, with ParseMultiPartIdentifier shared
 * by the free-text, semantic and full-text table parsers, and several begin with an unchecked
 * Advance, so callers must already have matched the leading keyword.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// Parse column definition:
    ///   column_name data_type [ COLLATE collation_name ] [ NULL | NOT NULL ]
    /// </summary>
    private bool ParseColumnDefinition(out ColumnDefinitionNode7 node)
    {
        // The lookahead is captured before any parsing, so the node starts at the column name;
        // only EndOffset is adjusted at the end.
        var token = LookAheadToken;
        node = new(token.TextRange);

        // column_name
        if (!ParseIdentifier(out var columnName))
        {
            return false;
        }
        node.Column = columnName;

        // data_type
        if (!ParseDataType(out var dataType))
        {
            return false;
        }
        // The parsed data type is stored in DefaultValue, the only member this routine fills for
        // it.
        node.DefaultValue = dataType;

        // COLLATE
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            // COLLATE is optional, but once it is consumed a collation identifier must follow or
            // the whole definition fails; the name goes to Extra.
            Advance();

            if (!ParseIdentifier(out var collation))
            {
                return false;
            }
            node.Extra = collation;
        }

        // Nullability is optional. Only a NOT or NULL lookahead enters this block, so a definition
        // such as "Price money" ends right after its type with nullability left unset.
        var kind = GetLookAheadTokenKind();
        if (kind == TokenId.Not || kind == TokenId.Null)
        {
            if ((kind = GetLookAheadTokenKind()) == TokenId.Not)
            {
                // NOT must be followed by NULL. "NOT" alone, or "NOT DEFAULT", returns false after
                // NOT has already been consumed.
                Advance();

                if (!TryConsumeToken(TokenId.Null))
                {
                    return false;
                }
                node.SetNullable(true);
            }
            else if (kind == TokenId.Null)
            {
                Advance();

                node.SetNullable(false);
            }
            else
            {
                return false;
            }
        }
        // Token is the last consumed token, so the end offset falls on the type, the collation
        // name or the NULL keyword, whichever came last.
        token = Token;
        node.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse external_data_option:
    ///   DATA_SOURCE = &lt;External_Data_Source_Name&gt;
    ///   | FILE_FORMAT = external_file_format_name
    ///   | LOCATION = &lt;URI_path|string&gt;
    ///   | reject_option [ ,...n ]
    /// </summary>
    private bool ParseExternalTableOption(out ExternalTableStatement node)
    {
        node = new(LookAheadToken.TextRange);

        // Each call reads exactly one option; the surrounding parentheses and the commas between
        // options are handled by ParseExternalTableOptions.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Data_Source:
                Advance();
                node.SetOption(ExternalTableOptionType.DataSource);

                // Each of the three named options requires "=" right after its keyword; a missing
                // equals sign fails after the keyword has been consumed.
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseIdentifier(out var dataSourceName))
                {
                    return false;
                }
                node.Location = dataSourceName;
                break;
            case TokenId.File_Format:
                Advance();
                node.SetOption(ExternalTableOptionType.FileFormat);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseIdentifier(out var fileFormatName))
                {
                    return false;
                }
                node.FileFormat = fileFormatName;
                break;
            case TokenId.Location:
                Advance();
                node.SetOption(ExternalTableOptionType.Location);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // LOCATION takes a string literal operand, unlike DATA_SOURCE and FILE_FORMAT,
                // which take identifiers.
                if (!ParseStringLiteralOperand(out var locationPath))
                {
                    return false;
                }
                node.DataSource = locationPath;
                break;
            default:
                // Any other token enters the reject-option branch only when RejectOptionStartTokens has a nonzero
                // entry at its token id. ParseRejectOption still checks the keyword itself and
                // fails on anything it does not know.
                if (RejectOptionStartTokens[(int)LookAheadToken.Id] != 0)
                {
                    if (!ParseRejectOption(out var firstRejectOption))
                    {
                        return false;
                    }
                    node.Options.Add(firstRejectOption);
                    node.SetOption(ExternalTableOptionType.RejectOption);

                    // Once a reject option is read, every following comma is consumed here and
                    // must introduce another reject option. A run of reject options therefore
                    // becomes one node and one item of the outer list, and a comma followed by a
                    // different kind of option makes ParseRejectOption return false.
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseRejectOption(out var nextRejectOption))
                        {
                            return false;
                        }
                        node.Options.Add(nextRejectOption);
                    }
                }
                else
                {
                    return false;
                }
                break;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse external_table_option list: ( external_table_option [ ,...n ] ).
    /// CREATE EXTERNAL TABLE
    /// </summary>
    private bool ParseExternalTableOptions(out ItemListNode10 node)
    {
        node = new(LookAheadToken.TextRange);

        // Advance skips the keyword that introduces the list without checking its kind, so the
        // caller must have matched it. An opening parenthesis is then required.
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        // At least one option is required: "()" fails because ParseExternalTableOption rejects the
        // closing parenthesis.
        if (!ParseExternalTableOption(out var firstOption))
        {
            return false;
        }
        node.Items.Add(firstOption);

        // Commas between options are consumed here and the closing parenthesis must follow the
        // last option. For example, "WITH (DATA_SOURCE = src, FILE_FORMAT = fmt)" yields two
        // items.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseExternalTableOption(out var nextOption))
            {
                return false;
            }
            node.Items.Add(nextOption);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse reject_option:
    ///   REJECT_TYPE = { value | percentage }
    ///   | REJECT_VALUE = &lt;reject_value&gt;
    ///   | REJECT_SAMPLE_VALUE = &lt;reject_sample_value&gt;
    ///   | REJECTED_ROW_LOCATION = &lt;directory_location&gt;
    /// </summary>
    private bool ParseRejectOption(out RejectClause node)
    {
        node = new(LookAheadToken.TextRange);

        // Every reject option has the form keyword "=" value. A token outside the four keywords
        // returns false with nothing consumed.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Reject_Type:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // REJECT_TYPE accepts only the PERCENTAGE or VALUE keyword; any other token after
                // the equals sign fails.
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

                // REJECT_VALUE and REJECT_SAMPLE_VALUE take a full expression through
                // ParseOrExpression, stored in Secondary and Primary respectively, so each node
                // carries at most one of them.
                if (!ParseOrExpression(out var rejectValue))
                {
                    return false;
                }
                node.Secondary = rejectValue;
                break;
            case TokenId.Reject_Sample_Value:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out var rejectSampleValue))
                {
                    return false;
                }
                node.Primary = rejectSampleValue;
                break;
            case TokenId.Rejected_Row_Location:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // REJECTED_ROW_LOCATION accepts only a string literal operand, which is stored in
                // Option.
                if (!ParseStringLiteralOperand(out var rowLocation))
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
    /// Parse fetch_cursor:
    ///   FETCH
    ///   [ [ NEXT | PRIOR | FIRST | LAST
    ///       | ABSOLUTE { n | @nvar }
    ///       | RELATIVE { n | @nvar }
    ///     ]
    ///     FROM
    ///   ]
    ///   [ GLOBAL ] cursor_name | @cursor_variable
    ///   [ INTO @variable_name [ ,...n ] ]
    /// </summary>
    private bool ParseFetchClause(out FetchStatement node)
    {
        node = new(LookAheadToken.TextRange);

        // Advance consumes FETCH itself; the caller is expected to have matched it.
        Advance();

        // The entry in bcya for the lookahead's token id decides whether an orientation-and-FROM
        // prefix is present. When it is zero, parsing goes straight to the optional GLOBAL and the
        // cursor name.
        if (bcya[(int)LookAheadToken.Id] != 0)
        {
            // bcyb then selects whether an orientation keyword is present. When bcya admits the
            // token but bcyb does not, the switch is skipped and FROM alone must follow.
            if (bcyb[(int)LookAheadToken.Id] != 0)
            {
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
                    case TokenId.Absolute:
                        Advance();
                        node.SetFetchMode(FetchMode.Absolute);

                        // ABSOLUTE and RELATIVE take an expression, so both a literal such as 5
                        // and a variable such as @n are read by ParseOrExpression and stored in
                        // VariableNode.
                        if (!ParseOrExpression(out var absolutePosition))
                        {
                            return false;
                        }
                        node.VariableNode = absolutePosition;
                        break;
                    case TokenId.Relative:
                        Advance();
                        node.SetFetchMode(FetchMode.Relative);

                        if (!ParseOrExpression(out var relativePosition))
                        {
                            return false;
                        }
                        node.VariableNode = relativePosition;
                        break;
                    default:
                        return false;
                }
            }

            // FROM is required whenever the prefix was entered; "FETCH NEXT c" without FROM
            // returns false at this point.
            if (!TryConsumeToken(TokenId.From))
            {
                return false;
            }
        }

        // GLOBAL is optional and is recorded through SetIsAbsolute(true).
        if (GetLookAheadTokenKind() == TokenId.Global)
        {
            Advance();
            node.SetIsAbsolute(true);
        }

        // The cursor is either a plain identifier or a temp-var token, both stored in
        // CursorExpression, or a local variable, stored in OffsetExpression. Any other token
        // fails.
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier(out var cursorName))
            {
                return false;
            }
            node.CursorExpression = cursorName;
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                    // ParseStringIdentifier is given the local-variable token directly, with no
                    // Advance before it, so it consumes the variable itself.
                    if (!ParseStringIdentifier(out var cursorVariable))
                    {
                        return false;
                    }
                    node.OffsetExpression = cursorVariable;
                    break;
                case TokenId.TempVar:
                    Advance();
                    // After Advance, Token is the temp-var token, so its text and range build the
                    // name directly.
                    node.CursorExpression = new SimpleName(TokenText, Token.TextRange);
                    break;
                default:
                    return false;
            }
        }

        // INTO is optional, but once present at least one variable must follow and each comma
        // requires another. For example, "INTO @a, @b" adds two entries to Variables.
        if (GetLookAheadTokenKind() == TokenId.Into)
        {
            Advance();

            if (!ParseStringIdentifier(out var firstVariable))
            {
                return false;
            }
            node.Variables.Add(firstVariable);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseStringIdentifier(out var nextVariable))
                {
                    return false;
                }
                node.Variables.Add(nextVariable);
            }
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse filegroup: { FILE | FILEGROUP } = expression
    /// </summary>
    private bool ParseFileOrFilegroup(out FileOrFilegroupSpec node)
    {
        node = new(LookAheadToken.TextRange);

        // Exactly one of FILE or FILEGROUP is read, followed by "=" and any expression. The value
        // goes to FirstPart for FILE and to SecondPart for FILEGROUP, so the other part stays
        // unset.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.File:
                Advance();
                node.SetFileType(FileOrFilegroupType.File);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out var fileName))
                {
                    return false;
                }
                node.FirstPart = fileName;
                break;
            case TokenId.Filegroup:
                Advance();
                node.SetFileType(FileOrFilegroupType.Filegroup);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out var filegroupName))
                {
                    return false;
                }
                node.SecondPart = filegroupName;
                break;
            default:
                return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse option_name = 'string_literal'
    /// </summary>
    private bool ParseStorageOption(out SingleExpressionNode node)
    {
        node = new(LookAheadToken.TextRange);

        // Advance consumes the option name without checking its kind; which names lead here is the
        // caller's decision. The four routines below repeat this keyword "=" string-literal shape
        // and differ only in node type and in the member that holds the literal.
        Advance();

        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }

        // Only a string literal operand is accepted, so "OPT = 1" or "OPT = name" fails.
        if (!ParseStringLiteralOperand(out var value))
        {
            return false;
        }
        node.Expression = value;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse option_name = 'string_literal'
    /// </summary>
    private bool ParseTableOption(out SingleExpressionNode3 node)
    {
        node = new(LookAheadToken.TextRange);

        // Same shape as ParseStorageOption; the literal is stored in Expression of the
        // SingleExpressionNode3.
        Advance();

        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }

        if (!ParseStringLiteralOperand(out var value))
        {
            return false;
        }
        node.Expression = value;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse option_name = 'string_literal'
    /// </summary>
    private bool ParseResultOption(out WrapperNode5 node)
    {
        node = new(LookAheadToken.TextRange);

        // Same shape again; the literal is stored in Child.
        Advance();

        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }

        if (!ParseStringLiteralOperand(out var value))
        {
            return false;
        }
        node.Child = value;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse option_name = 'string_literal'
    /// </summary>
    private bool ParseFileOption(out AssignedIdentifierOption node)
    {
        node = new(LookAheadToken.TextRange);

        // Same shape again; the literal is stored in axob.
        Advance();

        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }

        if (!ParseStringLiteralOperand(out var value))
        {
            return false;
        }
        node.Value = value;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse option_name = 'string_literal'
    /// </summary>
    private bool ParseModeOption(out ExpressionHolderNode node)
    {
        node = new(LookAheadToken.TextRange);

        // Same shape again; the literal is stored in InnerNode.
        Advance();

        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }

        if (!ParseStringLiteralOperand(out var value))
        {
            return false;
        }
        node.InnerNode = value;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse function_name ( [ expression ] ) over_clause
    /// </summary>
    private bool ParseFunctionCall(out ComparisonNode2 node)
    {
        node = new(LookAheadToken.TextRange);

        // Advance consumes the function name unchecked; an opening parenthesis must follow.
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        // The argument is optional. It is parsed only when TermStartTokens or one of the AheadIs checks says
        // the lookahead can start an expression, so "f()" goes straight to the closing parenthesis
        // with Right left unset.
        if (TermStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            if (!ParseOrExpression(out var argument))
            {
                return false;
            }
            node.Right = argument;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // The OVER clause is mandatory: if ParseOverClause fails, for example on "f(x)" with
        // nothing after it, the whole call fails. The argument is stored in Right and the OVER
        // clause in Left.
        if (!ParseOverClause(out var overClause))
        {
            return false;
        }
        node.Left = overClause;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse for_clause:
    ///   FOR BROWSE
    ///   | FOR XML
    ///       { RAW [ ( 'ElementName' ) ]
    ///       | AUTO
    ///       | EXPLICIT
    ///       | PATH [ ( 'ElementName' ) ]
    ///       }
    ///       [ , { BINARY BASE64
    ///           | TYPE
    ///           | ROOT [ ( 'RootName' ) ] 
    ///           | XMLDATA
    ///           | XMLSCHEMA ( 'http://schemas.microsoft.com/sqlserver/2001/TargetNamespace' )
    ///           | ELEMENTS { XSINIL | ABSENT }       
    ///           }
    ///           [ ,...n ]
    ///        ]
    ///   | FOR JSON
    ///       { AUTO | PATH }
    ///       [ , { ROOT [ ( 'RootName' ) ] | INCLUDE_NULL_VALUES | WITHOUT_ARRAY_WRAPPER } ]
    /// </summary>
    private bool ParseForClause(out ForClauseNode node)
    {
        node = new(LookAheadToken.TextRange);

        // Advance consumes FOR; the next token must then be BROWSE, XML or JSON, and anything else
        // fails.
        Advance();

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

                        // The parenthesised element name is optional for PATH and RAW. When "(" is
                        // present, a string literal and ")" must follow, and the name is stored in
                        // Source.
                        if (GetLookAheadTokenKind() == TokenId.OpenParen)
                        {
                            Advance();
                            if (!ParseStringLiteralOperand(out var pathElementName))
                            {
                                return false;
                            }
                            node.Source = pathElementName;

                            if (!TryConsumeToken(TokenId.CloseParen))
                            {
                                return false;
                            }
                        }
                        break;
                    case TokenId.Raw:
                        Advance();
                        node.SetForClauseXml(ForClauseXmlType.Raw);

                        if (GetLookAheadTokenKind() == TokenId.OpenParen)
                        {
                            Advance();
                            if (!ParseStringLiteralOperand(out var rawElementName))
                            {
                                return false;
                            }
                            node.Source = rawElementName;

                            if (!TryConsumeToken(TokenId.CloseParen))
                            {
                                return false;
                            }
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

                // The directive list starts only at a comma. Each loop pass begins with Advance,
                // which consumes the comma the previous check saw, then reads one directive, and
                // the loop ends when the next token is not a comma. For example, ", TYPE,
                // ROOT('r')" adds Type and then Root and sets Filter to 'r'.
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    while (true)
                    {
                        Advance();

                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.Binary:
                                Advance();

                                // BINARY is valid only as BINARY BASE64, which is recorded as the
                                // single Base64 directive.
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
                            case TokenId.Root:
                                Advance();
                                // The Root directive is added before its optional name is read;
                                // the name in parentheses goes to Filter.
                                node.XmlDirectives.Add(ForXmlDirective.Root);

                                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                                {
                                    Advance();

                                    if (!ParseStringLiteralOperand(out var rootName))
                                    {
                                        return false;
                                    }
                                    node.Filter = rootName;

                                    if (!TryConsumeToken(TokenId.CloseParen))
                                    {
                                        return false;
                                    }
                                }
                                break;
                            case TokenId.Xmldata:
                                Advance();
                                node.XmlDirectives.Add(ForXmlDirective.XmlData);
                                break;
                            case TokenId.Xmlschema:
                                Advance();
                                // The optional namespace string after XMLSCHEMA is stored in
                                // Condition; the directive is added whether or not it is present.
                                node.XmlDirectives.Add(ForXmlDirective.XmlSchema);

                                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                                {
                                    Advance();

                                    if (!ParseStringLiteralOperand(out var targetNamespace))
                                    {
                                        return false;
                                    }
                                    node.Condition = targetNamespace;

                                    if (!TryConsumeToken(TokenId.CloseParen))
                                    {
                                        return false;
                                    }
                                }
                                break;
                            case TokenId.Elements:
                                Advance();
                                node.XmlDirectives.Add(ForXmlDirective.Elements);

                                // The XSINIL or ABSENT modifier is optional. This switch has no
                                // default, so ELEMENTS alone leaves the modifier unset and parsing
                                // continues.
                                switch (GetLookAheadTokenKind())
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
                                break;
                            default:
                                // An unknown directive after a comma fails; this includes a
                                // trailing comma with nothing valid after it.
                                return false;
                        }

                        if (GetLookAheadTokenKind() != TokenId.Comma)
                        {
                            break;
                        }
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

                // Options after AUTO or PATH are read by ParseJsonDirective. Each comma must be
                // followed by a valid directive, and every directive read is added to Items.
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (!ParseJsonDirective(out var firstDirective))
                    {
                        return false;
                    }
                    node.Items.Add(firstDirective);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseJsonDirective(out var nextDirective))
                        {
                            return false;
                        }
                        node.Items.Add(nextDirective);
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
    /// Parse FREETEXT ( { column_name | ( column_list ) | * } 
    ///   , 'freetext_string' 
    ///   [ , LANGUAGE language_term ] )
    /// </summary>
    private bool ParseFreeTextFunction(out FreeTextFunctionNode node)
    {
        node = new(LookAheadToken.TextRange);

        // Advance consumes the FREETEXT keyword; an opening parenthesis must follow.
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        // The column argument takes one of three forms: a parenthesised list (ColumnList), a
        // single name admitted by ObjectNameStartTokens or the identifier check (SingleColumn), or "*" (Star, with
        // no item added).
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            node.SetFreeTextType(FreeTextFunctionParameterType.ColumnList);

            // Column names go through ParseMultiPartIdentifier, so qualified forms such as t.Notes
            // are accepted; "(a, b)" yields two items.
            if (!ParseMultiPartIdentifier(out var firstColumn))
            {
                return false;
            }
            node.Items.Add(firstColumn);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseMultiPartIdentifier(out var nextColumn))
                {
                    return false;
                }
                node.Items.Add(nextColumn);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseMultiPartIdentifier(out var column))
            {
                return false;
            }
            node.Items.Add(column);
            node.SetFreeTextType(FreeTextFunctionParameterType.SingleColumn);
        }
        else if (GetLookAheadTokenKind() == TokenId.Multiplication)
        {
            // The lookahead was just checked to be "*", and this call consumes it.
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

        // A comma must separate the column argument from the search text, which may be any
        // expression and is stored in Primary.
        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        if (!ParseOrExpression(out var freeTextString))
        {
            return false;
        }
        node.Primary = freeTextString;

        // A further comma must be followed by LANGUAGE and a term, stored in Secondary.
        // FREETEXT(col, 'x', 1033) fails because LANGUAGE is missing.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Language))
            {
                return false;
            }

            if (!ParseOrExpression(out var languageTerm))
            {
                return false;
            }
            node.Secondary = languageTerm;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse function ( table ,
    ///   { select_element | ( select_element [ ,...n ] ) } ,
    ///   expression
    ///   [ , LANGUAGE language_term [ , expression ] | , expression ]
    ///   )
    /// </summary>
    private bool ParseSemanticFunction(out TableOptionsNode3 node)
    {
        node = new(LookAheadToken.TextRange);

        // Advance consumes the function name unchecked. The first argument is a table name parsed
        // as a multi-part identifier and stored in Table.
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseMultiPartIdentifier(out var table))
        {
            return false;
        }
        node.Table = table;

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        // The column argument is either a parenthesised list of select elements or a single
        // element. The single form is accepted only when TermStartTokens or one of the AheadIs checks says
        // the lookahead can start an element; otherwise the call fails.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (!ParseSelectElement(out var firstElement))
            {
                return false;
            }
            node.Items.Add(firstElement);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseSelectElement(out var nextElement))
                {
                    return false;
                }
                node.Items.Add(nextElement);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (TermStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsNamedArgument() || AheadIsCompoundAssignment() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            if (!ParseSelectElement(out var element))
            {
                return false;
            }
            node.Items.Add(element);
        }
        else
        {
            return false;
        }

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        // The third argument is required, may be any expression, and is stored in FirstBound.
        if (!ParseOrExpression(out var firstBound))
        {
            return false;
        }
        node.FirstBound = firstBound;

        // One more comma may introduce either LANGUAGE with a term and an optional further
        // expression, or a plain expression. For example, "(T, c, k, LANGUAGE 1033, 10)" sets
        // SecondBound to 1033 and ThirdBound to 10, while "(T, c, k, 10)" sets only ThirdBound.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (GetLookAheadTokenKind() == TokenId.Language)
            {
                Advance();

                if (!ParseOrExpression(out var languageTerm))
                {
                    return false;
                }
                node.SecondBound = languageTerm;

                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (!ParseOrExpression(out var thirdBound))
                    {
                        return false;
                    }
                    node.ThirdBound = thirdBound;
                }
            }
            else if (TermStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
            {
                if (!ParseOrExpression(out var lastBound))
                {
                    return false;
                }
                node.ThirdBound = lastBound;
            }
            else
            {
                // A comma followed by neither LANGUAGE nor a token that can start an expression
                // fails.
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
    /// Parse keyword table_source [ ,...n ]
    /// </summary>
    private bool ParseTableHintClause(out TableSourceList node)
    {
        node = new(LookAheadToken.TextRange);

        // Advance consumes the introducing keyword unchecked. One or more comma-separated table
        // sources follow, each parsed by ParseJoinedTableSource and collected in TableSources in order.
        Advance();

        if (!ParseJoinedTableSource(out var firstSource))
        {
            return false;
        }
        node.TableSources.Add(firstSource);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseJoinedTableSource(out var nextSource))
            {
                return false;
            }
            node.TableSources.Add(nextSource);
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse schema-qualified column_or_function_name.
    /// </summary>
    private bool ParseMultiPartIdentifier(out FullyQualifiedNameNode node)
    {
        var startToken = LookAheadToken;
        node = new(startToken.TextRange);

        SimpleName? firstPart = null, secondPart = null, thirdPart = null, fourthPart = null;
        // A leading dot is skipped, so ".dbo.T" parses the same as "dbo.T".
        if (GetLookAheadTokenKind() == TokenId.Dot)
        {
            Advance();
        }

        // The first part may be an identifier, a local variable or a temp-var token; a lone "*" is
        // handled by the outer else branch instead.
        if (GetLookAheadTokenKind() is TokenId.LocalVar or TokenId.TempVar || AheadIsIdentifier())
        {
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier(out firstPart))
                {
                    return false;
                }
            }
            else
            {
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.LocalVar:
                        if (!ParseStringIdentifier(out firstPart))
                        {
                            return false;
                        }
                        break;
                    case TokenId.TempVar:
                        // ParseTempVariableName reads temp-var parts here and in each later position.
                        if (!ParseTempVariableName(out firstPart))
                        {
                            return false;
                        }
                        break;
                    default:
                        return false;
                }
            }

            // Each later part is optional and introduced by a dot. From the second part on, "*" is
            // also accepted and is named from the consumed token, so "t.*" ends with "*" as its
            // last part.
            if (GetLookAheadTokenKind() == TokenId.Dot)
            {
                Advance();

                // If the token after this dot fits none of the listed kinds, the dot has already
                // been consumed and secondPart stays null without a failure.
                if (GetLookAheadTokenKind() is TokenId.TempVar or TokenId.Multiplication || AheadIsIdentifier())
                {
                    if (AheadIsIdentifier())
                    {
                        if (!ParseIdentifier(out secondPart))
                        {
                            return false;
                        }
                    }
                    else
                    {
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.TempVar:
                                if (!ParseTempVariableName(out secondPart))
                                {
                                    return false;
                                }
                                break;
                            case TokenId.Multiplication:
                                Advance();
                                secondPart = new(TokenText, Token.TextRange);
                                break;
                            default:
                                return false;
                        }
                    }
                }
            }

            // The third and fourth positions have no such guard: after their dot, anything other
            // than an identifier, a temp-var token or "*" fails.
            if (GetLookAheadTokenKind() == TokenId.Dot)
            {
                Advance();

                if (AheadIsIdentifier())
                {
                    if (!ParseIdentifier(out thirdPart))
                    {
                        return false;
                    }
                }
                else
                {
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.TempVar:
                            if (!ParseTempVariableName(out thirdPart))
                            {
                                return false;
                            }
                            break;
                        case TokenId.Multiplication:
                            Advance();
                            thirdPart = new(TokenText, Token.TextRange);
                            break;
                        default:
                            return false;
                    }
                }
            }

            if (GetLookAheadTokenKind() == TokenId.Dot)
            {
                Advance();

                if (AheadIsIdentifier())
                {
                    if (!ParseIdentifier(out fourthPart))
                    {
                        return false;
                    }
                }
                else
                {
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.TempVar:
                            if (!ParseTempVariableName(out fourthPart))
                            {
                                return false;
                            }
                            break;
                        case TokenId.Multiplication:
                            Advance();
                            fourthPart = new(TokenText, Token.TextRange);
                            break;
                        default:
                            return false;
                    }
                }
            }

            // An optional COLLATE with a collation name may follow the name; the collation is
            // stored in Inner.
            if (GetLookAheadTokenKind() == TokenId.Collate)
            {
                Advance();

                if (!ParseIdentifier(out var collation))
                {
                    return false;
                }
                node.Inner = collation;
            }
        }
        else if (GetLookAheadTokenKind() == TokenId.Multiplication)
        {
            // The lookahead was just checked to be "*"; it is consumed and its text becomes the
            // only part.
            if (!TryConsumeToken(TokenId.Multiplication))
            {
                return false;
            }
            firstPart = new(TokenText, Token.TextRange);
        }
        else
        {
            return false;
        }

        SimpleName? server = null, database = null, schema = null, objectName;
        // Parts are mapped right-aligned, with the last part given always becoming the object. "T"
        // gives object T, "dbo.T" gives schema dbo and object T, and "srv.db.dbo.T" fills server,
        // database, schema and object.
        if (secondPart == null && thirdPart == null && fourthPart == null)
        {
            objectName = firstPart;
        }
        else if (thirdPart == null && fourthPart == null)
        {
            schema = firstPart;
            objectName = secondPart;
        }
        else if (thirdPart != null && fourthPart != null)
        {
            server = firstPart;
            database = secondPart;
            schema = thirdPart;
            objectName = fourthPart;
        }
        else
        {
            // Three parts land here: "db.dbo.T" gives database db, schema dbo and object T.
            database = firstPart;
            schema = secondPart;
            objectName = thirdPart;
        }
        node.ServerIdentifier = server;
        node.DatabaseIdentifier = database;
        node.SchemaIdentifier = schema;
        node.ObjectIdentifier = objectName;

        // The end offset is that of the last consumed token, so it covers any COLLATE clause.
        var endToken = Token;
        node.EndOffset = endToken.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse column_name [ TYPE COLUMN type_column_name ] [ LANGUAGE language_term ] [ STATISTICAL_SEMANTICS ]
    /// </summary>
    private bool ParseStatisticalSemantics(out RangeExpressionNode node)
    {
        node = new(LookAheadToken.TextRange);

        // The column name is required. The three trailing clauses are each optional but must
        // appear in this order, because each is checked only once, after the one before it.
        if (!ParseIdentifier(out var columnName))
        {
            return false;
        }
        node.FirstOperand = columnName;

        // TYPE must be followed by COLUMN and an identifier; that type column name goes to
        // SecondOperand.
        if (GetLookAheadTokenKind() == TokenId.Type)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Column))
            {
                return false;
            }

            if (!ParseIdentifier(out var typeColumnName))
            {
                return false;
            }
            node.SecondOperand = typeColumnName;
        }

        // The language term here is read as an identifier, not as the expression used by the
        // full-text functions, and is stored in ThirdOperand.
        if (GetLookAheadTokenKind() == TokenId.Language)
        {
            Advance();

            if (!ParseIdentifier(out var languageTerm))
            {
                return false;
            }
            node.ThirdOperand = languageTerm;
        }

        // STATISTICAL_SEMANTICS is consumed when present, which moves EndOffset onto it.
        if (GetLookAheadTokenKind() == TokenId.Statistical_Semantics)
        {
            Advance();
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse table valued function in FROM clause.
    /// CONTAINSTABLE
    /// FREETEXTTABLE
    /// </summary>
    private bool ParseFullTextTable(out FullTextSearchNode node)
    {
        var startToken = LookAheadToken;
        node = new(startToken.TextRange);

        // Table Valued Function CONTAINSTABLE and FREETEXTTABLE
        switch (GetLookAheadTokenKind())
        {
            // Unlike most routines here, this one checks the function keyword itself. Only
            // CONTAINSTABLE or FREETEXTTABLE, recorded through wkk, lets parsing continue.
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

        // The table name is parsed as a multi-part identifier and stored in Language.
        if (!ParseMultiPartIdentifier(out var table))
        {
            return false;
        }
        node.Language = table;

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        // Columns follow the FREETEXT pattern without the "*" form: either a parenthesised list,
        // or a single name admitted by ObjectNameStartTokens or the identifier check. Both forms add to Columns.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (!ParseMultiPartIdentifier(out var firstColumn))
            {
                return false;
            }
            node.Columns.Add(firstColumn);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseMultiPartIdentifier(out var nextColumn))
                {
                    return false;
                }
                node.Columns.Add(nextColumn);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseMultiPartIdentifier(out var column))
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

        // The search condition may be any expression and is stored in SearchKey.
        if (!ParseOrExpression(out var searchCondition))
        {
            return false;
        }
        node.SearchKey = searchCondition;

        // A comma after the search condition must be followed by LANGUAGE, whose term goes to
        // SearchValue. The top-n value is reached only through the second comma check, so "(T, c,
        // 'x', 10)" fails, while "(T, c, 'x', LANGUAGE 1033, 10)" stores 10 in Options.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Language))
            {
                return false;
            }

            if (!ParseOrExpression(out var languageTerm))
            {
                return false;
            }
            node.SearchValue = languageTerm;
        }

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseOrExpression(out var topNByRank))
            {
                return false;
            }
            node.Options = topNByRank;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // A trailing alias, with an optional AS, is read only when AheadIsAliasName allows it, and
        // is stored in Query.
        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }

            if (!ParseIdentifier(out var alias))
            {
                return false;
            }
            node.Query = alias;
        }

        var endToken = Token;
        node.EndOffset = endToken.EndOffset;
        return true;
    }
}
