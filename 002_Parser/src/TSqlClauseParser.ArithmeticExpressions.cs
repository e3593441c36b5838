/*
 * Recursive-descent routines parse pieces of a T-SQL dialect into AST nodes. These pieces are
 * bulk-load options, clustering choices, change-retention settings, OPEN statements, comments,
 * arithmetic expressions and constants. Each routine creates its node from the lookahead token's
 * range before consuming anything, consumes tokens with Advance or TryConsumeToken, and returns
 * false at the first mismatch. On success it sets the node's EndOffset to the end of the last
 * consumed token. Expressions descend from the additive level to the multiplicative level to
 * operands, and parenthesized subexpressions re-enter the additive level. MatchCompilationUnit
 * drives the whole input: it parses a statement where one can start and otherwise skips tokens,
 * tracking the skipped range through variables shared by reference.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Synapse.Ast;

using Parser.TSQL.Base.Ast;
using System.Collections.Immutable;

sealed partial class TSqlClauseParser : TSqlSemanticLookahead {

    /// <summary>
    /// Parses one option of a bulk-load option list by dispatching on the lookahead keyword. Flag
    /// options (CHECK_CONSTRAINTS, FIRE_TRIGGERS, KEEPIDENTITY, KEEPNULLS, TABLOCK) consume only
    /// the keyword. Valued options need '=' followed by either a full expression for numeric
    /// settings or a quoted string for the rest. On an unknown keyword, a missing '=' or a missing
    /// value it returns false, and u may be partly filled.
    /// </summary>
    bool ParseBulkInsertOption(out BulkInsertStatement u) {
        // The node starts at the option keyword; its end is fixed only after the keyword and any
        // value have been consumed.
        u = new BulkInsertStatement(LookAheadToken.TextRange);

        var r0 = GetLookAheadTokenKind();
        switch (r0) {
        case TokenId.Batchsize: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.BatchSize);
                // The '=' is required for every valued option; "BATCHSIZE 100" fails here with the
                // keyword already consumed.
                if (!TryConsumeToken(TokenId.Equality)) return false;
                // Numeric settings accept any expression parsed from the OR level down, not only a
                // literal.
                if (!ParseOrExpression(out SqlExpression uLit)) return false;
                u.TableName = uLit;
                break;
            }
        case TokenId.Check_Constraints: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.CheckConstraints);
                break;
            }
        case TokenId.Codepage: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.CodePage);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                // String-valued options such as CODEPAGE accept only a quoted string literal, so
                // an expression or variable fails here.
                if (!ParseStringOperand(out QuotedStringLiteral uLit)) return false;
                u.FirstRow = uLit;
                break;
            }
        case TokenId.Datafiletype: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.DataFileType);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringOperand(out QuotedStringLiteral uLit)) return false;
                u.LastRow = uLit;
                break;
            }
        case TokenId.Data_Source: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.DataSource);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringOperand(out QuotedStringLiteral uLit)) return false;
                u.BatchSize = uLit;
                break;
            }
        case TokenId.Errorfile: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.ErrorFile);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringOperand(out QuotedStringLiteral uLit)) return false;
                u.KeepNulls = uLit;
                break;
            }
        case TokenId.Errorfile_Data_Source: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.ErrorFileDataSource);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringOperand(out QuotedStringLiteral uLit)) return false;
                u.MaxErrors = uLit;
                break;
            }
        case TokenId.Firstrow: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.FirstRow);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseOrExpression(out SqlExpression uLit)) return false;
                u.DataFile = uLit;
                break;
            }
        case TokenId.Fire_Triggers: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.FireTriggers);
                break;
            }
        case TokenId.Formatfile_Data_Source: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.FormatFileDataSource);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringOperand(out QuotedStringLiteral uLit)) return false;
                u.BatchSize = uLit;
                break;
            }
        case TokenId.Keepidentity: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.KeepIdentity);
                break;
            }
        case TokenId.Keepnulls: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.KeepNulls);
                break;
            }
        case TokenId.Kilobytes_Per_Batch: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.KilobytesPerBatch);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseOrExpression(out SqlExpression uLit)) return false;
                u.FormatFile = uLit;
                break;
            }
        case TokenId.Lastrow: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.LastRow);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseOrExpression(out SqlExpression uLit)) return false;
                u.FieldTerminator = uLit;
                break;
            }
        case TokenId.Maxerrors: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.MaxErrors);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseOrExpression(out SqlExpression uLit)) return false;
                u.RowTerminator = uLit;
                break;
            }
        case TokenId.Order: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.Order);
                // ORDER takes a parenthesized, comma-separated list of one or more sort
                // specifications, appended to u.Options in source order; an empty "()" fails at
                // the first ParseSortSpecification.
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                if (!ParseSortSpecification(out ConstraintEntry nt)) return false;
                u.Options.Add(nt)
                ;
                // The loop continues only while a comma follows, so a trailing comma before ')'
                // makes the next ParseSortSpecification fail.
                while (GetLookAheadTokenKind() == TokenId.Comma) {
                    Advance()
                    ;
                    if (!ParseSortSpecification(out ConstraintEntry tqTail)) return false;
                    u.Options.Add(tqTail);
                }
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                break;
            }
        case TokenId.Rows_Per_Batch: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.RowsPerBatch);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseOrExpression(out SqlExpression uLit)) return false;
                u.CodePage = uLit;
                break;
            }
        case TokenId.Tablock: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.Tablock);
                break;
            }
        case TokenId.Format: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.Format);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringOperand(out QuotedStringLiteral uLit)) return false;
                u.FireTriggers = uLit;
                break;
            }
        case TokenId.Fieldquote: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.FieldQuote);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringOperand(out QuotedStringLiteral uLit)) return false;
                u.KeepIdentity = uLit;
                break;
            }
        case TokenId.Formatfile: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.FormatFile);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringOperand(out QuotedStringLiteral uLit)) return false;
                u.TableLock = uLit;
                break;
            }
        case TokenId.Fieldterminator: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.FieldTerminator);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringOperand(out QuotedStringLiteral uLit)) return false;
                u.CheckConstraints = uLit;
                break;
            }
        case TokenId.Rowterminator: {
                Advance();
                u.SetOptionType(BulkInsertOptionType.RowTerminator);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringOperand(out QuotedStringLiteral uLit)) return false;
                u.OrderHint = uLit;
                break;
            }
        // Any other keyword is not a bulk-load option, and nothing has been consumed on this path.
        default: {
                return false;
            }
        }
        u.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Parses keyword '(' expression OF data-type ')' into Key and Value. The first Advance
    /// consumes the leading keyword without checking it, so the caller must already have matched
    /// that keyword.
    /// </summary>
    bool ParseTypedPair(out TypedPairNode m) {
        m = new TypedPairNode(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseOrExpression(out SqlExpression nr)) return false;
        m.Key = nr;
        if (!TryConsumeToken(TokenId.Of)) return false;
        if (!ParseDataType(out DataTypeReference nqTail)) return false;
        m.Value = nqTail;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        m.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Parses one change-retention setting. AUTO_CLEANUP = accepts any single token whose id has a
    /// nonzero entry in ChangeTrackingOptionTokens. CHANGE_RETENTION = reads a numeric literal into k.Child and then
    /// requires a following token with a nonzero ChangeTrackingOptionTokens entry. Both trailing tokens are consumed by a
    /// bare Advance and are not stored in the node.
    /// </summary>
    bool ParseChangeRetentionOption(out SingleChildNode2 k) {
        k = new SingleChildNode2(LookAheadToken.TextRange);

        var r0 = GetLookAheadTokenKind();
        switch (r0) {
        case TokenId.Auto_Cleanup: {
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                // The table is indexed by the lookahead token's id; a zero entry rejects that
                // token without consuming it.
                if (0 == ChangeTrackingOptionTokens[(int)LookAheadToken.Id]) return false;
                Advance();
                break;
            }
        case TokenId.Change_Retention: {
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseIdentifierToken(out NumericLiteral eLit)) return false;
                k.Child = eLit;
                if (0 == ChangeTrackingOptionTokens[(int)LookAheadToken.Id]) return false;
                Advance();
                break;
            }
        default: {
                return false;
            }
        }
        k.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Parses keyword '(' expr [COLLATE name] ',' expr [COLLATE name] [',' expr] ')'. First and
    /// Second hold the two required expressions, Third and Fourth hold the optional collation names
    /// after each, and Fifth holds the optional third argument. For "(a COLLATE c1, b, 3)" this
    /// gives First=a, Third=c1, Second=b and Fifth=3, with Fourth left unset.
    /// </summary>
    bool ParseCollatedArguments(out ChildFiveNode p) {
        p = new ChildFiveNode(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseOrExpression(out SqlExpression nr)) return false;
        p.First = nr;
        // COLLATE attaches only to the argument just parsed, and its name is read with
        // ParseObjectNameToken.
        if (GetLookAheadTokenKind() == TokenId.Collate) {
            Advance();
            if (!ParseObjectNameToken(out SimpleName nqTail)) return false;
            p.Third = nqTail;
        }

        // The second argument is required, so a single-argument form fails here.
        if (!TryConsumeToken(TokenId.Comma)) return false;
        if (!ParseOrExpression(out SqlExpression nus)) return false;
        p.Second = nus;
        if (GetLookAheadTokenKind() == TokenId.Collate) {
            Advance();
            if (!ParseObjectNameToken(out SimpleName nv)) return false;
            p.Fourth = nv;
        }

        if (GetLookAheadTokenKind() == TokenId.Comma) {
            Advance();
            if (!ParseOrExpression(out SqlExpression aaf)) return false;
            p.Fifth = aaf;
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        p.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Consumes the leading keyword and then takes an argument only when the next token is an
    /// IntegerLiteral. Any other following token is left for the caller, and the method still
    /// succeeds.
    /// </summary>
    bool ParseCheckpoint(out CheckpointStatement j) {
        j = new CheckpointStatement(LookAheadToken.TextRange);

        Advance();

        if (GetLookAheadTokenKind() == TokenId.IntegerLiteral) {
            if (!ParseIdentifierToken(out NumericLiteral eLit)) return false;
            j.Content = eLit;
        }

        j.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Dispatches an OPEN statement on the token after OPEN. MASTER goes to ParseOpenMasterKey, ALL
    /// or SYMMETRIC go to ParseOpenKeyStatement, and a token with a nonzero OpenKeyKindTokens entry or an identifier goes to
    /// ParseOpenCursor. The ALL/SYMMETRIC test runs before the cursor test, so those two tokens
    /// never reach ParseOpenCursor. Every successful path assigns c, so the EndOffset update always
    /// has a node.
    /// </summary>
    bool ParseOpenStatement(out Parser.TSQL.Base.Ast.Statement c) {

        c = null;
        TokenId token;
        bool result;

        // Consumes OPEN itself, so each sub-parser starts at the token after it.
        Advance();

        if (GetLookAheadTokenKind() == TokenId.Master) {
            if (!ParseOpenMasterKey(out SimpleStatement aLit)) return false;
            c = aLit;
        } else {
            token = GetLookAheadTokenKind();
            if ((TokenId.All == token) || (TokenId.Symmetric == token)) {
                result = true;
            } else {
                result = false;
            }
            if (result) {
                if (!ParseOpenKeyStatement(out ChildStatement3 aLit)) return false;
                c = aLit;
            } else if ((0 != OpenKeyKindTokens[(int)LookAheadToken.Id]) || AheadIsIdentifier()) {
                if (!ParseOpenCursor(out FlaggedStatement2 aLit)) return false;
                c = aLit;
            } else {
                return false;
            }
        }

        c.EndOffset = Token.EndOffset;
        return true;
    }





    /// <summary>
    /// Parses an optional GLOBAL flag and then a cursor name in one of three forms. The name can be
    /// an identifier, a TempVar token turned directly into a SimpleName, or a LocalVar read by
    /// ParseStringIdentifier. Any other token fails after GLOBAL, if present, has already been
    /// consumed.
    /// </summary>
    bool ParseOpenCursor(out FlaggedStatement2 g) {
        g = new FlaggedStatement2(LookAheadToken.TextRange);

        if (GetLookAheadTokenKind() == TokenId.Global) {
            Advance();
            g.SetEnabled(true);
        }

        if (AheadIsIdentifier()) {
            if (!ParseObjectNameToken(out SimpleName hLit)) return false;
            g.Body = hLit;
        } else {
            var r0o = GetLookAheadTokenKind();
            if (r0o == TokenId.TempVar) {
                Advance();
                // After Advance, Token and TokenText refer to the consumed TempVar token, so the
                // name keeps that token's text and range.
                g.Body = new SimpleName(TokenText, Token.TextRange);
            } else if (r0o == TokenId.LocalVar) {
                if (!ParseStringIdentifier(out SimpleName hLit)) return false;
                g.Body = hLit;
            } else {
                return false;
            }
        }

        g.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Advance consumes the MASTER token that ParseOpenStatement matched; the statement then
    /// requires exactly one more token, EncryptionByPassPhrase.
    /// </summary>
    bool ParseOpenMasterKey(out SimpleStatement f) {
        f = new SimpleStatement(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.EncryptionByPassPhrase)) return false;

        f.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a table's clustering choice: HEAP, CLUSTERED INDEX with sort specifications in
    /// e.Options, or CLUSTERED COLUMNSTORE INDEX with an optional ORDER column list in e.Columns.
    /// The type is set as each keyword matches, so a later failure can leave a type recorded on the
    /// node that is returned with false.
    /// </summary>
    bool ParseClusteringOption(out ClusteringOptionsNode e) {
        e = new ClusteringOptionsNode(LookAheadToken.TextRange);

        var r0 = GetLookAheadTokenKind();
        switch (r0) {
        case TokenId.Heap: {
                Advance();
                e.SetClusteringType(ClusteringTableOptionType.Heap);
                break;
            }
        case TokenId.Clustered: {
                Advance();
                // After CLUSTERED only INDEX or COLUMNSTORE may follow; any other token fails with
                // CLUSTERED already consumed.
                var r1 = GetLookAheadTokenKind();
                switch (r1) {
                case TokenId.Index: {
                        Advance();
                        e.SetClusteringType(ClusteringTableOptionType.ClusteredIndex);
                        if (!TryConsumeToken(TokenId.OpenParen)) return false;
                        if (!ParseSortSpecification(out ConstraintEntry aLit)) return false;
                        e.Options.Add(aLit)
                        ;
                        while (GetLookAheadTokenKind() == TokenId.Comma) {
                            Advance()
                            ;
                            if (!ParseSortSpecification(out ConstraintEntry aLitTail)) return false;
                            e.Options.Add(aLitTail);
                        }
                        if (!TryConsumeToken(TokenId.CloseParen)) return false;
                        break;
                    }
                case TokenId.Columnstore: {
                        Advance();
                        if (!TryConsumeToken(TokenId.Index)) return false;
                        // The type is first set to plain columnstore and is replaced by
                        // ColumnsIndexOrder only if ORDER follows, so "CLUSTERED COLUMNSTORE
                        // INDEX" alone keeps ColumnstoreIndex.
                        e.SetClusteringType(ClusteringTableOptionType.ColumnstoreIndex);
                        if (GetLookAheadTokenKind() == TokenId.Order) {
                            Advance();
                            e.SetClusteringType(ClusteringTableOptionType.ColumnsIndexOrder);
                            if (!TryConsumeToken(TokenId.OpenParen)) return false;
                            // ORDER columns are bare names, unlike CLUSTERED INDEX, which takes
                            // sort specifications; at least one name is required.
                            if (!ParseObjectNameToken(out SimpleName hLit)) return false;
                            e.Columns.Add(hLit)
                            ;
                            while (GetLookAheadTokenKind() == TokenId.Comma) {
                                Advance()
                                ;
                                if (!ParseObjectNameToken(out SimpleName hLitTail)) return false;
                                e.Columns.Add(hLitTail);
                            }
                            if (!TryConsumeToken(TokenId.CloseParen)) return false;
                        }
                        break;
                    }
                default: {
                        return false;
                    }
                }
                break;
            }
        default: {
                return false;
            }
        }
        e.EndOffset = Token.EndOffset;
        return true;
    }



    /// <summary>
    /// Wraps a single comment token as a statement node whose range runs from the comment's start
    /// offset to its end. Single-line and multi-line comments take identical paths. For any other
    /// token, l still gets a node over the lookahead range, but false is returned and nothing is
    /// consumed.
    /// </summary>
    bool ParseComment(out CommentStatement2 l) {

        TextRange textRange = LookAheadToken.TextRange;
        int startOffset = LookAheadToken.StartOffset;

        TokenId token = GetLookAheadTokenKind();
        if (TokenId.SingleLineComment == token) {
            Advance();
            textRange = new(startOffset, Token.EndOffset);
        } else if (TokenId.MultiLineComment == token) {
            Advance();
            textRange = new(startOffset, Token.EndOffset);
        } else {
            l = new CommentStatement2(textRange);
            return false;
        }

        l = new CommentStatement2(textRange);
        l.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Builds the compilation unit for the whole token stream and stores it in CompilationUnit
    /// before any statement is parsed. Each loop pass either parses a statement or skips one
    /// unrecognized token. The method returns true however many tokens were skipped.
    /// </summary>
    public override bool MatchCompilationUnit(out BaseCompilationUnit c)
    {
        this.CompilationUnit = c = new CompilationUnit(LookAheadToken.TextRange);

        Parser.TSQL.Base.Ast.Statement a = null;

        // Both variables start at -1 and are passed by reference to SkipUnrecognizedToken and
        // FlushErrors, so the range recorded for skipped input carries across loop passes until it
        // is flushed.
        int recoverStart = -1;
        int errorEnd = -1;
        while (!IsAtEnd) {
            // Statement parsing is tried when the lookahead id has a nonzero ScriptStatementStartTokens entry, or when
            // the input continues with OPEN and HasNoTrailingStatement holds. Because && binds
            // tighter than ||, the HasNoTrailingStatement test applies only to the OPEN case.
            if ((0 != ScriptStatementStartTokens[(int)LookAheadToken.Id]) || AheadIsTokenSequence(TokenId.Open) && HasNoTrailingStatement()) {
                if (ParseStatement(out a)) {
                    // Pending skipped input is flushed into c before the statement is added, so it
                    // comes before that statement.
                    FlushErrors(c, ref recoverStart, ref errorEnd);
                    if (a != null) c.AddStatement(a);
                } else {
                    // A failed parse can still return a partial node. Its end offset moves
                    // errorEnd forward, so the failed region covers what that attempt consumed and
                    // not only the next skipped token.
                    if (a != null) errorEnd = a.TextRange.EndOffset;
                    SkipUnrecognizedToken(ref recoverStart, ref errorEnd);
                }
            } else {
                SkipUnrecognizedToken(ref recoverStart, ref errorEnd);
            }
        }
        // This final flush handles skipped tokens that run to the end of input with no statement
        // after them.
        FlushErrors(c, ref recoverStart, ref errorEnd);

        // When no token has been consumed, as with empty input, Token still holds its null value
        // and the unit keeps the range of the first lookahead.
        if (Token.Id != Token.NullValue.Id) c.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses either a parenthesized, comma-separated list of one or more expressions or a single
    /// unparenthesized expression, adding them to d.Expressions in source order. For example, "(a, b+1)"
    /// yields two entries and "a" yields one.
    /// </summary>
    bool ParseColumnReference(out ColumnReference d) {
        d = new ColumnReference(LookAheadToken.TextRange);

        // A leading '(' always selects the list form, so "(a)" becomes a one-element list rather
        // than a parenthesized expression.
        if (GetLookAheadTokenKind() == TokenId.OpenParen) {
            Advance();
            if (!ParseOrExpression(out SqlExpression nr)) return false;
            d.Expressions.Add(nr)
            ;
            while (GetLookAheadTokenKind() == TokenId.Comma) {
                Advance()
                ;
                if (!ParseOrExpression(out SqlExpression nrTail)) return false;
                d.Expressions.Add(nrTail);
            }
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        } else if (!AheadIsTokenSequence(TokenId.OpenParen)) {
            if (!ParseOrExpression(out SqlExpression nr)) return false;
            d.Expressions.Add(nr);
        } else return false;

        d.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// After consuming the leading keyword, reads one or more comma-separated items with ParseQueryOptions into
    /// x.Statements. An optional BY may follow with one or more comma-separated expressions, stored
    /// in x.Trailers; without BY, Trailers stays empty.
    /// </summary>
    bool ParseQueryOptionList(out StatementBlock7 x) {
        x = new StatementBlock7(LookAheadToken.TextRange);

        Advance();
        if (!ParseQueryOptions(out QueryOptionsNode nFirst)) return false;
        x.Statements.Add(nFirst);
        while (GetLookAheadTokenKind() == TokenId.Comma) {
            Advance();
            if (!ParseQueryOptions(out QueryOptionsNode nNext)) return false;
            x.Statements.Add(nNext);
        }
        if (GetLookAheadTokenKind() == TokenId.By) {
            Advance();
            if (!ParseOrExpression(out SqlExpression nTrailer)) return false;
            x.Trailers.Add(nTrailer);
            while (GetLookAheadTokenKind() == TokenId.Comma) {
                Advance();
                if (!ParseOrExpression(out SqlExpression nNext)) return false;
                x.Trailers.Add(nNext);
            }
        }

        x.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Parses +, - and &amp; over multiplicative operands. The left operand comes from
    /// ParseMultiplicativeExpression, and so does each right operand, so the loop folds further
    /// operators of this level from the left. Each BinaryExpression2 spans
    /// from the first operand's start to the last consumed token.
    /// </summary>
    private bool ParseAdditiveExpression(out SqlExpression f)
    {
        f = null;

        OperatorType op;
        int subStart = LookAheadToken.StartOffset;
        SqlExpression aRoot = null;

        if (!ParseMultiplicativeExpression(out SqlExpression n)) return false;
        f = n;
        // The loop runs while the lookahead id has a nonzero AdditiveOperatorTokens entry. A token in that table
        // other than +, - or & reaches the default case, which returns false even though f already
        // holds the left operand.
        while ((0 != AdditiveOperatorTokens[(int)LookAheadToken.Id]))
        {
        var r1 = GetLookAheadTokenKind();
        switch (r1) {
            case TokenId.Addition:
                Advance();
                op = OperatorType.Addition;
                break;
            case TokenId.Subtraction:
                Advance();
                op = OperatorType.Subtraction;
                break;
            case TokenId.BitwiseAnd:
                Advance();
                op = OperatorType.BitwiseAnd;
                break;
            default:
                return false;
        }
        // For example, "1 + 2 * 3" parses 1, sees +, and this call returns the 2*3 product node,
        // giving Addition(Left=1, Right=2*3) over the whole text.
        if (!ParseMultiplicativeExpression(out aRoot)) return false;
        var binary = new BinaryExpression2(new TextRange(
            subStart, Token.EndOffset));
        binary.SetOperatorType(op);
        binary.Left = f;
        binary.Right = aRoot;
        f = binary;
        }

        f.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses the innermost expression forms, checked in order. The order is: NULL, any token with
    /// a nonzero SignedPrimaryStartTokens entry (via ParseSignedPrimary), local variables, string literals, TRUE/FALSE,
    /// DEFAULT, an ODBC '{' escape, a token with a nonzero NiladicDateFunctionTokens entry, a parenthesized expression,
    /// and last an identifier. A token accepted by the SignedPrimaryStartTokens test never reaches the later cases.
    /// </summary>
    private bool ParsePrimaryExpression(out SqlExpression e)
    {
        e = null;
        bool result;

        int subStart = LookAheadToken.StartOffset;

        if (GetLookAheadTokenKind() == TokenId.Null) {
            Advance();
            // NULL becomes an EmptyTypedNode whose range covers only the NULL token.
            e = new EmptyTypedNode(Token.TextRange);
        } else if ((0 != SignedPrimaryStartTokens[(int)LookAheadToken.Id])) {
            if (!ParseSignedPrimary(out SqlExpression r0)) return false;
            e = r0;
        } else {
        var r1 = GetLookAheadTokenKind();
        switch (r1) {
        case TokenId.LocalVar: {
                if (!ParseStringIdentifier(out SimpleName aLit)) return false;
                e = aLit;
                break;
            }
        case TokenId.StringLiteral: {
                if (!ParseStringOperand(out QuotedStringLiteral aLit)) return false;
                e = aLit;
                // An optional COLLATE name after a string literal is stored in the literal's Inner
                // slot instead of wrapping the literal in a new node.
                if (GetLookAheadTokenKind() == TokenId.Collate) {
                    Advance();
                    if (!ParseObjectNameToken(out SimpleName aLit2)) return false;
                    e.Inner = aLit2;
                }
                break;
            }
        default:
            var r7 = GetLookAheadTokenKind();
            if (r7 == TokenId.True || r7 == TokenId.False) {
                result = true;
            }
            else {
                result = false;
            }
            if (result) {
                if (!ParseBooleanLiteral(out GenericNode aLit)) return false;
                e = aLit;
            } else if (r7 == TokenId.Default) {
                if (!ParseEmptyStatement(out SimpleNode aLit)) return false;
                e = aLit;
            } else if (r7 == TokenId.OpenBrace) {
                if (!ParseOdbcEscape(out OdbcExpressionNode aLit)) return false;
                e = aLit;
            } else if ((0 != NiladicDateFunctionTokens[(int)LookAheadToken.Id])) {
                if (!ParseDateFunction(out WrappedExpressionNode aLit)) return false;
                e = aLit;
            } else if (GetLookAheadTokenKind() == TokenId.OpenParen) {
                // A parenthesized expression re-enters at the additive level. It is then wrapped
                // in a DelegatingExpression from subStart (the '(') to the closing ')', so the
                // node's span includes both parentheses.
                Advance();
                if (!ParseAdditiveExpression(out SqlExpression aLit)) return false;
                e = aLit;
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                e = new DelegatingExpression(new(
                    subStart, Token.EndOffset)) { Inner6 = e };
            } else if (AheadIsIdentifier()) {
                if (!ParseObjectNameToken(out SimpleName aLit)) return false;
                e = aLit;
            } else {
                return false;
            }
            break;
        }
    }

        e.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Maps one of six parameterless date/time keywords to a node. Each branch consumes the keyword
    /// and fills Inner9 by calling SimpleName.ReadIdentifier on this parser. Any other token fails
    /// without being consumed, so a token that passes the NiladicDateFunctionTokens test in ParsePrimaryExpression also
    /// needs a case here.
    /// </summary>
    bool ParseDateFunction(out WrappedExpressionNode y) {
        y = new WrappedExpressionNode(LookAheadToken.TextRange);

        var r0 = GetLookAheadTokenKind();
        switch (r0) {
        case TokenId.Current_Timezone: {
                Advance();
                y.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            }
        case TokenId.Getdate: {
                Advance();
                y.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            }
        case TokenId.Getutcdate: {
                Advance();
                y.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            }
        case TokenId.Sysdatetime: {
                Advance();
                y.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            }
        case TokenId.Sysdatetimeoffset: {
                Advance();
                y.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            }
        case TokenId.Sysutcdatetime: {
                Advance();
                y.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            }
        default: {
                return false;
            }
        }

        y.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Parses one constant token: a real, integer or hexadecimal number, or a quoted string. Real
    /// and integer literals share ParseIdentifierToken, and the overload is chosen by the out
    /// variable's type. Hex literals go through ParseStringLiteralToken and yield a NamedNode3.
    /// </summary>
    bool ParseConstant(out SqlExpression a) {
        a = null;

        var r0 = GetLookAheadTokenKind();
        switch (r0) {
        case TokenId.RealLiteral: {
                if (!ParseIdentifierToken(out RealLiteral2 aLit)) return false;
                a = aLit;
                break;
            }
        case TokenId.IntegerLiteral: {
                if (!ParseIdentifierToken(out NumericLiteral aLit)) return false;
                a = aLit;
                break;
            }
        case TokenId.HexIntegerLiteral: {
                if (!ParseStringLiteralToken(out NamedNode3 aLit)) return false;
                a = aLit;
                break;
            }
        case TokenId.StringLiteral: {
                if (!ParseStringOperand(out QuotedStringLiteral aLit)) return false;
                a = aLit;
                break;
            }
        default: {
                return false;
            }
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Has the same shape as ParseAdditiveExpression one level lower. The left side is an operand
    /// from TryParseOperand, the loop runs while the lookahead has a nonzero MultiplicativeOperatorTokens entry, and the
    /// right side is one operand from TryParseOperand. For example, "8 % 3" gives a Modulo
    /// BinaryExpression2 with Left=8 and Right=3.
    /// </summary>
    bool ParseMultiplicativeExpression(out SqlExpression a) {

        a = null;
        // op starts as Invalid, but every path that reaches SetOperatorType has first assigned one
        // of the three operators.
        OperatorType op = OperatorType.Invalid;
        int subStart = LookAheadToken.StartOffset;
        SqlExpression aRoot = null;

        if (!TryParseOperand(out SqlExpression n)) return false;
        a = n;
        while ((0 != MultiplicativeOperatorTokens[(int)LookAheadToken.Id]))
        {
        var r1 = GetLookAheadTokenKind();
        switch (r1) {
            case TokenId.Multiplication:
                Advance();
                op = OperatorType.Multiplication;
                break;
            case TokenId.Division:
                Advance();
                op = OperatorType.Division;
                break;
            case TokenId.PercentageSign:
                Advance();
                op = OperatorType.Modulo;
                break;
            default:
                return false;
        }
        if (!TryParseOperand(out aRoot)) return false;
        var binary = new BinaryExpression2(new TextRange(
            subStart, Token.EndOffset));
        binary.SetOperatorType(op);
        binary.Left = a;
        binary.Right = aRoot;
        a = binary;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Matches ParseConstant minus the string case, so a quoted string fails here and only real,
    /// integer and hex literals succeed.
    /// </summary>
    bool ParseNumericConstant(out SqlExpression a) {
        a = null;

        var r0 = GetLookAheadTokenKind();
        switch (r0) {
        case TokenId.RealLiteral: {
                if (!ParseIdentifierToken(out RealLiteral2 aLit)) return false;
                a = aLit;
                break;
            }
        case TokenId.IntegerLiteral: {
                if (!ParseIdentifierToken(out NumericLiteral aLit)) return false;
                a = aLit;
                break;
            }
        case TokenId.HexIntegerLiteral: {
                if (!ParseStringLiteralToken(out NamedNode3 aLit)) return false;
                a = aLit;
                break;
            }
        default: {
                return false;
            }
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }



    /// <summary>
    /// Parses a restricted value: NULL, a token with a nonzero LiteralOrNullStartTokens entry read by ParseLiteral,
    /// TRUE/FALSE, a parenthesized additive expression, or a string literal. Unlike
    /// ParsePrimaryExpression, it has no identifier, variable or function branch of its own.
    /// </summary>
    bool ParseSimpleValue(out SqlExpression d) {
        d = null;
        bool result;

        int subStart = LookAheadToken.StartOffset;

        if (GetLookAheadTokenKind() == TokenId.Null) {
            Advance();
            d = new EmptyTypedNode(Token.TextRange);
        } else if ((0 != LiteralOrNullStartTokens[(int)LookAheadToken.Id])) {
            if (!ParseLiteral(out NamedNode nr)) return false;
            d = nr;
        } else {
            var r0 = GetLookAheadTokenKind();
            if (r0 == TokenId.True || r0 == TokenId.False) {
                result = true;
            }
            else {
                result = false;
            }
            if (result) {
                if (!ParseBooleanLiteral(out GenericNode nr)) return false;
                d = nr;
            } else {
                var r7 = GetLookAheadTokenKind();
                if (r7 == TokenId.OpenParen) {
                    Advance();
                    if (!ParseAdditiveExpression(out SqlExpression aLit)) return false;
                    d = aLit;
                    if (!TryConsumeToken(TokenId.CloseParen)) return false;
                    // As in ParsePrimaryExpression, the wrapper's range runs from subStart at '('
                    // to the closing ')', so it covers both parentheses.
                    d = new DelegatingExpression(new(
                        subStart, Token.EndOffset)) { Inner6 = d };
                } else if (r7 == TokenId.StringLiteral) {
                    if (!ParseStringOperand(out QuotedStringLiteral aLit)) return false;
                    d = aLit;
                } else {
                    return false;
                }
            }
        }

        d.EndOffset = Token.EndOffset;
        return true;
    }


}
