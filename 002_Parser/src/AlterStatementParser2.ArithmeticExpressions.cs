using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// Parses one bulk-load option, starting at its keyword. Flag options (CHECK_CONSTRAINTS,
    /// FIRE_TRIGGERS, KEEPIDENTITY, KEEPNULLS, TABLOCK) are the keyword alone. Count-like options
    /// take '= expression' through ParseOrExpression, and file, source, format, quote and
    /// terminator options take '= string literal'. ORDER takes a parenthesized, comma-separated
    /// list of one or more sort columns. On every false return the out node is still a non-null,
    /// partly filled object.
    /// </summary>
    private bool ParseBulkInsertOption(out BulkInsertStatement option)
    {
        // The node is created before anything is consumed, so its start offset is that of the
        // option keyword. Each case sets the option type only after it has recognized the keyword.
        option = new BulkInsertStatement(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Batchsize:
                Advance();
                option.SetOptionType(BulkInsertOptionType.BatchSize);
                // Example: BATCHSIZE = 1000 consumes three tokens: the keyword through Advance,
                // '=' through TryConsumeToken, then the value through ParseOrExpression. Because
                // || short-circuits, a missing '=' fails before any value is tried.
                if (!TryConsumeToken(TokenId.Equality) || !ParseOrExpression(out var batchSize))
                    return false;
                option.TableName = batchSize;
                break;
            case TokenId.Check_Constraints:
                Advance();
                option.SetOptionType(BulkInsertOptionType.CheckConstraints);
                break;
            case TokenId.Codepage:
                Advance();
                option.SetOptionType(BulkInsertOptionType.CodePage);
                if (!TryConsumeToken(TokenId.Equality) || !ParseStringLiteralOperand(out var codePage))
                    return false;
                option.FirstRow = codePage;
                break;
            case TokenId.Datafiletype:
                Advance();
                option.SetOptionType(BulkInsertOptionType.DataFileType);
                if (!TryConsumeToken(TokenId.Equality) || !ParseStringLiteralOperand(out var dataFileType))
                    return false;
                option.LastRow = dataFileType;
                break;
            case TokenId.Data_Source:
                Advance();
                option.SetOptionType(BulkInsertOptionType.DataSource);
                if (!TryConsumeToken(TokenId.Equality) || !ParseStringLiteralOperand(out var dataSource))
                    return false;
                option.BatchSize = dataSource;
                break;
            case TokenId.Errorfile:
                Advance();
                option.SetOptionType(BulkInsertOptionType.ErrorFile);
                if (!TryConsumeToken(TokenId.Equality) || !ParseStringLiteralOperand(out var errorFile))
                    return false;
                option.KeepNulls = errorFile;
                break;
            case TokenId.Errorfile_Data_Source:
                Advance();
                option.SetOptionType(BulkInsertOptionType.ErrorFileDataSource);
                if (!TryConsumeToken(TokenId.Equality) || !ParseStringLiteralOperand(out var errorFileDataSource))
                    return false;
                option.MaxErrors = errorFileDataSource;
                break;
            case TokenId.Firstrow:
                Advance();
                option.SetOptionType(BulkInsertOptionType.FirstRow);
                if (!TryConsumeToken(TokenId.Equality) || !ParseOrExpression(out var firstRow))
                    return false;
                option.DataFile = firstRow;
                break;
            case TokenId.Fire_Triggers:
                Advance();
                option.SetOptionType(BulkInsertOptionType.FireTriggers);
                break;
            case TokenId.Formatfile_Data_Source:
                Advance();
                option.SetOptionType(BulkInsertOptionType.FormatFileDataSource);
                if (!TryConsumeToken(TokenId.Equality) || !ParseStringLiteralOperand(out var formatFileDataSource))
                    return false;
                option.BatchSize = formatFileDataSource;
                break;
            case TokenId.Keepidentity:
                Advance();
                option.SetOptionType(BulkInsertOptionType.KeepIdentity);
                break;
            case TokenId.Keepnulls:
                Advance();
                option.SetOptionType(BulkInsertOptionType.KeepNulls);
                break;
            case TokenId.Kilobytes_Per_Batch:
                Advance();
                option.SetOptionType(BulkInsertOptionType.KilobytesPerBatch);
                if (!TryConsumeToken(TokenId.Equality) || !ParseOrExpression(out var kilobytesPerBatch))
                    return false;
                option.FormatFile = kilobytesPerBatch;
                break;
            case TokenId.Lastrow:
                Advance();
                option.SetOptionType(BulkInsertOptionType.LastRow);
                if (!TryConsumeToken(TokenId.Equality) || !ParseOrExpression(out var lastRow))
                    return false;
                option.FieldTerminator = lastRow;
                break;
            case TokenId.Maxerrors:
                Advance();
                option.SetOptionType(BulkInsertOptionType.MaxErrors);
                if (!TryConsumeToken(TokenId.Equality) || !ParseOrExpression(out var maxErrors))
                    return false;
                option.RowTerminator = maxErrors;
                break;
            case TokenId.Order:
                Advance();
                option.SetOptionType(BulkInsertOptionType.Order);
                // ORDER requires '(' and at least one sort column, and each further column must
                // follow a comma, so ORDER (a, b) adds two entries to Options in source order.
                if (!TryConsumeToken(TokenId.OpenParen) || !ParseSortColumn(out var firstSortColumn))
                    return false;
                option.Options.Add(firstSortColumn);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseSortColumn(out var nextSortColumn))
                        return false;
                    option.Options.Add(nextSortColumn);
                }
                // A trailing comma fails inside ParseSortColumn before this point; a missing ')'
                // fails here.
                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
                break;
            case TokenId.Rows_Per_Batch:
                Advance();
                option.SetOptionType(BulkInsertOptionType.RowsPerBatch);
                if (!TryConsumeToken(TokenId.Equality) || !ParseOrExpression(out var rowsPerBatch))
                    return false;
                option.CodePage = rowsPerBatch;
                break;
            case TokenId.Tablock:
                Advance();
                option.SetOptionType(BulkInsertOptionType.Tablock);
                break;
            case TokenId.Format:
                Advance();
                option.SetOptionType(BulkInsertOptionType.Format);
                if (!TryConsumeToken(TokenId.Equality) || !ParseStringLiteralOperand(out var format))
                    return false;
                option.FireTriggers = format;
                break;
            case TokenId.Fieldquote:
                Advance();
                option.SetOptionType(BulkInsertOptionType.FieldQuote);
                if (!TryConsumeToken(TokenId.Equality) || !ParseStringLiteralOperand(out var fieldQuote))
                    return false;
                option.KeepIdentity = fieldQuote;
                break;
            case TokenId.Formatfile:
                Advance();
                option.SetOptionType(BulkInsertOptionType.FormatFile);
                if (!TryConsumeToken(TokenId.Equality) || !ParseStringLiteralOperand(out var formatFile))
                    return false;
                option.TableLock = formatFile;
                break;
            case TokenId.Fieldterminator:
                Advance();
                option.SetOptionType(BulkInsertOptionType.FieldTerminator);
                if (!TryConsumeToken(TokenId.Equality) || !ParseStringLiteralOperand(out var fieldTerminator))
                    return false;
                option.CheckConstraints = fieldTerminator;
                break;
            case TokenId.Rowterminator:
                Advance();
                option.SetOptionType(BulkInsertOptionType.RowTerminator);
                if (!TryConsumeToken(TokenId.Equality) || !ParseStringLiteralOperand(out var rowTerminator))
                    return false;
                option.OrderHint = rowTerminator;
                break;
            // Unrecognized keyword: nothing has been consumed yet.
            default:
                return false;
        }
        // Token is the last consumed token, so the node spans from the option keyword to the end
        // of its value or its closing parenthesis.
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the current token without checking its kind, then requires '(' expression AS
    /// data-type ')'. The expression is stored as Key and the type as Value, so the caller must
    /// already have confirmed the leading keyword.
    /// </summary>
    private bool ParseCastArguments(out TypedPairNode cast)
    {
        cast = new TypedPairNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen) || !ParseOrExpression(out var expression))
            return false;
        cast.Key = expression;
        if (!TryConsumeToken(TokenId.As) || !ParseDataType(out var dataType))
            return false;
        cast.Value = dataType;
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;
        cast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts AUTO_CLEANUP = followed by a token from OnOffTokens, or CHANGE_RETENTION = followed
    /// by a literal read by ParseNameLiteral and then a token from RetentionUnitTokens. For
    /// example, CHANGE_RETENTION = 2 followed by a unit keyword leaves the literal 2 in Child. Any
    /// other keyword returns false with nothing consumed.
    /// </summary>
    private bool ParseRetentionOption(out SingleChildNode2 option)
    {
        option = new SingleChildNode2(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Auto_Cleanup:
                Advance();
                // The on/off value is checked through the lookup table before Advance consumes it,
                // so an unexpected token is left unconsumed when false is returned; the '=' has
                // already been consumed by then.
                if (!TryConsumeToken(TokenId.Equality) || OnOffTokens[LookAheadToken.Id] == 0)
                    return false;
                Advance();
                break;
            case TokenId.Change_Retention:
                Advance();
                if (!TryConsumeToken(TokenId.Equality) || !ParseNameLiteral(out var period))
                    return false;
                option.Child = period;
                // The unit must come directly after the period, and only tokens marked in
                // RetentionUnitTokens are accepted.
                if (RetentionUnitTokens[LookAheadToken.Id] == 0)
                    return false;
                Advance();
                break;
            default:
                return false;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the function keyword unchecked, then parses '(' first [COLLATE name] , second
    /// [COLLATE name] [, third] ')'. Example: ('a' COLLATE c1, s, 5) sets First to 'a', Third to
    /// c1, Second to s and Fifth to 5, and leaves Fourth unset. The first two arguments are
    /// required; the third is optional.
    /// </summary>
    private bool ParseSearchFunctionArguments(out ChildFiveNode arguments)
    {
        arguments = new ChildFiveNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen) || !ParseOrExpression(out var firstValue))
            return false;
        arguments.First = firstValue;
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();
            if (!ParseIdentifier(out var firstCollation))
                return false;
            arguments.Third = firstCollation;
        }
        if (!TryConsumeToken(TokenId.Comma) || !ParseOrExpression(out var secondValue))
            return false;
        arguments.Second = secondValue;
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();
            if (!ParseIdentifier(out var secondCollation))
                return false;
            arguments.Fourth = secondCollation;
        }
        // A comma here starts the optional third argument; without one, ')' must close the list.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrExpression(out var startValue))
                return false;
            arguments.Fifth = startValue;
        }
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;
        arguments.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword, then takes an argument only when the next token is an integer
    /// literal. Any other next token ends the statement with Content unset, so a bare keyword
    /// followed by ';' succeeds.
    /// </summary>
    private bool ParseCheckpointStatement(out CheckpointStatement statement)
    {
        statement = new CheckpointStatement(LookAheadToken.TextRange);
        Advance();
        if (GetLookAheadTokenKind() == TokenId.IntegerLiteral)
        {
            if (!ParseNameLiteral(out var duration))
                return false;
            statement.Content = duration;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword, then picks a form by the next token. MASTER goes to
    /// ParseCloseMasterKey, ALL or SYMMETRIC to ParseCloseSymmetricKeys, and a token in
    /// CloseCursorStartTokens or an identifier to ParseCloseCursor. The checks run in that order,
    /// so the keyword forms are tried before the identifier test. The statement is assigned only
    /// after a sub-parser succeeds, so on every false return the out value is null.
    /// </summary>
    private bool ParseCloseStatement(out Parser.TSQL.Base.Ast.Statement statement)
    {
        statement = null!;
        Advance();
        var kind = GetLookAheadTokenKind();
        if (kind == TokenId.Master)
        {
            if (!ParseCloseMasterKey(out var masterKey))
                return false;
            statement = masterKey;
        }
        else if (kind == TokenId.All || kind == TokenId.Symmetric)
        {
            if (!ParseCloseSymmetricKeys(out var symmetricKeys))
                return false;
            statement = symmetricKeys;
        }
        else if (CloseCursorStartTokens[LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseCloseCursor(out var cursor))
                return false;
            statement = cursor;
        }
        else
        {
            return false;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an optional GLOBAL marker, recorded through SetEnabled(true), and then the cursor
    /// target. The target is an identifier, a LocalVar token read by ParseStringIdentifier, or a
    /// TempVar token wrapped in a SimpleName. When GLOBAL is present, the node's start offset is
    /// that of GLOBAL.
    /// </summary>
    private bool ParseCloseCursor(out FlaggedStatement2 statement)
    {
        statement = new FlaggedStatement2(LookAheadToken.TextRange);
        if (GetLookAheadTokenKind() == TokenId.Global)
        {
            Advance();
            statement.SetEnabled(true);
        }
        // The identifier test comes first; the variable token kinds are checked only when it
        // fails.
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier(out var cursorName))
                return false;
            statement.Body = cursorName;
        }
        else
        {
            var kind = GetLookAheadTokenKind();
            if (kind == TokenId.LocalVar)
            {
                if (!ParseStringIdentifier(out var variable))
                    return false;
                statement.Body = variable;
            }
            else if (kind == TokenId.TempVar)
            {
                Advance();
                // After Advance, Token and TokenText describe the consumed variable token, so the
                // name node takes exactly that token's text and range.
                statement.Body = new SimpleName(TokenText, Token.TextRange);
            }
            else
            {
                return false;
            }
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes MASTER without checking it, because ParseCloseStatement sends control here only on
    /// that token, and then requires KEY.
    /// </summary>
    private bool ParseCloseMasterKey(out SimpleStatement statement)
    {
        statement = new SimpleStatement(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Key))
            return false;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one table clustering option. CLUSTERED INDEX takes parenthesized sort columns, stored
    /// in Options. CLUSTERED COLUMNSTORE INDEX takes an optional ORDER list of identifiers, stored
    /// in Columns. CLUSTER BY takes a parenthesized identifier list, also stored in Columns, and
    /// HEAP takes no arguments. Any other leading token, or CLUSTERED followed by anything other
    /// than INDEX or COLUMNSTORE, returns false.
    /// </summary>
    private bool ParseClusteringOption(out ClusteringOptionsNode option)
    {
        option = new ClusteringOptionsNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Clustered:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Index:
                        Advance();
                        option.SetClusteringType(ClusteringTableOptionType.ClusteredIndex);
                        if (!TryConsumeToken(TokenId.OpenParen) || !ParseSortColumn(out var firstSortColumn))
                            return false;
                        option.Options.Add(firstSortColumn);
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            if (!ParseSortColumn(out var nextSortColumn))
                                return false;
                            option.Options.Add(nextSortColumn);
                        }
                        if (!TryConsumeToken(TokenId.CloseParen))
                            return false;
                        break;
                    case TokenId.Columnstore:
                        Advance();
                        if (!TryConsumeToken(TokenId.Index))
                            return false;
                        // The type is set before ORDER is looked for and is overwritten with
                        // ColumnsIndexOrder when ORDER follows. So CLUSTERED COLUMNSTORE INDEX
                        // ORDER (a, b) ends with that type and two Columns entries.
                        option.SetClusteringType(ClusteringTableOptionType.ColumnstoreIndex);
                        if (GetLookAheadTokenKind() == TokenId.Order)
                        {
                            Advance();
                            option.SetClusteringType(ClusteringTableOptionType.ColumnsIndexOrder);
                            if (!TryConsumeToken(TokenId.OpenParen) || !ParseIdentifier(out var firstOrderColumn))
                                return false;
                            option.Columns.Add(firstOrderColumn);
                            while (GetLookAheadTokenKind() == TokenId.Comma)
                            {
                                Advance();
                                if (!ParseIdentifier(out var nextOrderColumn))
                                    return false;
                                option.Columns.Add(nextOrderColumn);
                            }
                            if (!TryConsumeToken(TokenId.CloseParen))
                                return false;
                        }
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Cluster:
                Advance();
                if (!TryConsumeToken(TokenId.By))
                    return false;
                option.SetClusteringType(ClusteringTableOptionType.ClusterBy);
                // At least one column is required, so CLUSTER BY () fails inside ParseIdentifier.
                if (!TryConsumeToken(TokenId.OpenParen) || !ParseIdentifier(out var firstClusterColumn))
                    return false;
                option.Columns.Add(firstClusterColumn);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseIdentifier(out var nextClusterColumn))
                        return false;
                    option.Columns.Add(nextClusterColumn);
                }
                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
                break;
            case TokenId.Heap:
                Advance();
                option.SetClusteringType(ClusteringTableOptionType.Heap);
                break;
            default:
                return false;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes a single multi-line or single-line comment token and returns a node that spans it.
    /// Any other token returns false with nothing consumed.
    /// </summary>
    private bool ParseComment(out CommentStatement2 comment)
    {
        comment = new CommentStatement2(LookAheadToken.TextRange);
        int start = LookAheadToken.StartOffset;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.MultiLineComment:
            case TokenId.SingleLineComment:
                Advance();
                // The node is rebuilt after Advance so its range runs from the recorded start to
                // the end of the consumed token; the instance created on entry is what the false
                // path returns.
                comment = new CommentStatement2(new Parser.Base.TextRange(start, Token.EndOffset));
                break;
            default:
                return false;
        }
        comment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Splits the whole token stream into statements and stretches of unrecognized text. A
    /// statement is attempted when the next token is in StatementStartTokens, or when it is a
    /// semicolon and HasNoTrailingStatement returns true; otherwise the token goes to
    /// SkipUnrecognizedToken together with the pending error bounds. After a successful parse, the
    /// pending bounds are passed to FlushErrors before the statement is added. The method always
    /// returns true, so malformed input never makes it fail.
    /// </summary>
    public override bool MatchCompilationUnit(out Parser.Base.BaseCompilationUnit compilationUnit)
    {
        CompilationUnit = compilationUnit = new Parser.TSQL.FabricWarehouse.Ast.CompilationUnit(LookAheadToken.TextRange);
        Parser.TSQL.Base.Ast.Statement? statement = null;
        // Both bounds start at -1 before any unrecognized text is seen, and they travel by
        // reference through SkipUnrecognizedToken and FlushErrors.
        int errorStart = -1;
        int errorEnd = -1;
        while (!IsAtEnd)
        {
            if (StatementStartTokens[LookAheadToken.Id] != 0 || AheadIsTokenSequence(TokenId.Semicolon) && HasNoTrailingStatement())
            {
                if (ParseStatement(out statement))
                {
                    FlushErrors(compilationUnit, ref errorStart, ref errorEnd);
                    // A successful parse may still produce no statement; only non-null results are
                    // added.
                    if (statement != null)
                        compilationUnit.AddStatement(statement);
                }
                else
                {
                    // On failure, a partly built statement first moves errorEnd to its own end
                    // offset, and then the skip runs.
                    if (statement != null)
                        errorEnd = statement.TextRange.EndOffset;
                    SkipUnrecognizedToken(ref errorStart, ref errorEnd);
                }
            }
            else
            {
                SkipUnrecognizedToken(ref errorStart, ref errorEnd);
            }
        }
        // Unrecognized text after the last successful statement is never flushed inside the loop,
        // so this final call handles it.
        FlushErrors(compilationUnit, ref errorStart, ref errorEnd);
        // Token still equals the null token when nothing was consumed, as with empty input; the
        // end offset then keeps its initial value.
        if (Token.Id != Parser.Base.Token.NullValue.Id)
            compilationUnit.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts either a parenthesized, comma-separated list of one or more expressions or a single
    /// bare expression, and collects them in Expressions. Because '(' is consumed here, (1 + 2, 3)
    /// yields two entries, and (4) yields one entry, 4, rather than a parenthesized expression.
    /// </summary>
    private bool ParseExpressionList(out ColumnReference list)
    {
        list = new ColumnReference(LookAheadToken.TextRange);
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            if (!ParseOrExpression(out var firstExpression))
                return false;
            list.Expressions.Add(firstExpression);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseOrExpression(out var nextExpression))
                    return false;
                list.Expressions.Add(nextExpression);
            }
            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
        }
        else if (!AheadIsTokenSequence(TokenId.OpenParen))
        {
            if (!ParseOrExpression(out var singleExpression))
                return false;
            list.Expressions.Add(singleExpression);
        }
        else
        {
            return false;
        }
        list.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Builds additive-level expressions over multiplicative operands, so 1 + 2 * 3 becomes a
    /// BinaryExpression2 with Left 1 and Right (2 * 3). The switch handles +, - and &amp;, with
    /// &amp; mapped to BitwiseAnd.
    /// </summary>
    private bool ParseAdditiveExpression(out SqlExpression expression)
    {
        expression = null!;
        int start = LookAheadToken.StartOffset;
        if (!ParseMultiplicativeExpression(out var left))
            return false;
        expression = left;
        // The right operand is one multiplicative operand, so the loop folds every following
        // additive operator from the left. For example, 1 + 2 + 3 yields Left (1 + 2) and Right 3.
        while (AdditiveOperatorTokens[LookAheadToken.Id] != 0)
        {
            OperatorType operatorType;
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Addition:
                    Advance();
                    operatorType = OperatorType.Addition;
                    break;
                case TokenId.Subtraction:
                    Advance();
                    operatorType = OperatorType.Subtraction;
                    break;
                case TokenId.BitwiseAnd:
                    Advance();
                    operatorType = OperatorType.BitwiseAnd;
                    break;
                default:
                    return false;
            }
            if (!ParseMultiplicativeExpression(out var right))
                return false;
            // The node spans from the start of the left operand, recorded before anything was
            // consumed, to the end of the right operand.
            var binary = new BinaryExpression2(new Parser.Base.TextRange(start, Token.EndOffset));
            binary.SetOperatorType(operatorType);
            binary.Left = expression;
            binary.Right = right;
            expression = binary;
        }
        expression.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a default value by trying these branches in order: NULL, a token that can start a
    /// signed literal, a LocalVar, a string literal with optional COLLATE, TRUE or FALSE, an ODBC
    /// literal in braces, DEFAULT, one of the date-time functions, a parenthesized additive
    /// expression, and finally a bare identifier. The only branch that calls
    /// ParseAdditiveExpression is the parenthesized one.
    /// </summary>
    private bool ParseDefaultValue(out SqlExpression value)
    {
        value = null!;
        int start = LookAheadToken.StartOffset;
        if (GetLookAheadTokenKind() == TokenId.Null)
        {
            Advance();
            value = new EmptyTypedNode(Token.TextRange);
        }
        else if (SignedScalarFirstSet[LookAheadToken.Id] != 0)
        {
            if (!TryParseSignedSimple(out var signedValue))
                return false;
            value = signedValue;
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                    if (!ParseStringIdentifier(out var variable))
                        return false;
                    value = variable;
                    break;
                case TokenId.StringLiteral:
                    if (!ParseStringLiteralOperand(out var text))
                        return false;
                    value = text;
                    if (GetLookAheadTokenKind() == TokenId.Collate)
                    {
                        Advance();
                        if (!ParseIdentifier(out var collation))
                            return false;
                        // The collation is attached to the string node's Inner, so the returned
                        // value is still the literal node itself.
                        value.Inner = collation;
                    }
                    break;
                default:
                    var kind = GetLookAheadTokenKind();
                    if (kind == TokenId.False || kind == TokenId.True)
                    {
                        if (!ParseBooleanLiteral(out var boolean))
                            return false;
                        value = boolean;
                    }
                    else if (kind == TokenId.OpenBrace)
                    {
                        if (!ParseOdbcLiteral(out var odbcLiteral))
                            return false;
                        value = odbcLiteral;
                    }
                    else if (kind == TokenId.Default)
                    {
                        if (!ParseNullOption(out var defaultOption))
                            return false;
                        value = defaultOption;
                    }
                    else if (DateTimeFunctionTokens[LookAheadToken.Id] != 0)
                    {
                        if (!ParseDateTimeFunction(out var function))
                            return false;
                        value = function;
                    }
                    else if (GetLookAheadTokenKind() == TokenId.OpenParen)
                    {
                        // Example: (1 + 2) consumes '(', builds the addition through
                        // ParseAdditiveExpression and requires ')'. The result is then wrapped in
                        // a DelegatingExpression whose range runs from '(' to ')', using the start
                        // recorded on entry.
                        Advance();
                        if (!ParseAdditiveExpression(out var inner))
                            return false;
                        value = inner;
                        if (!TryConsumeToken(TokenId.CloseParen))
                            return false;
                        var wrapped = new DelegatingExpression(new Parser.Base.TextRange(start, Token.EndOffset));
                        wrapped.Inner6 = value;
                        value = wrapped;
                    }
                    else if (AheadIsIdentifier())
                    {
                        if (!ParseIdentifier(out var name))
                            return false;
                        value = name;
                    }
                    else
                    {
                        return false;
                    }
                    break;
            }
        }
        value.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts one of six date-time function keywords and consumes it, then stores in Inner9
    /// whatever SimpleName.ReadIdentifier returns after that keyword. No parentheses are consumed
    /// here, and any other token returns false with nothing consumed.
    /// </summary>
    private bool ParseDateTimeFunction(out WrappedExpressionNode function)
    {
        function = new WrappedExpressionNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Getdate:
            case TokenId.Current_Timezone:
            case TokenId.Getutcdate:
            case TokenId.Sysdatetime:
            case TokenId.Sysdatetimeoffset:
            case TokenId.Sysutcdatetime:
                Advance();
                function.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            default:
                return false;
        }
        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Dispatches on the literal kind: integer through ParseNameLiteral, real through
    /// ParseTextToken, hexadecimal through the NamedNode3 overload of ParseLiteral, and string
    /// through ParseStringLiteralOperand.
    /// </summary>
    private bool ParseConstantLiteral(out SqlExpression literal)
    {
        literal = null!;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.IntegerLiteral:
                if (!ParseNameLiteral(out var integer))
                    return false;
                literal = integer;
                break;
            case TokenId.RealLiteral:
                if (!ParseTextToken(out var real))
                    return false;
                literal = real;
                break;
            case TokenId.HexIntegerLiteral:
                if (!ParseLiteral(out NamedNode3 hex))
                    return false;
                literal = hex;
                break;
            case TokenId.StringLiteral:
                if (!ParseStringLiteralOperand(out var text))
                    return false;
                literal = text;
                break;
            default:
                return false;
        }
        literal.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Operands come from ParseValueExpression, and the operators are *, / and %, with % mapped to
    /// Modulo. As in ParseAdditiveExpression, the right side is one operand and the loop folds
    /// from the left, so 2 * 3 * 4 yields Left (2 * 3) and Right 4.
    /// </summary>
    private bool ParseMultiplicativeExpression(out SqlExpression expression)
    {
        expression = null!;
        int start = LookAheadToken.StartOffset;
        if (!ParseValueExpression(out SqlExpression left))
            return false;
        expression = left;
        while (MultiplicativeOperatorTokens[LookAheadToken.Id] != 0)
        {
            // Invalid only satisfies definite assignment; every path that reaches the node
            // construction has set a real operator.
            OperatorType operatorType = OperatorType.Invalid;
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Multiplication:
                    Advance();
                    operatorType = OperatorType.Multiplication;
                    break;
                case TokenId.Division:
                    Advance();
                    operatorType = OperatorType.Division;
                    break;
                case TokenId.PercentageSign:
                    Advance();
                    operatorType = OperatorType.Modulo;
                    break;
                default:
                    return false;
            }
            if (!ParseValueExpression(out SqlExpression right))
                return false;
            var binary = new BinaryExpression2(new Parser.Base.TextRange(start, Token.EndOffset));
            binary.SetOperatorType(operatorType);
            binary.Left = expression;
            binary.Right = right;
            expression = binary;
        }
        expression.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Uses the same dispatch as ParseConstantLiteral without the string case, so a string literal
    /// returns false unconsumed.
    /// </summary>
    private bool ParseNumericLiteral(out SqlExpression literal)
    {
        literal = null!;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.IntegerLiteral:
                if (!ParseNameLiteral(out var integer))
                    return false;
                literal = integer;
                break;
            case TokenId.RealLiteral:
                if (!ParseTextToken(out var real))
                    return false;
                literal = real;
                break;
            case TokenId.HexIntegerLiteral:
                if (!ParseLiteral(out NamedNode3 hex))
                    return false;
                literal = hex;
                break;
            default:
                return false;
        }
        literal.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A narrower sibling of ParseDefaultValue that accepts NULL, a literal marked in
    /// LiteralFirstSet (parsed through the NamedNode overload of ParseLiteral), TRUE or FALSE, a
    /// parenthesized additive expression wrapped in DelegatingExpression, or a string literal. It
    /// has no branches for variables, identifiers, DEFAULT, ODBC literals or date-time functions.
    /// </summary>
    private bool ParseConstantValue(out SqlExpression value)
    {
        value = null!;
        int start = LookAheadToken.StartOffset;
        if (GetLookAheadTokenKind() == TokenId.Null)
        {
            Advance();
            value = new EmptyTypedNode(Token.TextRange);
        }
        else if (LiteralFirstSet[LookAheadToken.Id] != 0)
        {
            if (!ParseLiteral(out NamedNode literal))
                return false;
            value = literal;
        }
        else
        {
            var kind = GetLookAheadTokenKind();
            if (kind == TokenId.False || kind == TokenId.True)
            {
                if (!ParseBooleanLiteral(out var boolean))
                    return false;
                value = boolean;
            }
            else if (kind == TokenId.OpenParen)
            {
                Advance();
                if (!ParseAdditiveExpression(out var inner))
                    return false;
                value = inner;
                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
                var wrapped = new DelegatingExpression(new Parser.Base.TextRange(start, Token.EndOffset));
                wrapped.Inner6 = value;
                value = wrapped;
            }
            else if (kind == TokenId.StringLiteral)
            {
                if (!ParseStringLiteralOperand(out var text))
                    return false;
                value = text;
            }
            else
            {
                return false;
            }
        }
        value.EndOffset = Token.EndOffset;
        return true;
    }
}
