/*
 * Reads a token stream of a T-SQL dialect and builds syntax-tree nodes for bulk-load options,
 * typed pairs, retention options, key references, clustering and constraint clauses, comments,
 * grouping lists and value expressions, plus the top-level loop over a whole script. Every rule
 * follows the same contract: it builds its node from the lookahead token's span, consumes tokens
 * with Advance or TryConsumeToken, fills child properties, and on success stretches the node to
 * the end of the last consumed token. A false return leaves the out node partly filled and does
 * not rewind, so recovery is the caller's choice. MatchCompilationUnit hands statement starts to
 * ParseStatement and skips everything else. Expressions descend from ParseArithmeticExpression
 * through ParseMultiplicativeExpression to ParseOperand and ParseNiladicFunction.
 */
using System;
using System.Collections.Immutable;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Reflection.Emit;
using Parser;
using Parser.Base;

using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Sybase.Ast;

/// <summary>
/// Sybase T-SQL parser implementation.
/// Contains grammar rules for bulk insert options, key statements, table constraints,
/// clustering options, expressions and the compilation unit.
/// </summary>
internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    #region BULK INSERT Support

    /// <summary>
    /// Parse BULK INSERT option specification.
    /// </summary>
    private bool ParseBulkInsertOption(out BulkInsertStatement option)
    {
        // The node's start is taken from the lookahead token before anything is consumed. The
        // switch then picks the option by its keyword, and EndOffset is set only after the whole
        // option, including any "= value" or parenthesized list, has been read.
        option = new BulkInsertStatement(LookAheadToken.TextRange);
        TokenId matchedTokenID = GetLookAheadTokenKind();
        switch (matchedTokenID)
        {
            // Numeric-style options such as BATCHSIZE, FIRSTROW, KILOBYTES_PER_BATCH, LASTROW,
            // MAXERRORS and ROWS_PER_BATCH take "= expression" read by ParseBooleanExpression, so
            // any expression is accepted, not only an integer literal. For example "BATCHSIZE =
            // 1000" gives option type BatchSize with the literal 1000 stored in a value property.
            case TokenId.Batchsize:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.BatchSize);
                    // A missing "=" fails the whole option, and the keyword already consumed by
                    // Advance is not given back.
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    SqlExpression value;
                    if (!ParseBooleanExpression(out value))
                    {
                        return false;
                    }
                    // The option type set above is what identifies the option; each case writes
                    // its value into the one property it assigns here, and code reading the node
                    // must look in that same property for that option type.
                    option.TableName = value;
                }
                break;
            // Flag options (CHECK_CONSTRAINTS, FIRE_TRIGGERS, KEEPIDENTITY, KEEPNULLS, TABLOCK)
            // are the keyword alone; the option type is the only data recorded and nothing after
            // the keyword is read.
            case TokenId.Check_Constraints:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.CheckConstraints);
                }
                break;
            // String-valued options require "=" followed by a quoted string literal; an unquoted
            // name or a number after "=" makes ParseStringLiteral fail, and the option fails with
            // it.
            case TokenId.Codepage:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.CodePage);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral value;
                    if (!ParseStringLiteral(out value))
                    {
                        return false;
                    }
                    option.FirstRow = value;
                }
                break;
            case TokenId.Datafiletype:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.DataFileType);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral value;
                    if (!ParseStringLiteral(out value))
                    {
                        return false;
                    }
                    option.LastRow = value;
                }
                break;
            case TokenId.Data_Source:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.DataSource);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral value;
                    if (!ParseStringLiteral(out value))
                    {
                        return false;
                    }
                    option.BatchSize = value;
                }
                break;
            case TokenId.Errorfile:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.ErrorFile);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral value;
                    if (!ParseStringLiteral(out value))
                    {
                        return false;
                    }
                    option.KeepNulls = value;
                }
                break;
            case TokenId.Errorfile_Data_Source:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.ErrorFileDataSource);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral value;
                    if (!ParseStringLiteral(out value))
                    {
                        return false;
                    }
                    option.MaxErrors = value;
                }
                break;
            case TokenId.Firstrow:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.FirstRow);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    SqlExpression value;
                    if (!ParseBooleanExpression(out value))
                    {
                        return false;
                    }
                    option.DataFile = value;
                }
                break;
            case TokenId.Fire_Triggers:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.FireTriggers);
                }
                break;
            case TokenId.Formatfile_Data_Source:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.FormatFileDataSource);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral value;
                    if (!ParseStringLiteral(out value))
                    {
                        return false;
                    }
                    option.BatchSize = value;
                }
                break;
            case TokenId.Keepidentity:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.KeepIdentity);
                }
                break;
            case TokenId.Keepnulls:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.KeepNulls);
                }
                break;
            case TokenId.Kilobytes_Per_Batch:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.KilobytesPerBatch);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    SqlExpression value;
                    if (!ParseBooleanExpression(out value))
                    {
                        return false;
                    }
                    option.FormatFile = value;
                }
                break;
            case TokenId.Lastrow:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.LastRow);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    SqlExpression value;
                    if (!ParseBooleanExpression(out value))
                    {
                        return false;
                    }
                    option.FieldTerminator = value;
                }
                break;
            case TokenId.Maxerrors:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.MaxErrors);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    SqlExpression value;
                    if (!ParseBooleanExpression(out value))
                    {
                        return false;
                    }
                    option.RowTerminator = value;
                }
                break;
            // ORDER takes a parenthesized, comma-separated list of one or more sort keys. For
            // example "ORDER (a ASC, b)" adds two ConstraintEntry items to Options; an empty "()"
            // fails because the first ParseSortKey is required.
            case TokenId.Order:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.Order);
                    if (!TryConsumeToken(TokenId.OpenParen))
                    {
                        return false;
                    }
                    ConstraintEntry firstKey;
                    if (!ParseSortKey(out firstKey))
                    {
                        return false;
                    }
                    option.Options.Add(firstKey);
                    // The loop continues only while a comma follows, so a trailing comma before
                    // ")" makes the next ParseSortKey call fail.
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        ConstraintEntry nextKey;
                        if (!ParseSortKey(out nextKey))
                        {
                            return false;
                        }
                        option.Options.Add(nextKey);
                    }
                    // The closing parenthesis is mandatory; a list that runs into another token
                    // fails here with all keys already added to Options.
                    if (!TryConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                }
                break;
            case TokenId.Rows_Per_Batch:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.RowsPerBatch);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    SqlExpression value;
                    if (!ParseBooleanExpression(out value))
                    {
                        return false;
                    }
                    option.CodePage = value;
                }
                break;
            case TokenId.Tablock:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.Tablock);
                }
                break;
            case TokenId.Format:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.Format);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral value;
                    if (!ParseStringLiteral(out value))
                    {
                        return false;
                    }
                    option.FireTriggers = value;
                }
                break;
            case TokenId.Fieldquote:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.FieldQuote);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral value;
                    if (!ParseStringLiteral(out value))
                    {
                        return false;
                    }
                    option.KeepIdentity = value;
                }
                break;
            case TokenId.Formatfile:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.FormatFile);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral value;
                    if (!ParseStringLiteral(out value))
                    {
                        return false;
                    }
                    option.TableLock = value;
                }
                break;
            case TokenId.Fieldterminator:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.FieldTerminator);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral value;
                    if (!ParseStringLiteral(out value))
                    {
                        return false;
                    }
                    option.CheckConstraints = value;
                }
                break;
            case TokenId.Rowterminator:
                {
                    Advance();
                    option.SetOptionType(BulkInsertOptionType.RowTerminator);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    QuotedStringLiteral value;
                    if (!ParseStringLiteral(out value))
                    {
                        return false;
                    }
                    option.OrderHint = value;
                }
                break;
            // Any other token is not a bulk-insert option, and false is returned before anything
            // is consumed, so the caller can still try other rules at the same position.
            default:
                return false;
        }
        // Token is the last consumed token, so the span ends at the value or the closing
        // parenthesis of the ORDER list.
        option.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region Typed Option Support

    /// <summary>
    /// Parse "( expression AS data-type )".
    /// </summary>
    private bool ParseCastExpression(out TypedPairNode option)
    {
        // The span starts at the leading keyword, which Advance consumes without checking its
        // kind; the caller must already have matched it.
        option = new TypedPairNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        SqlExpression key;
        // The key may be any expression, and "AS" separates it from a data type read by
        // TryParseDataType. For example "(x AS INT)" gives Key = x and Value = the INT type
        // specification.
        if (!ParseBooleanExpression(out key))
        {
            return false;
        }
        option.Key = key;
        if (!TryConsumeToken(TokenId.As))
        {
            return false;
        }
        DataTypeSpec dataType;
        if (!TryParseDataType(out dataType))
        {
            return false;
        }
        option.Value = dataType;
        // The closing parenthesis must follow the data type directly; anything left over after the
        // type fails the option.
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region Database Options

    /// <summary>
    /// Parse AUTO_CLEANUP or CHANGE_RETENTION option.
    /// </summary>
    private bool ParseRetentionOption(out SingleChildNode2 option)
    {
        // One call handles exactly one of the two options; a caller reading several options must
        // call repeatedly.
        option = new SingleChildNode2(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Auto_Cleanup:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    // AutoCleanupValueSet is a lookup table indexed by token id, where a nonzero
                    // entry marks an accepted value token. The value token is consumed but no
                    // child node is attached, so only the span covers it.
                    if (AutoCleanupValueSet[(int)LookAheadToken.Id] != 0)
                    {
                        Advance();
                    }
                    else
                    {
                        return false;
                    }
                }
                break;
            case TokenId.Change_Retention:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    // CHANGE_RETENTION needs a numeric literal and then a unit token from
                    // RetentionUnitSet. For example "CHANGE_RETENTION = 2" followed by a unit
                    // stores 2 as Child and consumes the unit; a missing unit fails after the
                    // number is already attached.
                    NumericLiteral period;
                    if (!ParseTokenValue(out period))
                    {
                        return false;
                    }
                    option.Child = period;
                    // RetentionUnitSet is a token-id lookup table like AutoCleanupValueSet; the
                    // unit token is consumed but kept only through the span.
                    if (RetentionUnitSet[(int)LookAheadToken.Id] != 0)
                    {
                        Advance();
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
        // Both branches end on a consumed value token, so the span ends there; the default case
        // returns before any token is consumed.
        option.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region Function Argument Support

    /// <summary>
    /// Parse "( expression [COLLATE name] , expression [COLLATE name] [, expression] )".
    /// </summary>
    private bool ParseCharIndexFunction(out ChildFiveNode node)
    {
        // Advance consumes the function keyword before the parentheses without checking it; the
        // caller has already matched it.
        node = new ChildFiveNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        SqlExpression first;
        if (!ParseBooleanExpression(out first))
        {
            return false;
        }
        // Slots are filled by position: First and Second hold the two required expressions, Third
        // and Fourth their optional collations, and Fifth the optional third argument.
        node.First = first;
        SqlExpression second;
        // A COLLATE for the first argument must come before the comma. For example "(a COLLATE c1,
        // b)" sets First = a, Third = c1 and Second = b, and leaves Fourth and Fifth null.
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();
            SimpleName firstCollation;
            if (!ParseIdentifier2(out firstCollation))
            {
                return false;
            }
            node.Third = firstCollation;
        }
        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }
        if (!ParseBooleanExpression(out second))
        {
            return false;
        }
        node.Second = second;
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();
            SimpleName secondCollation;
            if (!ParseIdentifier2(out secondCollation))
            {
                return false;
            }
            node.Fourth = secondCollation;
        }
        // Only one extra argument is accepted; a fourth comma-separated expression makes the
        // closing-parenthesis check fail.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            SqlExpression third;
            if (!ParseBooleanExpression(out third))
            {
                return false;
            }
            node.Fifth = third;
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse a keyword optionally followed by an integer literal.
    /// </summary>
    private bool ParseCheckpointStatement(out CheckpointStatement statement)
    {
        // The keyword is consumed unconditionally and the integer is optional: the keyword
        // followed by 30 sets Content to 30, while the bare keyword succeeds with Content left
        // null.
        statement = new CheckpointStatement(LookAheadToken.TextRange);
        Advance();
        // Only an IntegerLiteral token triggers the value; any other token is left for the caller
        // and the rule still succeeds.
        if (GetLookAheadTokenKind() == TokenId.IntegerLiteral)
        {
            NumericLiteral value;
            if (!ParseTokenValue(out value))
            {
                return false;
            }
            statement.Content = value;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region Key Statement Support

    /// <summary>
    /// Parse a key statement: MASTER KEY, ALL / SYMMETRIC keys, or a named key.
    /// </summary>
    private bool ParseCloseStatement(out Parser.TSQL.Base.Ast.Statement statement)
    {
        // statement stays null on every failure path, and each branch returns false before
        // EndOffset would be touched.
        statement = null;
        // Consumes the leading keyword that brought the caller here, then dispatches on the token
        // after it.
        Advance();
        // MASTER is checked first and handed unconsumed to ParseCloseMasterKey, which expects
        // MASTER followed by KEY.
        if (GetLookAheadTokenKind() == TokenId.Master)
        {
            SimpleStatement masterKey;
            if (!ParseCloseMasterKey(out masterKey))
            {
                return false;
            }
            statement = masterKey;
        }
        else
        {
            TokenId kind = GetLookAheadTokenKind();
            // ALL and SYMMETRIC are both left unconsumed for ParseSymmetricKeyStatement, so that
            // rule sees the word that selected it.
            if (kind == TokenId.All || kind == TokenId.Symmetric)
            {
                ChildStatement3 symmetricKey;
                if (!ParseSymmetricKeyStatement(out symmetricKey))
                {
                    return false;
                }
                statement = symmetricKey;
            }
            else if (KeyNameFirstSet[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
            {
                FlaggedStatement2 namedKey;
                if (!ParseCloseCursor(out namedKey))
                {
                    return false;
                }
                statement = namedKey;
            }
            else
            {
                return false;
            }
        }
        // Every branch that reaches this point has assigned a non-null statement, so the offset
        // update cannot dereference null.
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse [GLOBAL] followed by an identifier, a local variable or a temporary variable.
    /// </summary>
    private bool ParseCloseCursor(out FlaggedStatement2 reference)
    {
        reference = new FlaggedStatement2(LookAheadToken.TextRange);
        // GLOBAL is an optional prefix recorded only as the enabled flag; for example "GLOBAL k"
        // sets the flag and Body = k.
        if (GetLookAheadTokenKind() == TokenId.Global)
        {
            Advance();
            reference.SetEnabled(true);
        }
        // The identifier test runs before the variable cases, so a token that passes
        // AheadIsIdentifier is always read as a plain name.
        if (AheadIsIdentifier())
        {
            SimpleName name;
            if (!ParseIdentifier2(out name))
            {
                return false;
            }
            reference.Body = name;
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                    {
                        SimpleName variable;
                        // A local variable is read by ParseRawTokenText, which builds the name
                        // from the token's text.
                        if (!ParseRawTokenText(out variable))
                        {
                            return false;
                        }
                        reference.Body = variable;
                    }
                    break;
                case TokenId.TempVar:
                    {
                        // For a temporary variable the token is consumed first, so TokenText and
                        // Token.TextRange describe that variable token when the name is built.
                        Advance();
                        reference.Body = new SimpleName(TokenText, Token.TextRange);
                    }
                    break;
                // Any other token fails; if GLOBAL preceded it, GLOBAL has already been consumed
                // and is not restored.
                default:
                    return false;
            }
        }
        reference.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse MASTER KEY.
    /// </summary>
    private bool ParseCloseMasterKey(out SimpleStatement statement)
    {
        // Advance consumes MASTER, which ParseCloseStatement already matched; KEY must follow or the
        // rule fails.
        statement = new SimpleStatement(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Key))
        {
            return false;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region CREATE TABLE CLUSTERED Support

    /// <summary>
    /// Parse CLUSTERED INDEX (...), CLUSTERED COLUMNSTORE INDEX [ORDER (...)] or HEAP.
    /// </summary>
    private bool ParseClusteringOption(out ClusteringOptionsNode option)
    {
        // The node starts at CLUSTERED or HEAP; the clustering type is set inside the matching
        // case and nowhere else.
        option = new ClusteringOptionsNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Clustered:
                {
                    // After CLUSTERED only INDEX or COLUMNSTORE may follow; any other token fails
                    // with CLUSTERED already consumed.
                    Advance();
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Index:
                            {
                                Advance();
                                // CLUSTERED INDEX needs a non-empty parenthesized sort-key list;
                                // for example "(id DESC, name)" gives two entries in Options.
                                option.SetClusteringType(ClusteringTableOptionType.ClusteredIndex);
                                if (!TryConsumeToken(TokenId.OpenParen))
                                {
                                    return false;
                                }
                                ConstraintEntry firstKey;
                                if (!ParseSortKey(out firstKey))
                                {
                                    return false;
                                }
                                option.Options.Add(firstKey);
                                while (GetLookAheadTokenKind() == TokenId.Comma)
                                {
                                    Advance();
                                    ConstraintEntry nextKey;
                                    if (!ParseSortKey(out nextKey))
                                    {
                                        return false;
                                    }
                                    option.Options.Add(nextKey);
                                }
                                if (!TryConsumeToken(TokenId.CloseParen))
                                {
                                    return false;
                                }
                            }
                            break;
                        case TokenId.Columnstore:
                            {
                                Advance();
                                if (!TryConsumeToken(TokenId.Index))
                                {
                                    return false;
                                }
                                // The type is first set to ColumnstoreIndex and overwritten with
                                // ColumnsIndexOrder only when ORDER follows, so the final type
                                // shows whether Columns has entries.
                                option.SetClusteringType(ClusteringTableOptionType.ColumnstoreIndex);
                                if (GetLookAheadTokenKind() == TokenId.Order)
                                {
                                    Advance();
                                    option.SetClusteringType(ClusteringTableOptionType.ColumnsIndexOrder);
                                    if (!TryConsumeToken(TokenId.OpenParen))
                                    {
                                        return false;
                                    }
                                    // ORDER columns are plain identifiers with no sort direction,
                                    // collected in Columns rather than Options; at least one is
                                    // required.
                                    SimpleName firstColumn;
                                    if (!ParseIdentifier2(out firstColumn))
                                    {
                                        return false;
                                    }
                                    option.Columns.Add(firstColumn);
                                    while (GetLookAheadTokenKind() == TokenId.Comma)
                                    {
                                        Advance();
                                        SimpleName nextColumn;
                                        if (!ParseIdentifier2(out nextColumn))
                                        {
                                            return false;
                                        }
                                        option.Columns.Add(nextColumn);
                                    }
                                    if (!TryConsumeToken(TokenId.CloseParen))
                                    {
                                        return false;
                                    }
                                }
                            }
                            break;
                        default:
                            return false;
                    }
                }
                break;
            // HEAP is a single keyword with no arguments, and Options and Columns stay empty.
            case TokenId.Heap:
                {
                    Advance();
                    option.SetClusteringType(ClusteringTableOptionType.Heap);
                }
                break;
            default:
                return false;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region CREATE TABLE Constraints

    /// <summary>
    /// Parse a table-level or column-level constraint.
    /// </summary>
    private bool ParseTableConstraint(out ColumnDefinition2 constraint)
    {
        // The node starts at CONSTRAINT if present, otherwise at the first constraint keyword.
        constraint = new ColumnDefinition2(LookAheadToken.TextRange);
        // An optional CONSTRAINT name is read as a multipart name into Expression and applies to
        // every constraint kind below.
        if (GetLookAheadTokenKind() == TokenId.Constraint)
        {
            Advance();
            FullyQualifiedNameNode constraintName;
            if (!ParseMultipartName(out constraintName))
            {
                return false;
            }
            constraint.Expression = constraintName;
        }
        TokenId kind = GetLookAheadTokenKind();
        // Three families are recognised: PRIMARY KEY or UNIQUE with index details, FOREIGN KEY or
        // REFERENCES, and CHECK or DEFAULT. Any other token fails, possibly after a CONSTRAINT
        // name has been consumed.
        if (kind == TokenId.Primary || kind == TokenId.Unique)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Primary:
                    {
                        Advance();
                        // PRIMARY must be followed by KEY, while UNIQUE stands alone.
                        if (!TryConsumeToken(TokenId.Key))
                        {
                            return false;
                        }
                        constraint.SetConstraintType(ColumnConstraintType.PrimaryKey);
                    }
                    break;
                case TokenId.Unique:
                    {
                        Advance();
                        constraint.SetConstraintType(ColumnConstraintType.UniqueKey);
                    }
                    break;
                default:
                    return false;
            }
            kind = GetLookAheadTokenKind();
            // CLUSTERED or NONCLUSTERED is optional; when absent the clustered type stays at
            // whatever the node starts with.
            if (kind == TokenId.Clustered || kind == TokenId.Nonclustered)
            {
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Clustered:
                        {
                            Advance();
                            constraint.SetKeyClusteredType(KeyClusteredType.Clustered);
                        }
                        break;
                    case TokenId.Nonclustered:
                        {
                            Advance();
                            constraint.SetKeyClusteredType(KeyClusteredType.NonClustered);
                        }
                        break;
                    default:
                        return false;
                }
            }
            // A HASH keyword is recorded through SetPrimaryKey(true), for UNIQUE as well as for
            // PRIMARY KEY.
            if (GetLookAheadTokenKind() == TokenId.Hash)
            {
                Advance();
                constraint.SetPrimaryKey(true);
            }
            // The column list is optional, so a bare "PRIMARY KEY" after a column also parses; a
            // list such as "(a, b DESC)" fills Constraints with two sort keys.
            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();
                ConstraintEntry firstKey;
                if (!ParseSortKey(out firstKey))
                {
                    return false;
                }
                constraint.Constraints.Add(firstKey);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    ConstraintEntry nextKey;
                    if (!ParseSortKey(out nextKey))
                    {
                        return false;
                    }
                    constraint.Constraints.Add(nextKey);
                }
                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
            }
            // WITH takes either a parenthesized option list or a bare FILLFACTOR = n; any other
            // token after WITH fails.
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.OpenParen:
                        {
                            Advance();
                            // Inside the parentheses BUCKET_COUNT = n is read alone, so a comma
                            // after it fails at the closing-parenthesis check. For example "WITH
                            // (BUCKET_COUNT = 1024)" stores 1024 in RangeCheck.
                            if (GetLookAheadTokenKind() == TokenId.Bucket_Count)
                            {
                                Advance();
                                if (!TryConsumeToken(TokenId.Equality))
                                {
                                    return false;
                                }
                                NumericLiteral bucketCount;
                                if (!ParseTokenValue(out bucketCount))
                                {
                                    return false;
                                }
                                constraint.RangeCheck = bucketCount;
                            }
                            else if (IndexOptionFirstSet[(int)LookAheadToken.Id] != 0)
                            {
                                IndexDefinition firstOption;
                                if (!ParseIndexOption(out firstOption))
                                {
                                    return false;
                                }
                                constraint.Options.Add(firstOption);
                                while (GetLookAheadTokenKind() == TokenId.Comma)
                                {
                                    Advance();
                                    IndexDefinition nextOption;
                                    if (!ParseIndexOption(out nextOption))
                                    {
                                        return false;
                                    }
                                    constraint.Options.Add(nextOption);
                                }
                            }
                            else
                            {
                                return false;
                            }
                            if (!TryConsumeToken(TokenId.CloseParen))
                            {
                                return false;
                            }
                        }
                        break;
                    // The bare form, for example "WITH FILLFACTOR = 80", stores 80 in Check with
                    // no parentheses.
                    case TokenId.Fillfactor:
                        {
                            Advance();
                            if (!TryConsumeToken(TokenId.Equality))
                            {
                                return false;
                            }
                            NumericLiteral fillFactor;
                            if (!ParseTokenValue(out fillFactor))
                            {
                                return false;
                            }
                            constraint.Check = fillFactor;
                        }
                        break;
                    default:
                        return false;
                }
            }
            // ON names a storage target; "ON fg" leaves fg in ComputedExpression.
            if (GetLookAheadTokenKind() == TokenId.On)
            {
                Advance();
                SimpleName storage;
                if (!ParseIdentifier2(out storage))
                {
                    return false;
                }
                constraint.ComputedExpression = storage;
                // With parentheses, for example "ON ps (col)", the name first read moves to
                // DefaultValue, ComputedExpression is cleared and col goes to ComputedValue, so
                // which property holds the name shows whether a partition column was given.
                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                {
                    Advance();
                    constraint.DefaultValue = constraint.ComputedExpression;
                    constraint.ComputedExpression = null;
                    SimpleName partitionColumn;
                    if (!ParseIdentifier2(out partitionColumn))
                    {
                        return false;
                    }
                    constraint.ComputedValue = partitionColumn;
                    if (!TryConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                }
            }
        }
        else
        {
            kind = GetLookAheadTokenKind();
            // FOREIGN and REFERENCES are not consumed here; ParseForeignKeyReference receives the
            // starting keyword itself, and its result goes into Identity.
            if (kind == TokenId.Foreign || kind == TokenId.References)
            {
                ForeignKeyConstraint foreignKey;
                if (!ParseForeignKeyConstraint(out foreignKey))
                {
                    return false;
                }
                constraint.Identity = foreignKey;
                constraint.SetConstraintType(ColumnConstraintType.ForeignKey);
            }
            else
            {
                // CHECK and DEFAULT are likewise left for their own parsers to consume; the
                // results go into DataType and Reference respectively.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Check:
                        {
                            FlaggedChildNode check;
                            if (!ParseCheckConstraint(out check))
                            {
                                return false;
                            }
                            constraint.DataType = check;
                            constraint.SetConstraintType(ColumnConstraintType.Check);
                        }
                        break;
                    case TokenId.Default:
                        {
                            NotForReplicationClause defaultClause;
                            if (!ParseSetOptionStatement(out defaultClause))
                            {
                                return false;
                            }
                            constraint.Reference = defaultClause;
                            constraint.SetConstraintType(ColumnConstraintType.Default);
                        }
                        break;
                    default:
                        return false;
                }
            }
        }
        // All successful paths end here, so the span covers the optional name, the constraint body
        // and any WITH or ON clauses.
        constraint.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region Comment Support

    /// <summary>
    /// Parse a single-line or multi-line comment.
    /// </summary>
    private bool ParseCommentStatement(out CommentStatement2 comment)
    {
        comment = new CommentStatement2(LookAheadToken.TextRange);
        // The start offset is saved before Advance, because once the comment is consumed
        // LookAheadToken moves on to the next token.
        int startOffset = LookAheadToken.StartOffset;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.MultiLineComment:
            case TokenId.SingleLineComment:
                {
                    Advance();
                    // The node built before the switch is replaced by one spanning exactly the
                    // comment token; the first construction only remains on the failure path.
                    comment = new CommentStatement2(new TextRange(startOffset, Token.EndOffset));
                }
                break;
            default:
                return false;
        }
        comment.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region Compilation Unit

    /// <summary>
    /// Parse the compilation unit (SYBASE-specific version).
    /// Loops until end of input, skipping tokens that do not start a statement.
    /// </summary>
    public override bool MatchCompilationUnit(out BaseCompilationUnit unit)
    {
        AlterStatementParser3 parser = this;
        TextRange range = LookAheadToken.TextRange;
        // The same new unit object is stored on the parser's CompilationUnit and returned through
        // unit, before any statement is parsed.
        parser.CompilationUnit = unit = new Parser.TSQL.Sybase.Ast.CompilationUnit(range);
        Parser.TSQL.Base.Ast.Statement statement = null;
        // errorIndex and errorOffset start at -1 and are passed by ref to SkipUnrecognizedToken
        // and FlushErrors, so state from one skip survives into later iterations until FlushErrors
        // receives it.
        int errorIndex = -1;
        int errorOffset = -1;
        // Each iteration must consume at least one token, through ParseStatement or
        // SkipUnrecognizedToken, for the loop to reach the end of input.
        while (!IsAtEnd)
        {
            // A statement is attempted when the lookahead token is in the StatementFirstSet lookup
            // table, or when a statement terminator is ahead and HasNoTrailingStatement holds; all
            // other tokens go straight to the skip path.
            if (StatementFirstSet[(int)LookAheadToken.Id] != 0 || (AheadIsTokenSequence(TokenId.Semicolon) && HasNoTrailingStatement()))
            {
                if (ParseStmt(out statement))
                {
                    // Pending error state is flushed after each successful statement, before that
                    // statement is added to the unit.
                    FlushErrors(unit, ref errorIndex, ref errorOffset);
                    // A successful parse may still yield a null statement, in which case nothing
                    // is added to the unit.
                    if (statement != null)
                    {
                        unit.AddStatement(statement);
                    }
                }
                else
                {
                    // On failure, a partly built statement's end offset becomes the error offset
                    // before the skip, so the recorded error reaches past the tokens that
                    // statement consumed.
                    if (statement != null)
                    {
                        errorOffset = statement.TextRange.EndOffset;
                    }
                    SkipUnrecognizedToken(ref errorIndex, ref errorOffset);
                }
            }
            else
            {
                SkipUnrecognizedToken(ref errorIndex, ref errorOffset);
            }
        }
        // A final flush covers tokens skipped just before the end of input, which no later
        // successful statement would flush.
        FlushErrors(unit, ref errorIndex, ref errorOffset);
        // Token equals the null token when nothing was consumed, such as on empty input; the unit
        // then keeps the span of the initial lookahead token.
        if (Token.Id != Parser.Base.Token.NullValue.Id)
        {
            unit.EndOffset = Token.EndOffset;
        }
        // The method always returns true; unparsable input ends up as skipped tokens and errors
        // rather than stopping the parse.
        return true;
    }

    #endregion

    #region Grouping and Ordering Support

    /// <summary>
    /// Parse a parenthesized expression list or a single expression.
    /// </summary>
    private bool ParseGroupingOperands(out ColumnReference operands)
    {
        operands = new ColumnReference(LookAheadToken.TextRange);
        // "(a, b)" becomes two operands and "a" becomes one; a parenthesized form needs at least
        // one expression and a closing parenthesis.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            SqlExpression first;
            if (!ParseBooleanExpression(out first))
            {
                return false;
            }
            operands.Expressions.Add(first);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                SqlExpression next;
                if (!ParseBooleanExpression(out next))
                {
                    return false;
                }
                operands.Expressions.Add(next);
            }
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (!AheadIsTokenSequence(TokenId.OpenParen))
        {
            // Reached only when the lookahead is not "("; if AheadIsTokenSequence still reports
            // "(" ahead, the rule fails instead of reading a single expression.
            SqlExpression single;
            if (!ParseBooleanExpression(out single))
            {
                return false;
            }
            operands.Expressions.Add(single);
        }
        else
        {
            return false;
        }
        operands.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse a list of query options optionally followed by BY and an expression list.
    /// </summary>
    private bool ParseWindowOrderClause(out StatementBlock7 clause)
    {
        // The leading keyword is consumed without checking, and at least one query option is
        // required after it.
        clause = new StatementBlock7(LookAheadToken.TextRange);
        Advance();
        QueryOptionsNode firstOption;
        if (!ParseQueryOption(out firstOption))
        {
            return false;
        }
        clause.Statements.Add(firstOption);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            QueryOptionsNode nextOption;
            if (!ParseQueryOption(out nextOption))
            {
                return false;
            }
            clause.Statements.Add(nextOption);
        }
        // BY is optional; options go to Statements and expressions to Trailers, so "o1, o2 BY x,
        // y" gives two of each, and without BY Trailers stays empty.
        if (GetLookAheadTokenKind() == TokenId.By)
        {
            Advance();
            SqlExpression firstExpression;
            if (!ParseBooleanExpression(out firstExpression))
            {
                return false;
            }
            clause.Trailers.Add(firstExpression);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                SqlExpression nextExpression;
                if (!ParseBooleanExpression(out nextExpression))
                {
                    return false;
                }
                clause.Trailers.Add(nextExpression);
            }
        }
        clause.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region Value Expression Support

    /// <summary>
    /// Parse additive/bitwise expression: operand (("+"|"-"|"&amp;") expression)*.
    /// </summary>
    private bool ParseArithmeticExpression(out SqlExpression expression)
    {
        expression = null;
        // startOffset is kept so every binary node spans from the first operand, not from the
        // operator.
        int startOffset = LookAheadToken.StartOffset;
        SqlExpression left;
        // Operands of +, - and & come from ParseMultiplicativeExpression, so tighter-binding
        // operators are already grouped inside each operand.
        if (!ParseMultiplicativeExpression(out left))
        {
            return false;
        }
        expression = left;
        // AdditiveOperatorSet is a token-id lookup table; a token in the set other than the three
        // handled below makes the default case return false.
        while (AdditiveOperatorSet[(int)LookAheadToken.Id] != 0)
        {
            OperatorType operatorType;
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Addition:
                    {
                        Advance();
                        operatorType = OperatorType.Addition;
                    }
                    break;
                case TokenId.Subtraction:
                    {
                        Advance();
                        operatorType = OperatorType.Subtraction;
                    }
                    break;
                case TokenId.BitwiseAnd:
                    {
                        Advance();
                        operatorType = OperatorType.BitwiseAnd;
                    }
                    break;
                default:
                    return false;
            }
            SqlExpression right;
            // The right side is a single multiplicative operand, and the loop consumes any further
            // operators. For "a + b & c" the first pass builds (a + b), and the next pass builds
            // ((a + b) & c), so operators group left to right.
            if (!ParseMultiplicativeExpression(out right))
            {
                return false;
            }
            // The binary node spans from startOffset to the last token of the right operand, so
            // for "a + b" it covers all three tokens.
            BinaryExpression2 binary = new BinaryExpression2(new TextRange(startOffset, Token.EndOffset));
            binary.SetOperatorType(operatorType);
            binary.Left = expression;
            binary.Right = right;
            expression = binary;
        }
        // expression is non-null here because the first operand succeeded, and its end is
        // stretched to the last consumed token.
        expression.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse an operand: NULL, unary operand, variable, string literal, boolean literal,
    /// ODBC literal, DEFAULT, niladic function, parenthesized expression or identifier.
    /// </summary>
    private bool ParseOperand(out SqlExpression operand)
    {
        operand = null;
        int startOffset = LookAheadToken.StartOffset;
        // NULL is tested first and yields an EmptyTypedNode covering just that token.
        if (GetLookAheadTokenKind() == TokenId.Null)
        {
            Advance();
            operand = new EmptyTypedNode(Token.TextRange);
        }
        else if (UnaryOperandFirstSet[(int)LookAheadToken.Id] != 0)
        {
            SqlExpression unary;
            if (!ParseUnaryOperand2(out unary))
            {
                return false;
            }
            operand = unary;
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                    SimpleName variable;
                    if (!ParseRawTokenText(out variable))
                    {
                        return false;
                    }
                    operand = variable;
                    break;
                case TokenId.StringLiteral:
                    QuotedStringLiteral literal;
                    if (!ParseStringLiteral(out literal))
                    {
                        return false;
                    }
                    operand = literal;
                    // A COLLATE after a string literal is attached through Inner on the literal;
                    // for example 'x' COLLATE c stores c as the literal's Inner.
                    if (GetLookAheadTokenKind() == TokenId.Collate)
                    {
                        Advance();
                        SimpleName collation;
                        if (!ParseIdentifier2(out collation))
                        {
                            return false;
                        }
                        operand.Inner = collation;
                    }
                    break;
                default:
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.False:
                        case TokenId.True:
                            GenericNode booleanLiteral;
                            if (!ParseBooleanLiteral(out booleanLiteral))
                            {
                                return false;
                            }
                            operand = booleanLiteral;
                            break;
                        default:
                            switch (GetLookAheadTokenKind())
                            {
                                case TokenId.OpenBrace:
                                    OdbcExpressionNode odbcLiteral;
                                    if (!ParseOdbcLiteral(out odbcLiteral))
                                    {
                                        return false;
                                    }
                                    operand = odbcLiteral;
                                    break;
                                // DEFAULT is read by ParseNullStatement and becomes the operand
                                // node.
                                case TokenId.Default:
                                    SimpleNode defaultLiteral;
                                    if (!ParseNullStatement(out defaultLiteral))
                                    {
                                        return false;
                                    }
                                    operand = defaultLiteral;
                                    break;
                                default:
                                    // The NiladicFunctionFirstSet lookup table is checked before
                                    // the parenthesis and identifier tests, so a token in it
                                    // always goes to ParseNiladicFunction.
                                    if (NiladicFunctionFirstSet[(int)LookAheadToken.Id] != 0)
                                    {
                                        WrappedExpressionNode function;
                                        if (!ParseNiladicFunction(out function))
                                        {
                                            return false;
                                        }
                                        operand = function;
                                    }
                                    else if (GetLookAheadTokenKind() == TokenId.OpenParen)
                                    {
                                        // Inside parentheses only an arithmetic expression is
                                        // read, so the ")" must follow it directly; any other
                                        // operator before ")" fails the close check.
                                        Advance();
                                        SqlExpression inner;
                                        if (!ParseArithmeticExpression(out inner))
                                        {
                                            return false;
                                        }
                                        operand = inner;
                                        if (!TryConsumeToken(TokenId.CloseParen))
                                        {
                                            return false;
                                        }
                                        // The inner result is wrapped in a DelegatingExpression
                                        // spanning both parentheses; for "(1 + 2)" the wrapper
                                        // covers all five tokens and Inner6 holds the addition.
                                        operand = new DelegatingExpression(new TextRange(startOffset, Token.EndOffset))
                                        {
                                            Inner6 = operand
                                        };
                                    }
                                    else if (AheadIsIdentifier())
                                    {
                                        SimpleName identifier;
                                        if (!ParseIdentifier2(out identifier))
                                        {
                                            return false;
                                        }
                                        operand = identifier;
                                    }
                                    else
                                    {
                                        // Anything not matched above fails, leaving operand null
                                        // and the lookahead token unconsumed.
                                        return false;
                                    }
                                    break;
                            }
                            break;
                    }
                    break;
            }
        }
        // operand is non-null on every path that reaches this line, since each branch either
        // assigns it or returns false.
        operand.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse a niladic date/time function such as GETDATE or SYSDATETIME.
    /// </summary>
    private bool ParseNiladicFunction(out WrappedExpressionNode function)
    {
        function = new WrappedExpressionNode(LookAheadToken.TextRange);
        // Six keywords are accepted and each case follows the same steps: consume the keyword,
        // then set Inner9 from SimpleName.ReadIdentifier(this). Any other token fails without
        // consuming, and no parentheses are read here.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Getdate:
                Advance();
                function.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            case TokenId.Current_Timezone:
                Advance();
                function.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            case TokenId.Getutcdate:
                Advance();
                function.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            case TokenId.Sysdatetime:
                Advance();
                function.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            case TokenId.Sysdatetimeoffset:
                Advance();
                function.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            case TokenId.Sysutcdatetime:
                Advance();
                function.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            default:
                return false;
        }
        // The span runs from the function keyword to the last token consumed by the case.
        function.EndOffset = Token.EndOffset;
        return true;
    }
    #endregion
}
