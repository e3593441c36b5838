/*
 * Recursive-descent routines that turn T-SQL fragments into syntax nodes. They cover column
 * definitions, external-table and reject options, FETCH, FOR XML/JSON, full-text calls and dotted
 * names. Every method follows one pattern. It builds its node from the current lookahead token's
 * range and consumes tokens with Advance or TryConsumeToken. It chooses branches with
 * GetLookAheadTokenKind or token-id lookup tables, fills the node's fields, and on success sets
 * EndOffset from the last consumed token. Any failure returns false at once, leaving the node
 * partly filled and the token position wherever consumption stopped. Callers must therefore treat
 * false as an error rather than retry from the same spot. The methods call one another: names go
 * through ParseMultipartName, embedded values through ParseBooleanExpression, and reject settings
 * through ParseRejectOption.
 */
using System;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    /// <summary>
    /// Parses a column name, a data type, an optional COLLATE name and an optional NULL or NOT
    /// NULL, in that fixed order. For "Price money COLLATE x NOT NULL" it consumes six tokens and
    /// ends at NULL. A failed step returns false with the node holding whatever was set before it.
    /// </summary>
    private bool ParseColumnDefinition(out ColumnDefinitionNode7 RealObjectField)
    {
        Parser.Base.Token CurrentToken;
        Parser.TSQL.Base.TokenId TypeIdifier;

        // The name token is kept before anything is consumed, so the node's range starts at the
        // column name.
        CurrentToken = LookAheadToken;

        RealObjectField = new ColumnDefinitionNode7(CurrentToken.TextRange);


        if (!ParseIdentifier2(out SimpleName ColumnName))
        {
            return false;
        }
        RealObjectField.Column = ColumnName;
        if (!TryParseDataType(out DataTypeSpec DataTypeReference))
        {
            return false;
        }
        RealObjectField.DefaultValue = DataTypeReference;


        // COLLATE is optional, but once it is seen a collation name must follow or the whole
        // definition fails.
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Collate)
        {
            Advance();
            if (!ParseIdentifier2(out SimpleName Collation))
            {
                return false;
            }
            RealObjectField.Extra = Collation;
        }

        // Only NOT or NULL enters this branch. Any other token leaves nullability unset and ends
        // the definition successfully, leaving that token for the caller.
        TypeIdifier = GetLookAheadTokenKind();
        if (TypeIdifier is Parser.TSQL.Base.TokenId.Not or Parser.TSQL.Base.TokenId.Null)
        {
            TypeIdifier = GetLookAheadTokenKind();
            // NOT must be followed directly by NULL, so "NOT" alone makes the definition fail
            // after NOT has been consumed.
            if (TypeIdifier == Parser.TSQL.Base.TokenId.Not)
            {
                Advance();
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Null))
                {
                    return false;
                }
                RealObjectField.SetNullable(true);
            }
            else if (TypeIdifier == Parser.TSQL.Base.TokenId.Null)
            {
                Advance();
                RealObjectField.SetNullable(false);
            }
            else
            {
                return false;
            }
        }



        // Token is the last consumed token, so the range ends at the last part actually present,
        // e.g. at the type name when neither COLLATE nor NULL follows.
        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one external-table option, each of the form keyword = value. DATA_SOURCE and
    /// FILE_FORMAT take an identifier and LOCATION takes a quoted string. SetOption records which
    /// kind was seen, so consumers know which field holds the value.
    /// </summary>
    private bool ParseExternalTableOption(out ExternalTableStatement RealObjectField)
    {
        Parser.TSQL.Base.TokenId TypeIdifier;

        // The node is created before the keyword is consumed, so its range starts at the option
        // keyword.
        RealObjectField = new ExternalTableStatement(LookAheadToken.TextRange);


        TypeIdifier = GetLookAheadTokenKind();
        switch (TypeIdifier)
        {
            case Parser.TSQL.Base.TokenId.Data_Source:

                Advance();
                RealObjectField.SetOption(Parser.TSQL.Base.ExternalTableOptionType.DataSource);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                if (!ParseIdentifier2(out SimpleName Expression1))
                {
                    return false;
                }
                RealObjectField.Location = Expression1;

                break;
            case Parser.TSQL.Base.TokenId.File_Format:

                Advance();
                RealObjectField.SetOption(Parser.TSQL.Base.ExternalTableOptionType.FileFormat);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                if (!ParseIdentifier2(out SimpleName Expression2))
                {
                    return false;
                }
                RealObjectField.FileFormat = Expression2;

                break;
            case Parser.TSQL.Base.TokenId.Location:

                Advance();
                RealObjectField.SetOption(Parser.TSQL.Base.ExternalTableOptionType.Location);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                if (!ParseStringLiteral(out QuotedStringLiteral Literal1))
                {
                    return false;
                }
                RealObjectField.DataSource = Literal1;

                break;
            default:
                // RejectOptionTokens is indexed by token id; a nonzero entry marks a token that
                // can start a reject option. A token with no entry and no case above fails the
                // option without consuming anything.
                if (RejectOptionTokens[(int)LookAheadToken.Id] != 0)
                {
                    if (!ParseRejectOption(out RejectClause RealObjectField1))
                    {
                        return false;
                    }
                    RealObjectField.Options.Add(RealObjectField1);
                    RealObjectField.SetOption(Parser.TSQL.Base.ExternalTableOptionType.RejectOption);
                    // This loop consumes every following comma itself, and each such comma must
                    // lead to another reject option. For example, "REJECT_TYPE = VALUE, LOCATION =
                    // 'x'" fails here, because ParseRejectOption does not accept LOCATION.
                    while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                    {
                        Advance();

                        if (!ParseRejectOption(out RejectClause RealObjectField2))
                        {
                            return false;
                        }
                        RealObjectField.Options.Add(RealObjectField2);
                    }

                }
                else
                {
                    return false;
                }

                break;
        }



        // EndOffset is taken from the last consumed token, so for a run of reject options it
        // covers the whole run.
        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "keyword ( option , option ... )". The first Advance consumes a keyword the caller
    /// has already matched. At least one option is required, so "()" fails at the first
    /// ParseExternalTableOption call.
    /// </summary>
    private bool ParseExternalTableOptions(out ItemListNode10 RealObjectField)
    {
        RealObjectField = new ItemListNode10(LookAheadToken.TextRange);


        Advance();

        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen))
        {
            return false;
        }
        if (!ParseExternalTableOption(out ExternalTableStatement RealObjectField1))
        {
            return false;
        }
        RealObjectField.Items.Add(RealObjectField1);

        // Each comma consumed here must be followed by another option, so a trailing comma before
        // ")" fails.
        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            if (!ParseExternalTableOption(out ExternalTableStatement RealObjectField2))
            {
                return false;
            }
            RealObjectField.Items.Add(RealObjectField2);
        }

        // The closing parenthesis is required; its end becomes the end of the list node.
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
        {
            return false;
        }


        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one reject setting: REJECT_TYPE = keyword, REJECT_VALUE = expression,
    /// REJECT_SAMPLE_VALUE = expression, or REJECTED_ROW_LOCATION = quoted string. Each must be
    /// followed by =. A leading token outside these four returns false before anything is consumed.
    /// </summary>
    private bool ParseRejectOption(out RejectClause RealObjectField)
    {
        Parser.TSQL.Base.TokenId TypeIdifier;

        RealObjectField = new RejectClause(LookAheadToken.TextRange);


        TypeIdifier = GetLookAheadTokenKind();
        switch (TypeIdifier)
        {
            case Parser.TSQL.Base.TokenId.Reject_Type:

                Advance();
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                // REJECT_TYPE accepts only the PERCENTAGE or VALUE keywords after =. A number,
                // string or identifier there fails.
                TypeIdifier = GetLookAheadTokenKind();
                if (TypeIdifier == Parser.TSQL.Base.TokenId.Percentage)
                {
                    Advance();
                    RealObjectField.SetRejectType(Parser.TSQL.Base.RejectTypeType.Percentage);

                }
                else if (TypeIdifier == Parser.TSQL.Base.TokenId.Value)
                {
                    Advance();
                    RealObjectField.SetRejectType(Parser.TSQL.Base.RejectTypeType.Value);

                }
                else
                {
                    return false;
                }


                break;
            case Parser.TSQL.Base.TokenId.Reject_Value:

                Advance();
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                // The value is parsed as a full expression, so both "REJECT_VALUE = 10" and
                // "REJECT_VALUE = @n" succeed.
                if (!ParseBooleanExpression(out SqlExpression Expression1))
                {
                    return false;
                }
                RealObjectField.Secondary = Expression1;

                break;
            case Parser.TSQL.Base.TokenId.Reject_Sample_Value:

                Advance();
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                if (!ParseBooleanExpression(out SqlExpression Expression2))
                {
                    return false;
                }
                RealObjectField.Primary = Expression2;

                break;
            case Parser.TSQL.Base.TokenId.Rejected_Row_Location:

                Advance();
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                // The row location must be a quoted string literal; an identifier or variable
                // fails.
                if (!ParseStringLiteral(out QuotedStringLiteral Literal1))
                {
                    return false;
                }
                RealObjectField.Option = Literal1;

                break;
            default:
                return false;
        }



        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseFetchStatement(out FetchStatement RealObjectField)
    {
        Parser.TSQL.Base.TokenId TypeIdifier;

        RealObjectField = new FetchStatement(LookAheadToken.TextRange);


        Advance();
        // FetchOrientationOrFromTokens marks the tokens that may follow FETCH in the long form,
        // and a match makes FROM mandatory. When neither an orientation nor FROM follows, both are
        // skipped, so "FETCH c" goes straight to the cursor.
        if (FetchOrientationOrFromTokens[(int)LookAheadToken.Id] != 0)
        {
            // The orientation is optional within the long form. "FETCH FROM c" reaches the FROM
            // check at once, while "FETCH NEXT FROM c" sets the mode first.
            if (FetchOrientationTokens[(int)LookAheadToken.Id] != 0)
            {
                TypeIdifier = GetLookAheadTokenKind();
                switch (TypeIdifier)
                {
                    case Parser.TSQL.Base.TokenId.Next:

                        Advance();
                        RealObjectField.SetFetchMode(Parser.TSQL.Base.FetchMode.Next);

                        break;
                    case Parser.TSQL.Base.TokenId.Prior:

                        Advance();
                        RealObjectField.SetFetchMode(Parser.TSQL.Base.FetchMode.Prior);

                        break;
                    case Parser.TSQL.Base.TokenId.First:

                        Advance();
                        RealObjectField.SetFetchMode(Parser.TSQL.Base.FetchMode.First);

                        break;
                    case Parser.TSQL.Base.TokenId.Last:

                        Advance();
                        RealObjectField.SetFetchMode(Parser.TSQL.Base.FetchMode.Last);

                        break;
                    // ABSOLUTE and RELATIVE require a row-position expression. For example, "FETCH
                    // RELATIVE -2 FROM c" stores the expression -2 in VariableNode; the other
                    // modes take no value.
                    case Parser.TSQL.Base.TokenId.Absolute:

                        Advance();
                        RealObjectField.SetFetchMode(Parser.TSQL.Base.FetchMode.Absolute);

                        if (!ParseBooleanExpression(out SqlExpression Expression1))
                        {
                            return false;
                        }
                        RealObjectField.VariableNode = Expression1;

                        break;
                    case Parser.TSQL.Base.TokenId.Relative:

                        Advance();
                        RealObjectField.SetFetchMode(Parser.TSQL.Base.FetchMode.Relative);

                        if (!ParseBooleanExpression(out SqlExpression Expression2))
                        {
                            return false;
                        }
                        RealObjectField.VariableNode = Expression2;

                        break;
                    // Reached when FetchOrientationTokens marks a token that has no case here,
                    // which fails the statement.
                    default:
                        return false;
                }
            }

            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.From))
            {
                return false;
            }
        }

        // GLOBAL is optional and is recorded through SetIsAbsolute(true).
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Global)
        {
            Advance();
            RealObjectField.SetIsAbsolute(true);
        }

        // The identifier check runs first, so a token accepted by AheadIsIdentifier never reaches
        // the variable cases below.
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier2(out SimpleName ObjectReference))
            {
                return false;
            }
            RealObjectField.CursorExpression = ObjectReference;
        }
        else
        {
            TypeIdifier = GetLookAheadTokenKind();
            switch (TypeIdifier)
            {
                case Parser.TSQL.Base.TokenId.LocalVar:
                    if (!ParseRawTokenText(out SimpleName LocalVariableName1))
                    {
                        return false;
                    }

                    RealObjectField.OffsetExpression = LocalVariableName1;
                    break;
                // The temp-style cursor name is consumed with Advance, then wrapped in a
                // SimpleName built from the just-consumed token's text and range.
                case Parser.TSQL.Base.TokenId.TempVar:

                    Advance();
                    RealObjectField.CursorExpression = new SimpleName(TokenText, Token.TextRange);

                    break;
                default:
                    return false;
            }
        }

        // INTO takes one or more variables read as raw token text. "INTO @a, @b" adds both in
        // order, and a trailing comma fails.
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Into)
        {
            Advance();
            if (!ParseRawTokenText(out SimpleName LocalVariableName1))
            {
                return false;
            }
            RealObjectField.Variables.Add(LocalVariableName1);
            while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
            {
                Advance();
                if (!ParseRawTokenText(out SimpleName LocalVariableName2))
                {
                    return false;
                }
                RealObjectField.Variables.Add(LocalVariableName2);
            }

        }


        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses FILE = expression or FILEGROUP = expression. The keyword decides whether the value
    /// lands in FirstPart or SecondPart, so exactly one of the two is set on success. Any other
    /// leading token fails without consuming anything.
    /// </summary>
    private bool ParseFileOrFilegroup(out FileOrFilegroupSpec RealObjectField)
    {
        Parser.TSQL.Base.TokenId TypeIdifier;

        RealObjectField = new FileOrFilegroupSpec(LookAheadToken.TextRange);


        TypeIdifier = GetLookAheadTokenKind();
        switch (TypeIdifier)
        {
            case Parser.TSQL.Base.TokenId.File:

                Advance();
                RealObjectField.SetFileType(Parser.TSQL.Base.FileOrFilegroupType.File);

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                if (!ParseBooleanExpression(out SqlExpression Expression1))
                {
                    return false;
                }
                RealObjectField.FirstPart = Expression1;

                break;
            case Parser.TSQL.Base.TokenId.Filegroup:

                Advance();
                RealObjectField.SetFileType(Parser.TSQL.Base.FileOrFilegroupType.Filegroup);

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                if (!ParseBooleanExpression(out SqlExpression Expression2))
                {
                    return false;
                }
                RealObjectField.SecondPart = Expression2;

                break;
            default:
                return false;
        }


        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "keyword = 'string'". The keyword is assumed already matched by the caller and is
    /// consumed unchecked by Advance. The literal becomes the node's Expression, and a non-string
    /// value such as a number fails.
    /// </summary>
    private bool ParseBindingOption(out SingleExpressionNode RealObjectField)
    {
        RealObjectField = new SingleExpressionNode(LookAheadToken.TextRange);


        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
        {
            return false;
        }
        if (!ParseStringLiteral(out QuotedStringLiteral Literal1))
        {
            return false;
        }
        RealObjectField.Expression = Literal1;


        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same "keyword = 'string'" shape as ParseBindingOption, producing a SingleExpressionNode3
    /// whose Expression is the literal.
    /// </summary>
    private bool ParseValueOption(out SingleExpressionNode3 RealObjectField)
    {
        RealObjectField = new SingleExpressionNode3(LookAheadToken.TextRange);


        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
        {
            return false;
        }
        if (!ParseStringLiteral(out QuotedStringLiteral Literal1))
        {
            return false;
        }
        RealObjectField.Expression = Literal1;


        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same "keyword = 'string'" shape, with the literal stored as the wrapper's Child.
    /// </summary>
    private bool ParseNamedValueOption(out WrapperNode5 RealObjectField)
    {
        RealObjectField = new WrapperNode5(LookAheadToken.TextRange);


        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
        {
            return false;
        }
        if (!ParseStringLiteral(out QuotedStringLiteral Literal1))
        {
            return false;
        }
        RealObjectField.Child = Literal1;


        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same "keyword = 'string'" shape, with the literal stored in Value. The value must be a
    /// quoted string; a bare identifier after = fails.
    /// </summary>
    private bool ParseExpressionOption(out AssignedIdentifierOption RealObjectField)
    {
        RealObjectField = new AssignedIdentifierOption(LookAheadToken.TextRange);


        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
        {
            return false;
        }
        if (!ParseStringLiteral(out QuotedStringLiteral Literal1))
        {
            return false;
        }
        RealObjectField.Value = Literal1;


        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same "keyword = 'string'" shape, with the literal stored in InnerNode.
    /// </summary>
    private bool ParseAssignedValueOption(out ExpressionHolderNode RealObjectField)
    {
        RealObjectField = new ExpressionHolderNode(LookAheadToken.TextRange);


        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
        {
            return false;
        }
        if (!ParseStringLiteral(out QuotedStringLiteral Literal1))
        {
            return false;
        }
        RealObjectField.InnerNode = Literal1;


        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "keyword ( [expression] )" followed by a mandatory clause read by ParseOverClause.
    /// The optional argument goes to Right and that clause to Left.
    /// </summary>
    private bool ParseFirstValueFunction(out ComparisonNode2 RealObjectField)
    {
        RealObjectField = new ComparisonNode2(LookAheadToken.TextRange);


        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen))
        {
            return false;
        }


        // The argument is optional. ExpressionStartTokens and the AheadIs checks decide whether an
        // expression can begin here, so "()" goes straight to the closing parenthesis. Any other
        // token that is not ")" makes the close check below fail.
        if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
            || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            if (!ParseBooleanExpression(out SqlExpression Expression1))
            {
                return false;
            }
            RealObjectField.Right = Expression1;
        }

        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
        {
            return false;
        }
        // The trailing clause is required. A call without it returns false after both parentheses
        // have already been consumed.
        if (!ParseOverClause(out FourPartNode QueryExpression1))
        {
            return false;
        }
        RealObjectField.Left = QueryExpression1;


        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses FOR BROWSE, "FOR XML mode [, directive ...]" or "FOR JSON mode [, option ...]", with
    /// Advance consuming FOR. For example, "FOR XML PATH('row'), ROOT('rows'), TYPE" gives type Xml
    /// and mode Path. It sets Source to 'row' and Filter to 'rows', and leaves XmlDirectives
    /// holding Root then Type.
    /// </summary>
    private bool ParseForClause(out ForClauseNode RealObjectField)
    {
        Parser.TSQL.Base.TokenId TypeIdifier, TypeIdifier2;

        RealObjectField = new ForClauseNode(LookAheadToken.TextRange);


        Advance();
        TypeIdifier = GetLookAheadTokenKind();
        switch (TypeIdifier)
        {
            case Parser.TSQL.Base.TokenId.Browse:

                Advance();
                RealObjectField.SetForClauseType(Parser.TSQL.Base.ForClauseType.Browse);

                break;

            case Parser.TSQL.Base.TokenId.Xml:

                Advance();
                RealObjectField.SetForClauseType(Parser.TSQL.Base.ForClauseType.Xml);

                TypeIdifier = GetLookAheadTokenKind();
                // An XML mode is required. PATH and RAW accept an optional parenthesized string
                // stored in Source, which both modes share; AUTO and EXPLICIT take no argument.
                switch (TypeIdifier)
                {
                    case Parser.TSQL.Base.TokenId.Path:

                        Advance();
                        RealObjectField.SetForClauseXml(Parser.TSQL.Base.ForClauseXmlType.Path);
                        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
                        {
                            Advance();
                            if (!ParseStringLiteral(out QuotedStringLiteral Literal1))
                            {
                                return false;
                            }
                            RealObjectField.Source = Literal1;

                            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                            {
                                return false;
                            }
                        }

                        break;
                    case Parser.TSQL.Base.TokenId.Raw:

                        Advance();
                        RealObjectField.SetForClauseXml(Parser.TSQL.Base.ForClauseXmlType.Raw);
                        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
                        {
                            Advance();
                            if (!ParseStringLiteral(out QuotedStringLiteral Literal1))
                            {
                                return false;
                            }
                            RealObjectField.Source = Literal1;

                            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                            {
                                return false;
                            }
                        }

                        break;
                    case Parser.TSQL.Base.TokenId.Auto:

                        Advance();
                        RealObjectField.SetForClauseXml(Parser.TSQL.Base.ForClauseXmlType.Auto);

                        break;
                    case Parser.TSQL.Base.TokenId.Explicit:

                        Advance();
                        RealObjectField.SetForClauseXml(Parser.TSQL.Base.ForClauseXmlType.Explicit);

                        break;
                    default:
                        return false;
                }



                // Directives are read one per comma until no comma follows, and each comma must be
                // followed by a known directive. Repeated directives are appended again, and a
                // repeated ROOT or XMLSCHEMA argument overwrites the earlier Filter or Condition.
                while (true)
                {
                    if (GetLookAheadTokenKind() != Parser.TSQL.Base.TokenId.Comma)
                    {
                        break;
                    }


                    Advance();
                    TypeIdifier = GetLookAheadTokenKind();
                    switch (TypeIdifier)
                    {
                        // BINARY is accepted only when BASE64 follows directly, and the pair adds
                        // a single Base64 directive.
                        case Parser.TSQL.Base.TokenId.Binary:

                            Advance();
                            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Base64))
                            {
                                return false;
                            }
                            RealObjectField.XmlDirectives.Add(Parser.TSQL.Base.ForXmlDirective.Base64);

                            break;
                        case Parser.TSQL.Base.TokenId.Type:

                            Advance();
                            RealObjectField.XmlDirectives.Add(Parser.TSQL.Base.ForXmlDirective.Type);

                            break;
                        case Parser.TSQL.Base.TokenId.Root:

                            Advance();
                            RealObjectField.XmlDirectives.Add(Parser.TSQL.Base.ForXmlDirective.Root);

                            // ROOT's parenthesized name is optional. When present, it must be a
                            // quoted string followed by a closing parenthesis.
                            if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
                            {
                                Advance();
                                if (!ParseStringLiteral(out QuotedStringLiteral Literal1))
                                {
                                    return false;
                                }
                                RealObjectField.Filter = Literal1;

                                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                                {
                                    return false;
                                }
                            }

                            break;
                        case Parser.TSQL.Base.TokenId.Xmldata:

                            Advance();
                            RealObjectField.XmlDirectives.Add(Parser.TSQL.Base.ForXmlDirective.XmlData);

                            break;
                        case Parser.TSQL.Base.TokenId.Xmlschema:

                            Advance();
                            RealObjectField.XmlDirectives.Add(Parser.TSQL.Base.ForXmlDirective.XmlSchema);

                            // XMLSCHEMA's parenthesized argument is optional and, when present, is
                            // kept in Condition.
                            if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
                            {
                                Advance();
                                if (!ParseStringLiteral(out QuotedStringLiteral Literal1))
                                {
                                    return false;
                                }
                                RealObjectField.Condition = Literal1;

                                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                                {
                                    return false;
                                }
                            }

                            break;
                        case Parser.TSQL.Base.TokenId.Elements:

                            Advance();
                            RealObjectField.XmlDirectives.Add(Parser.TSQL.Base.ForXmlDirective.Elements);

                            // ELEMENTS may carry ABSENT or XSINIL. Without either, only the
                            // Elements directive is added and the modifier is left unset.
                            TypeIdifier2 = GetLookAheadTokenKind();
                            if (TypeIdifier2 is Parser.TSQL.Base.TokenId.Absent or Parser.TSQL.Base.TokenId.Xsinil)
                            {
                                TypeIdifier2 = GetLookAheadTokenKind();
                                if (TypeIdifier2 == Parser.TSQL.Base.TokenId.Absent)
                                {
                                    Advance();
                                    RealObjectField.SetForClauseElements(Parser.TSQL.Base.ForClauseElementsModifierType.Absent);
                                }
                                else if (TypeIdifier2 == Parser.TSQL.Base.TokenId.Xsinil)
                                {
                                    Advance();
                                    RealObjectField.SetForClauseElements(Parser.TSQL.Base.ForClauseElementsModifierType.XsInil);
                                }
                                else
                                {
                                    return false;
                                }
                            }

                            break;
                        default:
                            return false;
                    }
                }

                break;
            case Parser.TSQL.Base.TokenId.Json:

                Advance();
                RealObjectField.SetForClauseType(Parser.TSQL.Base.ForClauseType.Json);

                TypeIdifier = GetLookAheadTokenKind();
                // JSON requires AUTO or PATH, and unlike the XML modes no parenthesized argument
                // follows the mode.
                switch (TypeIdifier)
                {
                    case Parser.TSQL.Base.TokenId.Auto:

                        Advance();
                        RealObjectField.SetForClauseJson(Parser.TSQL.Base.ForClauseJsonType.Auto);

                        break;
                    case Parser.TSQL.Base.TokenId.Path:

                        Advance();
                        RealObjectField.SetForClauseJson(Parser.TSQL.Base.ForClauseJsonType.Path);

                        break;
                    default:
                        return false;
                }



                // Options after a JSON mode are handed to ParseJsonDirective, one per comma, and
                // zero options is allowed.
                if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                {
                    Advance();
                    if (!ParseJsonDirective(out JsonDirectiveNode JsonForClauseOption1))
                    {
                        return false;
                    }
                    RealObjectField.Items.Add(JsonForClauseOption1);
                    while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                    {
                        Advance();
                        if (!ParseJsonDirective(out JsonDirectiveNode JsonForClauseOption2))
                        {
                            return false;
                        }
                        RealObjectField.Items.Add(JsonForClauseOption2);
                    }

                }
                break;
            default:
                return false;
        }

        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "keyword ( columns , search [, LANGUAGE expr] )". The columns take one of three forms
    /// recorded by SetFreeTextType: a parenthesized list, a single column reference, or "*". The
    /// search expression goes to Primary and the language expression to Secondary.
    /// </summary>
    private bool ParseFreeTextFunction(out FreeTextFunctionNode RealObjectField)
    {
        RealObjectField = new FreeTextFunctionNode(LookAheadToken.TextRange);


        Advance();

        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen))
        {
            return false;
        }
        switch (GetLookAheadTokenKind())
        {
            // In the list form, each name goes through ParseMultipartName, so qualified names are
            // allowed. For example, "(t.a, b)" adds t.a then b to Items and sets type ColumnList.
            case Parser.TSQL.Base.TokenId.OpenParen:

                Advance();
                RealObjectField.SetFreeTextType(Parser.TSQL.Base.FreeTextFunctionParameterType.ColumnList);

                if (!ParseMultipartName(out FullyQualifiedNameNode ColumnReferenceExpression1))
                {
                    return false;
                }
                RealObjectField.Items.Add(ColumnReferenceExpression1);
                while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                {
                    Advance();
                    if (!ParseMultipartName(out FullyQualifiedNameNode ColumnReferenceExpression2))
                    {
                        return false;
                    }
                    RealObjectField.Items.Add(ColumnReferenceExpression2);
                }

                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                {
                    return false;
                }
                break;
            default:
                // ColumnReferenceStartTokens marks token ids that may open a column reference. A
                // single reference is added as the only item, with type SingleColumn.
                if (ColumnReferenceStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
                {
                    if (!ParseMultipartName(out FullyQualifiedNameNode ColumnReferenceExpression3))
                    {
                        return false;
                    }
                    RealObjectField.Items.Add(ColumnReferenceExpression3);
                    RealObjectField.SetFreeTextType(Parser.TSQL.Base.FreeTextFunctionParameterType.SingleColumn);

                }
                else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Multiplication)
                {
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Multiplication))
                    {
                        return false;
                    }
                    RealObjectField.SetFreeTextType(Parser.TSQL.Base.FreeTextFunctionParameterType.Star);

                }
                else
                {
                    return false;
                }

                break;
        }


        // A comma and a search expression are always required after the columns.
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Comma))
        {
            return false;
        }
        if (!ParseBooleanExpression(out SqlExpression Expression2))
        {
            return false;
        }
        RealObjectField.Primary = Expression2;


        // A second comma must be followed by LANGUAGE and an expression. Anything else after that
        // comma fails the call.
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Language))
            {
                return false;
            }
            if (!ParseBooleanExpression(out SqlExpression Expression1))
            {
                return false;
            }
            RealObjectField.Secondary = Expression1;

        }

        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
        {
            return false;
        }


        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "keyword ( table , columns , expr [, ...] )". The table name goes to Table, the
    /// column expressions to Items and the third argument to FirstBound. The optional tail fills
    /// SecondBound and ThirdBound as described below.
    /// </summary>
    private bool ParseFreeTextTableFunction(out TableOptionsNode3 RealObjectField)
    {
        RealObjectField = new TableOptionsNode3(LookAheadToken.TextRange);


        Advance();

        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen))
        {
            return false;
        }
        if (!ParseMultipartName(out FullyQualifiedNameNode ColumnReferenceExpression1))
        {
            return false;
        }
        RealObjectField.Table = ColumnReferenceExpression1;


        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Comma))
        {
            return false;
        }

        // An opening parenthesis selects the list form. Each element goes through
        // ParseSelectColumnExpression, and the closing parenthesis is required.
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
        {
            Advance();

            if (!ParseSelectColumnExpression(out AssignmentNode2 TableNameWithHint1))
            {
                return false;
            }
            RealObjectField.Items.Add(TableNameWithHint1);
            while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
            {
                Advance();
                if (!ParseSelectColumnExpression(out AssignmentNode2 TableNameWithHint2))
                {
                    return false;
                }
                RealObjectField.Items.Add(TableNameWithHint2);
            }

            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
            {
                return false;
            }
        }
        else
        {
            // Without a parenthesis, exactly one column expression is accepted, and only if one of
            // these lookahead checks says an expression can start here.
            if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                || AheadIsExpressionStart() || AheadIsNamedArgument() || AheadIsCompoundAssignment()
                || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
            {
                if (!ParseSelectColumnExpression(out AssignmentNode2 TableNameWithHint1))
                {
                    return false;
                }
                RealObjectField.Items.Add(TableNameWithHint1);
            }
            else
            {
                return false;
            }
        }

        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Comma))
        {
            return false;
        }
        if (!ParseBooleanExpression(out SqlExpression Expression1))
        {
            return false;
        }
        RealObjectField.FirstBound = Expression1;


        // After the third argument, an optional comma chooses by the next token. LANGUAGE expr
        // fills SecondBound and may be followed by ", expr" for ThirdBound; any other expression
        // goes straight to ThirdBound. For example, "(t, c, 'x', 5)" leaves SecondBound null with
        // ThirdBound 5, while "(t, c, 'x', LANGUAGE @l, 5)" sets both.
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Language)
            {
                Advance();
                if (!ParseBooleanExpression(out SqlExpression Expression2))
                {
                    return false;
                }
                RealObjectField.SecondBound = Expression2;

                if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                {
                    Advance();
                    if (!ParseBooleanExpression(out SqlExpression Expression3))
                    {
                        return false;
                    }
                    RealObjectField.ThirdBound = Expression3;

                }
            }
            else
            {
                if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                    || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
                {
                    if (!ParseBooleanExpression(out SqlExpression Expression4))
                    {
                        return false;
                    }
                    RealObjectField.ThirdBound = Expression4;

                }
                else
                {
                    return false;
                }
            }
        }

        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
        {
            return false;
        }


        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "keyword source [, source ...]" with the keyword consumed unchecked, so the caller
    /// must have matched it. Table sources are added to TableSources in source order, and a
    /// trailing comma fails.
    /// </summary>
    private bool ParseReferenceList(out TableSourceList RealObjectField)
    {
        RealObjectField = new TableSourceList(LookAheadToken.TextRange);


        Advance();
        if (!ParseTableSource(out TableSourceNode ColumnIdifier1))
        {
            return false;
        }
        RealObjectField.TableSources.Add(ColumnIdifier1);
        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            if (!ParseTableSource(out TableSourceNode ColumnIdifier2))
            {
                return false;
            }
            RealObjectField.TableSources.Add(ColumnIdifier2);
        }


        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a dotted name of up to four parts, allowing variables, temp-style names and "*" in
    /// some positions, plus an optional trailing COLLATE name. Parts are collected left to right in
    /// ColumnName, TableName, SchemaName and DatabaseName. Only the final count decides which of
    /// server, database, schema and object each part becomes.
    /// </summary>
    private bool ParseMultipartName(out FullyQualifiedNameNode RealObjectField)
    {
        Parser.TSQL.Base.TokenId TypeIdifier;
        SimpleName ColumnName, DatabaseName, SchemaName, TableName, Collation;
        SimpleName ServerPart, DatabasePart, SchemaPart, ObjectPart;
        // The start token is captured before the optional leading dot is skipped, so the node's
        // range includes that dot.
        Parser.Base.Token CurrentToken = LookAheadToken;

        RealObjectField = new FullyQualifiedNameNode(CurrentToken.TextRange);
        TableName = null;
        SchemaName = null;
        DatabaseName = null;
        ColumnName = null;
        Collation = null;
        // A leading dot is skipped, so ".x" yields the same parts as "x".
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Dot)
        {
            Advance();
        }

        TypeIdifier = GetLookAheadTokenKind();
        // The first part may be an identifier, a local variable or a temp-style name. A lone "*"
        // is handled by the else-if branch below, and anything else fails.
        if (TypeIdifier is Parser.TSQL.Base.TokenId.LocalVar or Parser.TSQL.Base.TokenId.TempVar || AheadIsIdentifier())
        {
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier2(out ColumnName))
                {
                    return false;
                }
            }
            else
            {
                TypeIdifier = GetLookAheadTokenKind();
                switch (TypeIdifier)
                {
                    case Parser.TSQL.Base.TokenId.LocalVar:

                        if (!ParseRawTokenText(out ColumnName))
                        {
                            return false;
                        }

                        break;
                    case Parser.TSQL.Base.TokenId.TempVar:

                        if (!ParseTempVariable(out ColumnName))
                        {
                            return false;
                        }

                        break;
                    default:
                        return false;
                }
            }
            if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Dot)
            {
                Advance();
                TypeIdifier = GetLookAheadTokenKind();
                // The second part may also be "*", as in "t.*", which becomes the object part of a
                // two-part name.
                if (TypeIdifier is Parser.TSQL.Base.TokenId.TempVar or Parser.TSQL.Base.TokenId.Multiplication || AheadIsIdentifier())
                {
                    if (AheadIsIdentifier())
                    {
                        if (!ParseIdentifier2(out TableName))
                        {
                            return false;
                        }
                    }
                    else
                    {
                        TypeIdifier = GetLookAheadTokenKind();
                        switch (TypeIdifier)
                        {
                            case Parser.TSQL.Base.TokenId.TempVar:

                                if (!ParseTempVariable(out TableName))
                                {
                                    return false;
                                }

                                break;
                            case Parser.TSQL.Base.TokenId.Multiplication:

                                Advance();
                                // "*" becomes a SimpleName built from the just-consumed token's
                                // text and range; the third and fourth parts repeat this pattern.
                                string TokenText4 = TokenText;
                                CurrentToken = Token;
                                TableName = new SimpleName(TokenText4, CurrentToken.TextRange);

                                break;
                            default:
                                return false;
                        }
                    }
                }

                // For the third part, a token that is neither an identifier, a temp-style name nor
                // "*" fails the whole name.
                if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Dot)
                {
                    Advance();
                    if (AheadIsIdentifier())
                    {
                        if (!ParseIdentifier2(out SchemaName))
                        {
                            return false;
                        }
                    }
                    else
                    {
                        TypeIdifier = GetLookAheadTokenKind();
                        switch (TypeIdifier)
                        {
                            case Parser.TSQL.Base.TokenId.TempVar:

                                if (!ParseTempVariable(out SchemaName))
                                {
                                    return false;
                                }

                                break;
                            case Parser.TSQL.Base.TokenId.Multiplication:

                                Advance();
                                string TokenText5 = TokenText;
                                CurrentToken = Token;
                                SchemaName = new SimpleName(TokenText5, CurrentToken.TextRange);

                                break;
                            default:
                                return false;
                        }
                    }
                }

                // The fourth part is the last; a further dot is not consumed here and is left for
                // the caller.
                if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Dot)
                {
                    Advance();
                    if (AheadIsIdentifier())
                    {
                        if (!ParseIdentifier2(out DatabaseName))
                        {
                            return false;
                        }
                    }
                    else
                    {
                        TypeIdifier = GetLookAheadTokenKind();
                        switch (TypeIdifier)
                        {
                            case Parser.TSQL.Base.TokenId.TempVar:

                                if (!ParseTempVariable(out DatabaseName))
                                {
                                    return false;
                                }

                                break;
                            case Parser.TSQL.Base.TokenId.Multiplication:

                                Advance();
                                string TokenText6 = TokenText;
                                CurrentToken = Token;
                                DatabaseName = new SimpleName(TokenText6, CurrentToken.TextRange);

                                break;
                            default:
                                return false;
                        }
                    }
                }
            }

            // COLLATE is accepted only after a name form, not after a lone "*", and its name is
            // stored in Inner.
            if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Collate)
            {
                Advance();
                if (!ParseIdentifier2(out Collation))
                {
                    return false;
                }
            }
        }
        else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Multiplication)
        {
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Multiplication))
            {
                return false;
            }

            // A lone "*" becomes the single part and therefore the object name.
            string TokenText2 = TokenText;
            CurrentToken = Token;
            ColumnName = new SimpleName(TokenText2, CurrentToken.TextRange);
        }
        else
        {
            return false;
        }


        ServerPart = null;
        DatabasePart = null;
        SchemaPart = null;
        // The parts are mapped by count. "o" gives object o, and "s.o" gives schema s and object
        // o. "d.s.o" has SchemaName set but DatabaseName null, so it takes the last branch and
        // gives database d, schema s, object o. "v.d.s.o" gives server v, database d, schema s,
        // object o. Unused slots stay null.
        if (TableName == null && SchemaName == null && DatabaseName == null)
        {
            ObjectPart = ColumnName;
        }
        else if (SchemaName == null && DatabaseName == null)
        {
            SchemaPart = ColumnName;
            ObjectPart = TableName;
        }
        else if (SchemaName != null && DatabaseName != null)
        {
            ServerPart = ColumnName;
            DatabasePart = TableName;
            SchemaPart = SchemaName;
            ObjectPart = DatabaseName;
        }
        else
        {
            DatabasePart = ColumnName;
            SchemaPart = TableName;
            ObjectPart = SchemaName;
        }

        RealObjectField.ServerIdentifier = ServerPart;
        RealObjectField.DatabaseIdentifier = DatabasePart;
        RealObjectField.SchemaIdentifier = SchemaPart;
        RealObjectField.ObjectIdentifier = ObjectPart;
        RealObjectField.Inner = Collation;

        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "identifier [TYPE COLUMN identifier] [LANGUAGE identifier] [STATISTICAL_SEMANTICS]"
    /// in that fixed order. The name goes to FirstOperand, the TYPE COLUMN name to SecondOperand
    /// and the language to ThirdOperand. Each clause is checked once in sequence, so "x LANGUAGE l
    /// TYPE COLUMN t" stops after l and leaves TYPE for the caller.
    /// </summary>
    private bool ParseClrTypeReference(out RangeExpressionNode RealObjectField)
    {
        RealObjectField = new RangeExpressionNode(LookAheadToken.TextRange);


        if (!ParseIdentifier2(out SimpleName DataTypeName))
        {
            return false;
        }
        RealObjectField.FirstOperand = DataTypeName;

        // TYPE must be followed by COLUMN and then a name; TYPE alone fails the reference.
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Type)
        {
            Advance();
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Column))
            {
                return false;
            }

            if (!ParseIdentifier2(out SimpleName TypeSchemaName))
            {
                return false;
            }
            RealObjectField.SecondOperand = TypeSchemaName;
        }


        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Language)
        {
            Advance();
            if (!ParseIdentifier2(out SimpleName Language))
            {
                return false;
            }
            RealObjectField.ThirdOperand = Language;
        }


        // STATISTICAL_SEMANTICS is consumed when present, which extends EndOffset; no field is set
        // for it.
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Statistical_Semantics)
        {
            Advance();
        }

        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses CONTAINSTABLE or FREETEXTTABLE as "( table , columns , search [, LANGUAGE expr] [,
    /// expr] ) [[AS] alias]". The function kind is recorded first, and any other leading token
    /// fails without consuming anything.
    /// </summary>
    private bool ParseFullTextTableFunction(out FullTextSearchNode RealObjectField)
    {
        Parser.TSQL.Base.TokenId TypeIdifier;
        Parser.Base.Token CurrentToken = LookAheadToken;

        RealObjectField = new FullTextSearchNode(CurrentToken.TextRange);


        TypeIdifier = GetLookAheadTokenKind();
        switch (TypeIdifier)
        {
            case Parser.TSQL.Base.TokenId.Containstable:

                Advance();
                RealObjectField.SetFunctionType(Parser.TSQL.Base.FullTextSearchFunctionType.ContainsTable);

                break;
            case Parser.TSQL.Base.TokenId.Freetexttable:

                Advance();
                RealObjectField.SetFunctionType(Parser.TSQL.Base.FullTextSearchFunctionType.FreeTextTable);

                break;
            default:
                return false;
        }

        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen))
        {
            return false;
        }
        // The first argument is a multipart name read by ParseMultipartName and stored on the node
        // before the column list.
        if (!ParseMultipartName(out FullyQualifiedNameNode TableName))
        {
            return false;
        }
        RealObjectField.Language = TableName;

        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Comma))
        {
            return false;
        }
        // The parenthesized form needs at least one name, and each name is added to Columns in
        // order.
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
        {
            Advance();
            if (!ParseMultipartName(out FullyQualifiedNameNode ColumnReferenceExpression2))
            {
                return false;
            }
            RealObjectField.Columns.Add(ColumnReferenceExpression2);
            while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
            {
                Advance();
                if (!ParseMultipartName(out FullyQualifiedNameNode ColumnReferenceExpression3))
                {
                    return false;
                }
                RealObjectField.Columns.Add(ColumnReferenceExpression3);
            }

            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
            {
                return false;
            }
        }
        else
        {
            // CurrentToken is refreshed, because the lookup must use the current lookahead, not
            // the function keyword captured at the start.
            CurrentToken = LookAheadToken;
            if (ColumnReferenceStartTokens[(int)CurrentToken.Id] != 0 || AheadIsIdentifier())
            {
                if (!ParseMultipartName(out FullyQualifiedNameNode ColumnReferenceExpression1))
                {
                    return false;
                }
                RealObjectField.Columns.Add(ColumnReferenceExpression1);
            }
            else
            {
                return false;
            }
        }

        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Comma))
        {
            return false;
        }
        if (!ParseBooleanExpression(out SqlExpression Expression1))
        {
            return false;
        }
        RealObjectField.SearchKey = Expression1;


        // Once a comma follows the search condition, LANGUAGE is required. For example, "..., 'x',
        // LANGUAGE @l, 10)" sets SearchValue to @l and Options to 10, while "..., 'x', 10)" fails
        // because 10 is not LANGUAGE.
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Language))
            {
                return false;
            }
            if (!ParseBooleanExpression(out SqlExpression Expression2))
            {
                return false;
            }
            RealObjectField.SearchValue = Expression2;

        }

        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            if (!ParseBooleanExpression(out SqlExpression Expression3))
            {
                return false;
            }
            RealObjectField.Options = Expression3;

        }

        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
        {
            return false;
        }


        // An alias is taken only when AheadIsAliasName agrees, and AS is optional. For example, ")
        // AS k" and ") k" both store k in Query.
        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.As)
            {
                Advance();
            }

            if (!ParseIdentifier2(out SimpleName Identifier))
            {
                return false;
            }
            RealObjectField.Query = Identifier;
        }


        // EndOffset covers the alias when one was parsed, otherwise the closing parenthesis.
        RealObjectField.EndOffset = Token.EndOffset;
        return true;
    }

}
