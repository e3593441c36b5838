/*
 * Turns T-SQL tokens into syntax nodes by recursive descent. It covers BULK INSERT options, CAST,
 * change tracking options, CHECKPOINT, CLOSE, table clustering and constraints, comments, additive
 * and primary expressions, and whole scripts. Each method reads the current lookahead with
 * GetLookAheadTokenKind, moves past tokens with Advance or TryConsumeToken, and returns false as
 * soon as a required token is missing, which leaves a partly filled node in its out parameter.
 * Most methods start the node at the lookahead token's range and, on success, end it at
 * Token.EndOffset, the end of the last consumed token. Token sets are byte-style tables indexed by
 * token id, where nonzero means the id is a member. MatchCompilationUnit drives the whole script
 * and groups the tokens it cannot parse into error spans.
 */
using Parser.TSQL.Base;
using Parser.Base;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead {
    /// <summary>
    /// Bulk Insert arbiter
    /// </summary>
    private bool MatchBulkInsertOptionType(out BulkInsertStatement option) {
        // The node is created before the switch, so the out parameter is never null, even when the
        // method returns false on an unknown option keyword.
        option = new BulkInsertStatement(LookAheadToken.TextRange);
        {
            // Each case consumes the option keyword and records its type. Flag options such as
            // CHECK_CONSTRAINTS, FIRE_TRIGGERS, KEEPIDENTITY, KEEPNULLS and TABLOCK stop there.
            // Numeric options require "=" and an OR-level expression, and text options require "="
            // and a string literal.
            switch (GetLookAheadTokenKind()) {
                case TokenId.Batchsize:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.BatchSize);
                    // A missing "=" ends the match with false after the option type has already
                    // been set, so callers must not trust the node's contents when the result is
                    // false.
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    // ParseOrExpression accepts a full expression here, so BATCHSIZE = 10 * 100
                    // parses just as a plain 1000 does.
                    if (false == ParseOrExpression(out var batchSize)) return false;
                    option.TableName = batchSize;
                    break;
                case TokenId.Check_Constraints:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.CheckConstraints);
                    break;
                case TokenId.Codepage:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.CodePage);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseStringLiteral(out QuotedStringLiteral codePage)) return false;
                    option.FirstRow = codePage;
                    break;
                case TokenId.Datafiletype:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.DataFileType);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseStringLiteral(out QuotedStringLiteral dataFileType)) return false;
                    option.LastRow = dataFileType;
                    break;
                case TokenId.Data_Source:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.DataSource);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseStringLiteral(out QuotedStringLiteral dataSource)) return false;
                    option.BatchSize = dataSource;
                    break;
                case TokenId.Errorfile:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.ErrorFile);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseStringLiteral(out QuotedStringLiteral errorFile)) return false;
                    option.KeepNulls = errorFile;
                    break;
                case TokenId.Errorfile_Data_Source:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.ErrorFileDataSource);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseStringLiteral(out QuotedStringLiteral errorFileDataSource)) return false;
                    option.MaxErrors = errorFileDataSource;
                    break;
                case TokenId.Firstrow:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.FirstRow);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseOrExpression(out var firstRow)) return false;
                    option.DataFile = firstRow;
                    break;
                case TokenId.Fire_Triggers:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.FireTriggers);
                    break;
                case TokenId.Formatfile_Data_Source:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.FormatFileDataSource);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseStringLiteral(out QuotedStringLiteral formatFileDataSource)) return false;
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
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseOrExpression(out var kilobytesPerBatch)) return false;
                    option.FormatFile = kilobytesPerBatch;
                    break;
                case TokenId.Lastrow:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.LastRow);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseOrExpression(out var lastRow)) return false;
                    option.FieldTerminator = lastRow;
                    break;
                case TokenId.Maxerrors:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.MaxErrors);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseOrExpression(out var maxErrors)) return false;
                    option.RowTerminator = maxErrors;
                    break;
                // ORDER takes a parenthesised, comma-separated list of sort keys, each appended to
                // Options in source order. For example, ORDER (a ASC, b DESC) adds two entries.
                case TokenId.Order:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.Order);
                    if (false == TryConsumeToken(TokenId.OpenParen)) return false;
                    if (false == ParseSortKey(out var firstOrderColumn)) return false;
                    option.Options.Add(firstOrderColumn);
                    // The loop keeps going while a comma follows, so a trailing comma before ")"
                    // makes ParseSortKey fail and the whole option fail.
                    while (GetLookAheadTokenKind() == TokenId.Comma) {
                        Advance();
                        if (false == ParseSortKey(out var nextOrderColumn)) return false;
                        option.Options.Add(nextOrderColumn);
                    }
                    if (false == TryConsumeToken(TokenId.CloseParen)) return false;
                    break;
                case TokenId.Rows_Per_Batch:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.RowsPerBatch);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseOrExpression(out var rowsPerBatch)) return false;
                    option.CodePage = rowsPerBatch;
                    break;
                case TokenId.Tablock:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.Tablock);
                    break;
                case TokenId.Format:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.Format);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseStringLiteral(out QuotedStringLiteral format)) return false;
                    option.FireTriggers = format;
                    break;
                case TokenId.Fieldquote:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.FieldQuote);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseStringLiteral(out QuotedStringLiteral fieldQuote)) return false;
                    option.KeepIdentity = fieldQuote;
                    break;
                case TokenId.Formatfile:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.FormatFile);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseStringLiteral(out QuotedStringLiteral formatFile)) return false;
                    option.TableLock = formatFile;
                    break;
                case TokenId.Fieldterminator:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.FieldTerminator);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseStringLiteral(out QuotedStringLiteral fieldTerminator)) return false;
                    option.CheckConstraints = fieldTerminator;
                    break;
                case TokenId.Rowterminator:
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.RowTerminator);
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseStringLiteral(out QuotedStringLiteral rowTerminator)) return false;
                    option.OrderHint = rowTerminator;
                    break;
                // Any token that is not a known option keyword is left unconsumed, so the caller
                // can try other alternatives from the same position.
                default:
                    return false;
            }
            // Reached only after a case completes, so the end offset covers the keyword and any
            // value or closing parenthesis.
            option.EndOffset = Token.EndOffset;
            return true;
        }
    }

    // Parses CAST ( expression AS data_type )
    private bool ParseCastExpression(out TypedPairNode expression) {
        // Assumes the lookahead is the CAST keyword, which Advance skips without checking.
        expression = new TypedPairNode(LookAheadToken.TextRange);
        Advance();
        if (false == TryConsumeToken(TokenId.OpenParen)) return false;
        if (false == ParseOrExpression(out var operand)) return false;
        // The cast operand becomes Key and the target data type becomes Value, so the node holds
        // both halves of expression AS type.
        expression.Key = operand;
        if (false == TryConsumeToken(TokenId.As)) return false;
        if (false == ParseDataType(out var dataType)) return false;
        expression.Value = dataType;
        if (false == TryConsumeToken(TokenId.CloseParen)) return false;
        expression.EndOffset = Token.EndOffset;
        return true;
    }

    // Parses AUTO_CLEANUP = { ON | OFF } | CHANGE_RETENTION = n { DAYS | HOURS | MINUTES }
    private bool ParseChangeTrackingOption(out SingleChildNode2 option) {
        // The node's child is filled only for CHANGE_RETENTION. The AUTO_CLEANUP value is only
        // checked and consumed.
        option = new SingleChildNode2(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind()) {
            case TokenId.Auto_Cleanup:
                Advance();
                if (false == TryConsumeToken(TokenId.Equality)) return false;
                // OnOffTokenSet is indexed by the raw token id. A zero entry means the token after
                // "=" is neither ON nor OFF, so the option is rejected without consuming it.
                if (OnOffTokenSet[(int)LookAheadToken.Id] == 0) return false;
                Advance();
                break;
            case TokenId.Change_Retention:
                Advance();
                if (false == TryConsumeToken(TokenId.Equality)) return false;
                // The retention amount is read through ParseKeyword rather than an expression
                // parser, so only a single token is taken as the count.
                if (false == ParseKeyword(out var retention)) return false;
                option.Child = retention;
                // The unit keyword after the number must be a member of RetentionUnitTokenSet, and
                // is consumed but not stored.
                if (RetentionUnitTokenSet[(int)LookAheadToken.Id] == 0) return false;
                Advance();
                break;
            default:
                return false;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    // Parses name ( expr [COLLATE c], expr [COLLATE c] [, expr] )
    private bool ParseCharIndexFunction(out ChildFiveNode node) {
        // Assumes the lookahead is the function name, which is skipped without checking.
        node = new ChildFiveNode(LookAheadToken.TextRange);
        Advance();
        if (false == TryConsumeToken(TokenId.OpenParen)) return false;
        if (false == ParseOrExpression(out var firstArgument)) return false;
        node.First = firstArgument;
        // The optional COLLATE after the first argument is stored in Third, and the one after the
        // second argument in Fourth. A collation therefore stays tied to its argument even when
        // only one is present.
        if (GetLookAheadTokenKind() == TokenId.Collate) {
            Advance();
            if (false == ParseIdentifier2(out var firstCollation)) return false;
            node.Third = firstCollation;
        }
        // Exactly two leading arguments are required. The comma between them is mandatory, while
        // the third argument is optional and lands in Fifth.
        if (false == TryConsumeToken(TokenId.Comma)) return false;
        if (false == ParseOrExpression(out var secondArgument)) return false;
        node.Second = secondArgument;
        if (GetLookAheadTokenKind() == TokenId.Collate) {
            Advance();
            if (false == ParseIdentifier2(out var secondCollation)) return false;
            node.Fourth = secondCollation;
        }
        if (GetLookAheadTokenKind() == TokenId.Comma) {
            Advance();
            if (false == ParseOrExpression(out var thirdArgument)) return false;
            node.Fifth = thirdArgument;
        }
        if (false == TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Checkpoint arbiter
    /// </summary>
    private bool MatchCheckpointStatement(out CheckpointStatement statement) {
        // Assumes the lookahead is the CHECKPOINT keyword, which is skipped unchecked.
        statement = new CheckpointStatement(LookAheadToken.TextRange);
        Advance();
        // The optional duration is taken only when the next token is an integer literal. Any other
        // token ends the statement, so CHECKPOINT on its own succeeds with Content left unset.
        if (GetLookAheadTokenKind() == TokenId.IntegerLiteral) {
            if (false == ParseKeyword(out var duration)) return false;
            statement.Content = duration;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    // Parses CLOSE MASTER KEY | CLOSE { ALL | SYMMETRIC } ... | CLOSE [GLOBAL] cursor
    private bool ParseCloseStatement(out Parser.TSQL.Base.Ast.Statement statement) {
        // Stays null until one branch below builds a node. Every path that reaches the end has
        // assigned it, so the EndOffset write is never done on null.
        statement = null;
        Advance();
        // The branches are tested in order, so MASTER, ALL and SYMMETRIC are claimed by the key
        // forms before the cursor form can see them.
        var kind = GetLookAheadTokenKind();
        if (kind == TokenId.Master) {
            if (false == ParseCloseMasterKey(out var closeMasterKey)) return false;
            statement = closeMasterKey;
        } else if (kind == TokenId.All || kind == TokenId.Symmetric) {
            if (false == ParseCloseSymmetricKey(out var closeSymmetricKey)) return false;
            statement = closeSymmetricKey;
        } else if (CloseCursorStartTokenSet[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier()) {
            if (false == ParseCloseCursor(out var closeCursor)) return false;
            statement = closeCursor;
        } else {
            return false;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    // Parses [GLOBAL] cursor_name | @cursor_variable
    private bool ParseCloseCursor(out FlaggedStatement2 statement) {
        statement = new FlaggedStatement2(LookAheadToken.TextRange);
        // GLOBAL is optional. When present, it only sets the statement's enabled flag before the
        // cursor name is read.
        if (GetLookAheadTokenKind() == TokenId.Global) {
            Advance();
            statement.SetEnabled(true);
        }
        if (AheadIsIdentifier()) {
            if (false == ParseIdentifier2(out var cursorName)) return false;
            statement.Body = cursorName;
        } else {
            switch (GetLookAheadTokenKind()) {
                // A local variable is built through ParseTextKeyword. A temp variable token is
                // consumed directly and wrapped as a SimpleName over the consumed token's text and
                // range.
                case TokenId.LocalVar:
                    if (false == ParseTextKeyword(out var cursorVariable)) return false;
                    statement.Body = cursorVariable;
                    break;
                case TokenId.TempVar:
                    Advance();
                    statement.Body = new SimpleName(TokenText, Token.TextRange);
                    break;
                default:
                    return false;
            }
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    // Parses MASTER KEY
    private bool ParseCloseMasterKey(out SimpleStatement statement) {
        // Assumes the lookahead is MASTER, which is skipped unchecked. After that, only KEY is
        // required, so CLOSE MASTER KEY ends here.
        statement = new SimpleStatement(LookAheadToken.TextRange);
        Advance();
        if (false == TryConsumeToken(TokenId.Key)) return false;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    // Parses CLUSTERED INDEX (...) | CLUSTERED COLUMNSTORE INDEX [ORDER (...)] | HEAP
    private bool ParseTableClusteringOption(out ClusteringOptionsNode option) {
        // The clustering type can be set twice. COLUMNSTORE INDEX first sets ColumnstoreIndex, and
        // a following ORDER replaces it with ColumnsIndexOrder, so the final value shows whether
        // an ORDER list was present.
        option = new ClusteringOptionsNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind()) {
            case TokenId.Clustered:
                Advance();
                switch (GetLookAheadTokenKind()) {
                    case TokenId.Index:
                        Advance();
                        option.SetClusteringType(ClusteringTableOptionType.ClusteredIndex);
                        // CLUSTERED INDEX requires a parenthesised list of at least one sort key,
                        // gathered into Options.
                        if (false == TryConsumeToken(TokenId.OpenParen)) return false;
                        if (false == ParseSortKey(out var firstKey)) return false;
                        option.Options.Add(firstKey);
                        while (GetLookAheadTokenKind() == TokenId.Comma) {
                            Advance();
                            if (false == ParseSortKey(out var nextKey)) return false;
                            option.Options.Add(nextKey);
                        }
                        if (false == TryConsumeToken(TokenId.CloseParen)) return false;
                        break;
                    case TokenId.Columnstore:
                        Advance();
                        if (false == TryConsumeToken(TokenId.Index)) return false;
                        option.SetClusteringType(ClusteringTableOptionType.ColumnstoreIndex);
                        if (GetLookAheadTokenKind() == TokenId.Order) {
                            Advance();
                            option.SetClusteringType(ClusteringTableOptionType.ColumnsIndexOrder);
                            if (false == TryConsumeToken(TokenId.OpenParen)) return false;
                            // The ORDER list of a columnstore index holds plain identifiers rather
                            // than sort keys, so ASC or DESC after a column makes the closing
                            // parenthesis check fail.
                            if (false == ParseIdentifier2(out var firstColumn)) return false;
                            option.Columns.Add(firstColumn);
                            while (GetLookAheadTokenKind() == TokenId.Comma) {
                                Advance();
                                if (false == ParseIdentifier2(out var nextColumn)) return false;
                                option.Columns.Add(nextColumn);
                            }
                            if (false == TryConsumeToken(TokenId.CloseParen)) return false;
                        }
                        break;
                    default:
                        // CLUSTERED followed by anything but INDEX or COLUMNSTORE is rejected
                        // after CLUSTERED has been consumed.
                        return false;
                }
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

    // Parses [CONSTRAINT name] { PRIMARY KEY | UNIQUE } ... | FOREIGN KEY ... | CHECK ... | DEFAULT ...
    private bool ParseTableConstraint(out ColumnConstraint3 constraint) {
        // The optional CONSTRAINT name is read first and stored in Expression. The constraint kind
        // is then picked from the next token: PRIMARY KEY or UNIQUE, FOREIGN KEY or REFERENCES,
        // CHECK, or DEFAULT.
        constraint = new ColumnConstraint3(LookAheadToken.TextRange);
        if (GetLookAheadTokenKind() == TokenId.Constraint) {
            Advance();
            if (false == ParseMultiPartIdentifier(out var constraintName)) return false;
            constraint.Expression = constraintName;
        }
        var kind = GetLookAheadTokenKind();
        if (kind == TokenId.Primary || kind == TokenId.Unique) {
            switch (kind) {
                case TokenId.Primary:
                    Advance();
                    // PRIMARY must be followed by KEY, while UNIQUE stands alone. For example,
                    // PRIMARY alone fails and UNIQUE (a) succeeds.
                    if (false == TryConsumeToken(TokenId.Key)) return false;
                    constraint.SetConstraintType(ColumnConstraintType.PrimaryKey);
                    break;
                case TokenId.Unique:
                    Advance();
                    constraint.SetConstraintType(ColumnConstraintType.UniqueKey);
                    break;
                default:
                    return false;
            }
            kind = GetLookAheadTokenKind();
            // CLUSTERED or NONCLUSTERED is optional. When neither appears, the clustered type is
            // left as the node's default.
            if (kind == TokenId.Clustered) {
                Advance();
                constraint.SetKeyClusteredType(KeyClusteredType.Clustered);
            } else if (kind == TokenId.Nonclustered) {
                Advance();
                constraint.SetKeyClusteredType(KeyClusteredType.NonClustered);
            }
            // The HASH keyword only sets a flag here. Its bucket count, if any, is read from the
            // WITH clause below.
            if (GetLookAheadTokenKind() == TokenId.Hash) {
                Advance();
                constraint.SetKeyFlag(true);
            }
            // The column list is optional for key constraints. When present, each entry is a sort
            // key, so a list such as (id DESC, code) keeps its ordering directions.
            if (GetLookAheadTokenKind() == TokenId.OpenParen) {
                Advance();
                if (false == ParseSortKey(out var firstColumn)) return false;
                constraint.ColumnEntries.Add(firstColumn);
                while (GetLookAheadTokenKind() == TokenId.Comma) {
                    Advance();
                    if (false == ParseSortKey(out var nextColumn)) return false;
                    constraint.ColumnEntries.Add(nextColumn);
                }
                if (false == TryConsumeToken(TokenId.CloseParen)) return false;
            }
            // WITH takes one of two shapes. A parenthesised group holds either BUCKET_COUNT = n or
            // a comma-separated list of index options, while bare FILLFACTOR = n needs no
            // parentheses. Any other token after WITH fails the constraint.
            if (GetLookAheadTokenKind() == TokenId.With) {
                Advance();
                kind = GetLookAheadTokenKind();
                if (kind == TokenId.OpenParen) {
                    Advance();
                    if (GetLookAheadTokenKind() == TokenId.Bucket_Count) {
                        Advance();
                        if (false == TryConsumeToken(TokenId.Equality)) return false;
                        if (false == ParseKeyword(out var bucketCount)) return false;
                        constraint.ForeignKey = bucketCount;
                    } else if (IndexOptionStartTokenSet[(int)LookAheadToken.Id] != 0) {
                        if (false == ParseIndexDefinition(out var firstIndexOption)) return false;
                        constraint.ConstraintColumns.Add(firstIndexOption);
                        while (GetLookAheadTokenKind() == TokenId.Comma) {
                            Advance();
                            if (false == ParseIndexDefinition(out var nextIndexOption)) return false;
                            constraint.ConstraintColumns.Add(nextIndexOption);
                        }
                    } else {
                        return false;
                    }
                    if (false == TryConsumeToken(TokenId.CloseParen)) return false;
                } else if (kind == TokenId.Fillfactor) {
                    Advance();
                    if (false == TryConsumeToken(TokenId.Equality)) return false;
                    if (false == ParseKeyword(out var fillFactor)) return false;
                    constraint.IndexName = fillFactor;
                } else {
                    return false;
                }
            }
            // ON name sets FileGroup. If "(" follows, the name is taken as a partition scheme: it
            // moves to DefaultValue, FileGroup is cleared, and the parenthesised identifier goes
            // to PartitionScheme. ON ps(col) thus leaves FileGroup null.
            if (GetLookAheadTokenKind() == TokenId.On) {
                Advance();
                if (false == ParseIdentifier2(out var fileGroup)) return false;
                constraint.FileGroup = fileGroup;
                if (GetLookAheadTokenKind() == TokenId.OpenParen) {
                    Advance();
                    constraint.DefaultValue = constraint.FileGroup;
                    constraint.FileGroup = null;
                    if (false == ParseIdentifier2(out var partitionColumn)) return false;
                    constraint.PartitionScheme = partitionColumn;
                    if (false == TryConsumeToken(TokenId.CloseParen)) return false;
                }
            }
        } else if (kind == TokenId.Foreign || kind == TokenId.References) {
            // Both FOREIGN KEY and a bare REFERENCES are handed to the foreign key parser, whose
            // node is stored in CheckExpression before the type is set.
            if (false == ParseForeignKeyConstraint(out var foreignKey)) return false;
            constraint.CheckExpression = foreignKey;
            constraint.SetConstraintType(ColumnConstraintType.ForeignKey);
        } else {
            // CHECK and DEFAULT are left for their own parsers to consume, so the keyword is not
            // advanced past here.
            switch (kind) {
                case TokenId.Check:
                    if (false == ParseCheckConstraint(out var check)) return false;
                    constraint.ConstraintName = check;
                    constraint.SetConstraintType(ColumnConstraintType.Check);
                    break;
                case TokenId.Default:
                    if (false == ParseDefaultConstraint(out var defaultConstraint)) return false;
                    constraint.Reference = defaultConstraint;
                    constraint.SetConstraintType(ColumnConstraintType.Default);
                    break;
                default:
                    return false;
            }
        }
        constraint.EndOffset = Token.EndOffset;
        return true;
    }

    // Parses a single-line or multi-line comment
    private bool ParseComment(out CommentStatement2 comment) {
        // The first node exists only so the out parameter is set when the lookahead is not a
        // comment.
        comment = new CommentStatement2(LookAheadToken.TextRange);
        var start = LookAheadToken.StartOffset;
        switch (GetLookAheadTokenKind()) {
            case TokenId.MultiLineComment:
            case TokenId.SingleLineComment:
                Advance();
                // The node is rebuilt from the saved start to the end of the consumed comment
                // token. The range then spans the whole comment text, not only the lookahead's
                // original range.
                comment = new CommentStatement2(new TextRange(start, Token.EndOffset));
                break;
            default:
                return false;
        }
        comment.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Builds the script node, stores it in CompilationUnit, and loops until the input ends. Each
    /// pass either parses one statement or skips one token into the pending error span.
    /// </summary>
    public override bool MatchCompilationUnit(out BaseCompilationUnit unit) {
        CompilationUnit = unit = new Parser.TSQL.SqlServer.Ast.CompilationUnit(LookAheadToken.TextRange);
        Parser.TSQL.Base.Ast.Statement statement = null;
        // Minus one in both marks means no error span is open. SkipUnrecognizedToken and
        // FlushErrors share these by reference to grow and then emit one span for a run of bad
        // tokens.
        var errorStart = -1;
        var errorEnd = -1;
        while (!IsAtEnd) {
            // A statement is attempted only when the lookahead can start one, or when a semicolon
            // is ahead and HasNoTrailingStatement agrees. Otherwise the token is skipped at once,
            // so the loop always makes progress.
            if (StatementStartTokenSet[(int)LookAheadToken.Id] != 0 || AheadIsTokenSequence(TokenId.Semicolon) && HasNoTrailingStatement()) {
                if (ParseStatement(out statement)) {
                    // Errors collected before this statement are flushed ahead of adding it, which
                    // keeps error spans and statements in source order.
                    FlushErrors(unit, ref errorStart, ref errorEnd);
                    if (statement != null) {
                        unit.AddStatement(statement);
                    }
                } else {
                    if (statement != null) {
                        // A statement that failed partway still reports its range. The error span
                        // is stretched to its end, so the consumed tokens are covered before the
                        // next token is skipped.
                        errorEnd = statement.TextRange.EndOffset;
                    }
                    SkipUnrecognizedToken(ref errorStart, ref errorEnd);
                }
            } else {
                SkipUnrecognizedToken(ref errorStart, ref errorEnd);
            }
        }
        // Emits any error span still open when the input ends, such as junk tokens after the last
        // statement.
        FlushErrors(unit, ref errorStart, ref errorEnd);
        // The end offset is set only when the last consumed token is not the null token, so a
        // script in which nothing was consumed keeps its initial range.
        if (Token.Id != Parser.Base.Token.NullValue.Id) {
            unit.EndOffset = Token.EndOffset;
        }
        return true;
    }

    // Parses ( expr [, ...n] ) | expr
    private bool ParseColumnReference(out ColumnReference reference) {
        reference = new ColumnReference(LookAheadToken.TextRange);
        // A leading "(" starts a list of one or more expressions. For example, (a, b + 1) adds two
        // entries to Expressions.
        if (GetLookAheadTokenKind() == TokenId.OpenParen) {
            Advance();
            if (false == ParseOrExpression(out var firstExpression)) return false;
            reference.Expressions.Add(firstExpression);
            while (GetLookAheadTokenKind() == TokenId.Comma) {
                Advance();
                if (false == ParseOrExpression(out var nextExpression)) return false;
                reference.Expressions.Add(nextExpression);
            }
            if (false == TryConsumeToken(TokenId.CloseParen)) return false;
        } else if (false == AheadIsTokenSequence(TokenId.OpenParen)) {
            // The bare form parses a single expression into a one-element Expressions list.
            if (false == ParseOrExpression(out var expression)) return false;
            reference.Expressions.Add(expression);
        } else {
            return false;
        }
        reference.EndOffset = Token.EndOffset;
        return true;
    }

    // Parses option [, ...n] [ BY expr [, ...n] ]
    private bool ParseQueryOptionBlock(out StatementBlock7 block) {
        block = new StatementBlock7(LookAheadToken.TextRange);
        // The block's leading keyword is skipped unchecked, so the caller must already have
        // matched it.
        Advance();
        if (false == ParseQueryOptions(out var firstOption)) return false;
        block.Statements.Add(firstOption);
        while (GetLookAheadTokenKind() == TokenId.Comma) {
            Advance();
            if (false == ParseQueryOptions(out var nextOption)) return false;
            block.Statements.Add(nextOption);
        }
        // The optional BY tail is a comma-separated expression list kept in Trailers, separate
        // from the options in Statements.
        if (GetLookAheadTokenKind() == TokenId.By) {
            Advance();
            if (false == ParseOrExpression(out var firstTrailer)) return false;
            block.Trailers.Add(firstTrailer);
            while (GetLookAheadTokenKind() == TokenId.Comma) {
                Advance();
                if (false == ParseOrExpression(out var nextTrailer)) return false;
                block.Trailers.Add(nextTrailer);
            }
        }
        block.EndOffset = Token.EndOffset;
        return true;
    }

    // Parses term { + | - | & } term ...
    private bool ParseAdditiveExpression(out SqlExpression expression) {
        expression = null;
        // The start of the first operand is saved so that every binary node built in the loop
        // spans from the leftmost operand to the current end.
        var start = LookAheadToken.StartOffset;
        if (false == ParseMultiplicativeExpression(out var left)) return false;
        expression = left;
        // Operators fold to the left. For a - b + c, the first pass builds (a - b) and the second
        // builds ((a - b) + c) with that node as Left. Bitwise AND shares this precedence level
        // with plus and minus.
        while (AdditiveOperatorTokenSet[(int)LookAheadToken.Id] != 0) {
            OperatorType operatorType;
            switch (GetLookAheadTokenKind()) {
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
                // Unreachable while AdditiveOperatorTokenSet holds only the three ids handled
                // above. A fourth member would make the expression fail here.
                default:
                    return false;
            }
            // The right operand is parsed at multiplicative level, which is what binds * and /
            // tighter. For example, a + b * c keeps b * c as the Right child.
            if (false == ParseMultiplicativeExpression(out var right)) return false;
            var binary = new BinaryExpression2(new TextRange(start, Token.EndOffset));
            binary.SetOperatorType(operatorType);
            binary.Left = expression;
            binary.Right = right;
            expression = binary;
        }
        expression.EndOffset = Token.EndOffset;
        return true;
    }

    // Parses NULL, literals, variables, DEFAULT, date functions, ( expr ) or an identifier
    private bool ParsePrimaryExpression(out SqlExpression expression) {
        expression = null;
        var start = LookAheadToken.StartOffset;
        var kind = GetLookAheadTokenKind();
        // NULL becomes a typed node with no children, ranged over the NULL token alone.
        if (kind == TokenId.Null) {
            Advance();
            expression = new EmptyTypedNode(Token.TextRange);
        } else if (SignedOperandStartTokenSet[(int)LookAheadToken.Id] != 0) {
            if (false == ParseSignedOperand(out var signedOperand)) return false;
            expression = signedOperand;
        } else if (kind == TokenId.LocalVar) {
            if (false == ParseTextKeyword(out var variable)) return false;
            expression = variable;
        } else if (kind == TokenId.StringLiteral) {
            if (false == ParseStringLiteral(out QuotedStringLiteral stringLiteral)) return false;
            expression = stringLiteral;
            // A string literal may carry a COLLATE clause, and the collation name is stored in the
            // literal's Inner.
            if (GetLookAheadTokenKind() == TokenId.Collate) {
                Advance();
                if (false == ParseIdentifier2(out var collation)) return false;
                expression.Inner = collation;
            }
        } else if (kind == TokenId.False || kind == TokenId.True) {
            if (false == ParseBooleanLiteral(out var booleanLiteral)) return false;
            expression = booleanLiteral;
        } else if (kind == TokenId.OpenBrace) {
            if (false == ParseOdbcLiteral(out var odbcLiteral)) return false;
            expression = odbcLiteral;
        } else if (kind == TokenId.Default) {
            if (false == ParseDefaultKeyword(out var defaultKeyword)) return false;
            expression = defaultKeyword;
        } else if (DateTimeFunctionTokenSet[(int)LookAheadToken.Id] != 0) {
            if (false == ParseDateTimeFunction(out var dateTimeFunction)) return false;
            expression = dateTimeFunction;
        } else if (kind == TokenId.OpenParen) {
            // A parenthesised expression is parsed from the additive level and wrapped in a
            // DelegatingExpression whose range includes both parentheses. For example, (1 + 2)
            // spans five tokens.
            Advance();
            if (false == ParseAdditiveExpression(out var inner)) return false;
            expression = inner;
            if (false == TryConsumeToken(TokenId.CloseParen)) return false;
            var wrapped = new DelegatingExpression(new TextRange(start, Token.EndOffset));
            wrapped.Inner6 = expression;
            expression = wrapped;
        } else if (AheadIsIdentifier()) {
            if (false == ParseIdentifier2(out var name)) return false;
            expression = name;
        } else {
            return false;
        }
        expression.EndOffset = Token.EndOffset;
        return true;
    }

    // Parses GETDATE, CURRENT_TIMEZONE, GETUTCDATE, SYSDATETIME, SYSDATETIMEOFFSET, SYSUTCDATETIME
    private bool ParseDateTimeFunction(out WrappedExpressionNode function) {
        // Only the six function keywords in the switch are accepted. A function's argument
        // parentheses are not read here.
        function = new WrappedExpressionNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind()) {
            case TokenId.Getdate:
            case TokenId.Current_Timezone:
            case TokenId.Getutcdate:
            case TokenId.Sysdatetime:
            case TokenId.Sysdatetimeoffset:
            case TokenId.Sysutcdatetime:
                Advance();
                // The name node is built by SimpleName.ReadIdentifier from the parser's state
                // after the keyword has been consumed.
                function.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            default:
                return false;
        }
        function.EndOffset = Token.EndOffset;
        return true;
    }
}
