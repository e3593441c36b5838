/*
 * Turns tokens for several T-SQL statement forms into syntax tree nodes by recursive descent. Each
 * Parse method starts a node at the current lookahead token, consumes tokens with Advance or
 * TryConsumeToken, and hands sub-parts to other Parse methods. It returns false as soon as an
 * expected token or sub-part is missing. ParseDbccStatement dispatches on the command word to
 * helpers such as the trace and update-usage parsers below, and ParseDerivedTable reuses
 * ParseDeleteStatement and other statement parsers for parenthesized sources. Every method records
 * its end as the end offset of the last consumed token, so that step must come after all of its
 * tokens are consumed.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead {
    /// <summary>
    /// Parses a DBCC command: the token after DBCC picks one case, which hands the rest to one
    /// helper, stores that helper's node in a property and records the command kind with
    /// SetDbccType. Any helper failure makes the whole statement fail. For example, DBCC TRACEON
    /// (3604) takes the Traceon case: ParseTraceOnOption fills a list with one expression, the node
    /// lands in SecurityPredicate and the type becomes TraceOn.
    /// </summary>
    private bool ParseDbccStatement(out DbccStatement2 ret) {
        // The span begins at DBCC itself, because the range is taken before Advance moves past it.
        ret = new DbccStatement2(LookAheadToken.TextRange);

        // Consumes DBCC so the switch sees the command word; the helpers shown here then consume
        // that word themselves with their own Advance.
        Advance();

        switch (GetLookAheadTokenKind()) {
            case TokenId.Checkalloc:
                if (!ParseDbccCheckAlloc(out var checkAllocOption))
                    return false;
                ret.Argument = checkAllocOption;
                ret.SetDbccType(DbccType.CheckAlloc);
                break;
            case TokenId.Checkcatalog:
                if (!ParseCheckCatalog(out var checkCatalogOption))
                    return false;
                ret.Option = new ChildAndListNode(checkCatalogOption.TextRange) { Single = checkCatalogOption.Value };
                ret.SetDbccType(DbccType.CheckCatalog);
                break;
            case TokenId.Checkconstraints:
                if (!ParseCheckConstraints(out var checkConstraints))
                    return false;
                ret.Command = checkConstraints;
                ret.SetDbccType(DbccType.CheckConstraints);
                break;
            case TokenId.Checkdb:
                if (!ParseCheckDb(out var checkDBOption))
                    return false;
                ret.Target = checkDBOption;
                ret.SetDbccType(DbccType.CheckDb);
                break;
            case TokenId.Checkfilegroup:
                if (!ParseCheckFilegroup(out var checkFileGroupOption))
                    return false;
                ret.Parameter = checkFileGroupOption;
                ret.SetDbccType(DbccType.CheckFileGroup);
                break;
            case TokenId.Checkident:
                if (!ParseCheckIdent(out var checkIdentOption))
                    return false;
                ret.Setting = checkIdentOption;
                ret.SetDbccType(DbccType.CheckIdent);
                break;
            case TokenId.Checktable:
                if (!ParseDbccCheckTable(out var checkTableOption))
                    return false;
                ret.Flag = checkTableOption;
                ret.SetDbccType(DbccType.CheckTable);
                break;
            case TokenId.Cleantable:
                if (!ParseDbccCleanTable(out var cleanTableOption))
                    return false;
                ret.Table = cleanTableOption;
                ret.SetDbccType(DbccType.CleanTable);
                break;
            case TokenId.Clonedatabase:
                if (!ParseCloneDatabase(out var cloneDatabaseOption))
                    return false;
                ret.SecondaryIndex = cloneDatabaseOption;
                ret.SetDbccType(DbccType.CloneDatabase);
                break;
            case TokenId.Dbreindex:
                if (!ParseDbccDbReindex(out var dBReindexOption))
                    return false;
                ret.Column = dBReindexOption;
                ret.SetDbccType(DbccType.DbReindex);
                break;
            case TokenId.Dropcleanbuffers:
                if (!ParseDbccDropCleanBuffers(out var dropCleanBufferOption))
                    return false;
                ret.Result = dropCleanBufferOption;
                ret.SetDbccType(DbccType.DropCleanBuffers);
                break;
            case TokenId.Freeproccache:
                if (!ParseDbccFreeProcCache(out var freeProcCacheOption))
                    return false;
                ret.Trace = freeProcCacheOption;
                ret.SetDbccType(DbccType.FreeProcCache);
                break;
            case TokenId.Freesessioncache:
                if (!ParseDbccFreeSessionCache(out var freeSessionCacheOption))
                    return false;
                ret.Row = freeSessionCacheOption;
                ret.SetDbccType(DbccType.FreeSessionCache);
                break;
            case TokenId.Freesystemcache:
                if (!ParseDbccFreeSystemCache(out var freeSystemCacheOption))
                    return false;
                ret.Schema = freeSystemCacheOption;
                ret.SetDbccType(DbccType.FreeSystemCache);
                break;
            case TokenId.Help:
                if (!ParseDbccHelp(out var helpOption))
                    return false;
                ret.Database = helpOption;
                ret.SetDbccType(DbccType.Help);
                break;
            case TokenId.Indexdefrag:
                if (!ParseDbccIndexDefrag(out var indexDefragOption))
                    return false;
                ret.Check = indexDefragOption;
                ret.SetDbccType(DbccType.IndexDefrag);
                break;
            case TokenId.Inputbuffer:
                if (!ParseDbccInputBuffer(out var inputBufferOption))
                    return false;
                ret.Repair = inputBufferOption;
                ret.SetDbccType(DbccType.IndexBuffer);
                break;
            case TokenId.Opentran:
                if (!ParseDbccOpenTran(out var openTranOption))
                    return false;
                ret.Report = openTranOption;
                ret.SetDbccType(DbccType.OpenTran);
                break;
            case TokenId.Outputbuffer:
                if (!ParseDbccOutputBuffer(out var outputBufferOption))
                    return false;
                ret.Summary = outputBufferOption;
                ret.SetDbccType(DbccType.OutputBuffer);
                break;
            case TokenId.Proccache:
                if (!ParseDbccProcCache(out var procCacheOption))
                    return false;
                ret.Limit = procCacheOption;
                ret.SetDbccType(DbccType.ProcCache);
                break;
            case TokenId.Show_Statistics:
                if (!ParseShowStatistics(out var showStatisticsOption))
                    return false;
                ret.Filter = showStatisticsOption;
                ret.SetDbccType(DbccType.ShowStatistics);
                break;
            case TokenId.Showcontig:
                if (!ParseDbccShowContig(out var showContigOption))
                    return false;
                ret.Sort = showContigOption;
                ret.SetDbccType(DbccType.ShowContig);
                break;
            case TokenId.Shrinkdatabase:
                if (!ParseDbccShrinkDatabase(out var shrinkDatabaseOption))
                    return false;
                ret.Group = shrinkDatabaseOption;
                ret.SetDbccType(DbccType.ShrinkDatabase);
                break;
            case TokenId.Shrinkfile:
                if (!ParseFileShrink(out var shrinkFileOption))
                    return false;
                ret.SecurityTarget = shrinkFileOption;
                ret.SetDbccType(DbccType.ShrinkFile);
                break;
            case TokenId.Sqlperf:
                if (!ParseSqlPerfOption(out var sqlPerfOption))
                    return false;
                ret.SecurityFilter = sqlPerfOption;
                ret.SetDbccType(DbccType.SqlPerf);
                break;
            case TokenId.Traceoff:
                if (!ParseTraceOffOption(out var traceOffOption))
                    return false;
                ret.SecurityRole = traceOffOption;
                ret.SetDbccType(DbccType.TraceOff);
                break;
            case TokenId.Traceon:
                if (!ParseTraceOnOption(out var traceOnOption))
                    return false;
                ret.SecurityPredicate = traceOnOption;
                ret.SetDbccType(DbccType.TraceOn);
                break;
            case TokenId.Tracestatus:
                if (!ParseTraceStatusOption(out var traceStatusOption))
                    return false;
                ret.SecurityAction = traceStatusOption;
                ret.SetDbccType(DbccType.TraceStatus);
                break;
            case TokenId.Updateusage:
                if (!ParseUpdateUsageOption(out var updateUsageOption))
                    return false;
                ret.SecurityPolicy = updateUsageOption;
                ret.SetDbccType(DbccType.UpdateUsage);
                break;
            case TokenId.Useroptions:
                if (!ParseUserOptions(out var userOptions))
                    return false;
                ret.SecurityOptions = userOptions;
                ret.SetDbccType(DbccType.UserOptions);
                break;
            // A command word that is no known keyword but reads as an identifier is treated as
            // DllNameFree, so this branch takes arbitrary names; a token that is neither fails the
            // statement.
            default:
                if (AheadIsIdentifier()) {
                    if (!ParseDllNameFreeOption(out var dllNameFreeOption))
                        return false;
                    ret.Status = dllNameFreeOption;
                    ret.SetDbccType(DbccType.DllNameFree);
                }
                else {
                    return false;
                }

                break;
        }

        // Set only after the chosen helper returns, so the span runs from DBCC to the last token
        // that helper consumed.
        ret.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses the TRACEOFF arguments: a required parenthesized, comma-separated list of at least
    /// one expression, then an optional WITH NO_INFOMSGS. The span starts at the TRACEOFF keyword,
    /// which Advance consumes.
    /// </summary>
    private bool ParseTraceOffOption(out ExpressionListNode8 ret) {
        ret = new ExpressionListNode8(LookAheadToken.TextRange);

        Advance();

        // The parentheses are required, so TRACEOFF with no list fails here.
        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        if (!ParseOrExpression(out var booleanScalarExpressions))
            return false;

        ret.Items.Add(booleanScalarExpressions);

        // Each comma commits to one more expression, so the list keeps source order; for (1, 2, 3)
        // Items ends with three entries.
        while (GetLookAheadTokenKind() == TokenId.Comma) {
            Advance();
            if (!ParseOrExpression(out var expression))
                return false;

            ret.Items.Add(expression);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        // The WITH option is not stored in the node; it is only checked, and when present it
        // widens the recorded span.
        if (GetLookAheadTokenKind() == TokenId.With) {
            Advance();
            if (!TryConsumeToken(TokenId.No_Infomsgs))
                return false;
        }

        ret.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same grammar as the TRACEOFF parser: the keyword, one or more expressions in parentheses,
    /// then an optional WITH NO_INFOMSGS, but the result is an argument list node.
    /// </summary>
    private bool ParseTraceOnOption(out ArgumentListNode3 ret) {
        ret = new ArgumentListNode3(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        if (!ParseOrExpression(out var booleanScalarExpressions))
            return false;

        ret.Items.Add(booleanScalarExpressions);

        while (GetLookAheadTokenKind() == TokenId.Comma) {
            Advance();
            if (!ParseOrExpression(out var expression))
                return false;

            ret.Items.Add(expression);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        if (GetLookAheadTokenKind() == TokenId.With) {
            Advance();
            if (!TryConsumeToken(TokenId.No_Infomsgs))
                return false;
        }

        ret.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses TRACESTATUS, whose parenthesized list may be empty, unlike TRACEON and TRACEOFF. For
    /// TRACESTATUS () the close paren passes none of the start tests below, the list stays empty
    /// and the parse still succeeds.
    /// </summary>
    private bool ParseTraceStatusOption(out ChildListNode3 ret) {
        ret = new ChildListNode3(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        // Checks whether an expression can start here, using the ExpressionStartTokens table
        // indexed by token id (a nonzero entry means yes) and the lookahead predicates; only then
        // is the first expression parsed.
        if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 ||
            AheadIsIdentifier() ||
            AheadIsTableFunctionCall() ||
            AheadIsExpressionStart() ||
            AheadIsStatementKeyword() ||
            AheadIsRankingFunctionCall()) {
            if (!ParseOrExpression(out var expression))
                return false;

            ret.Items.Add(expression);

            while (GetLookAheadTokenKind() == TokenId.Comma) {
                Advance();
                if (!ParseOrExpression(out var nextExpression))
                    return false;

                ret.Items.Add(nextExpression);
            }
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        if (GetLookAheadTokenKind() == TokenId.With) {
            Advance();
            if (!TryConsumeToken(TokenId.No_Infomsgs))
                return false;
        }

        ret.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses UPDATEUSAGE: one required argument, then up to two more comma-separated ones, each
    /// stored by position in Operand, Condition and ElseValue, then an optional WITH list. For
    /// example, (db, t) fills Operand and Condition and leaves ElseValue unset. With four arguments
    /// the third comma is never consumed, so the close-paren check fails.
    /// </summary>
    private bool ParseUpdateUsageOption(out ConditionalListNode ret) {
        ret = new ConditionalListNode(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        if (!ParseOrExpression(out var database))
            return false;

        ret.Operand = database;

        if (GetLookAheadTokenKind() == TokenId.Comma) {
            Advance();
            if (!ParseOrExpression(out var schema))
                return false;

            ret.Condition = schema;
        }

        if (GetLookAheadTokenKind() == TokenId.Comma) {
            Advance();
            if (!ParseOrExpression(out var tableOrIndex))
                return false;

            ret.ElseValue = tableOrIndex;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        // At least one option must follow WITH, and further options are separated by commas; each
        // goes into Items in source order.
        if (GetLookAheadTokenKind() == TokenId.With) {
            Advance();
            if (!ParseUpdateUsageWithArgument(out var updateUsageWithArgs))
                return false;

            ret.Items.Add(updateUsageWithArgs);

            while (GetLookAheadTokenKind() == TokenId.Comma) {
                Advance();
                if (!ParseUpdateUsageWithArgument(out var arg))
                    return false;

                ret.Items.Add(arg);
            }
        }

        ret.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Accepts exactly one UPDATEUSAGE WITH option, COUNT_ROWS or NO_INFOMSGS, and records only its
    /// span. Any other token returns false without being consumed, which fails the caller's whole
    /// statement.
    /// </summary>
    private bool ParseUpdateUsageWithArgument(out PlainNode ret) {
        var start = LookAheadToken;
        ret = new PlainNode(start.TextRange);

        switch (GetLookAheadTokenKind()) {
            case TokenId.Count_Rows:
                Advance();
                break;
            case TokenId.No_Infomsgs:
                Advance();
                break;
            default:
                return false;
        }

        ret.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses USEROPTIONS: the keyword plus an optional WITH NO_INFOMSGS, with no parenthesized
    /// arguments.
    /// </summary>
    private bool ParseUserOptions(out EmptyNode4 ret) {
        ret = new EmptyNode4(LookAheadToken.TextRange);
        Advance();

        if (GetLookAheadTokenKind() == TokenId.With) {
            Advance();
            if (!TryConsumeToken(TokenId.No_Infomsgs))
                return false;
        }

        ret.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// After the leading keyword, an optional GLOBAL sets the negated flag, and then the target is
    /// an identifier, a local variable or a temp-variable token. Identifiers and temp variables go
    /// into Left and a local variable goes into Right, so a consumer must check both sides. Any
    /// other token fails the parse.
    /// </summary>
    private bool ParseDeallocateStatement(out ComparisonStatement ret) {
        ret = new ComparisonStatement(LookAheadToken.TextRange);
        Advance();

        if (GetLookAheadTokenKind() == TokenId.Global) {
            Advance();
            ret.SetNegated(true);
        }

        if (AheadIsIdentifier()) {
            if (!ParseIdentifier2(out var returnVarName))
                return false;

            ret.Left = returnVarName;
        }
        else {
            switch (GetLookAheadTokenKind()) {
                case TokenId.LocalVar:
                    if (!ParseTextKeyword(out var varName))
                        return false;

                    ret.Right = varName;
                    break;
                case TokenId.TempVar:
                    Advance();
                    // The temp-variable token is consumed first so that Token holds it; its text
                    // and range then become a plain name without any further parse call.
                    ret.Left = new SimpleName(TokenText, Token.TextRange);
                    break;
                default:
                    return false;
            }
        }

        ret.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses DECLARE in one of two forms, chosen by the token after the keyword: a local variable
    /// starts a comma-separated list of variable declarations, and any other name starts a cursor
    /// declaration. The declare type set in each branch tells consumers whether Declarations or
    /// Target and Value are filled.
    /// </summary>
    private bool ParseDeclareStatement(out DeclareVariableStatement ret) {
        ret = new DeclareVariableStatement(LookAheadToken.TextRange);

        Advance();

        switch (GetLookAheadTokenKind()) {
            case TokenId.LocalVar:
                if (!ParseTableSourceWithAlias(out var varDeclaration))
                    return false;

                ret.Declarations.Add(varDeclaration);
                ret.SetDeclareType(DeclareType.Variables);

                // Each comma adds one more declaration, so three comma-separated declarations give
                // three entries in Declarations, in order.
                while (GetLookAheadTokenKind() == TokenId.Comma) {
                    Advance();

                    if (!ParseTableSourceWithAlias(out var nextDeclaration))
                        return false;

                    ret.Declarations.Add(nextDeclaration);
                }
                break;
            default:
                // Cursor form: the name is parsed, an optional AS is skipped and the cursor
                // options follow. A token that is no name fails the statement.
                if (GetLookAheadTokenKind() == TokenId.LocalVar || GetLookAheadTokenKind() == TokenId.TempVar ||
                    AheadIsIdentifier()) {
                    if (!ParseVariable(out var cursorName))
                        return false;

                    ret.Target = cursorName;
                    ret.SetDeclareType(DeclareType.Cursor);

                    // AS carries no information here, so it is skipped without being recorded.
                    if (GetLookAheadTokenKind() == TokenId.As)
                        Advance();

                    if (!ParseDeclareCursorStatement(out var cursorOption))
                        return false;

                    ret.Value = cursorOption;
                }
                else {
                    return false;
                }

                break;
        }

        ret.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses the keyword, one scalar expression and an optional WITH PRIVATE, which sets the
    /// node's flag; WITH followed by any other token fails.
    /// </summary>
    private bool ParseBackupCertificateStatement(out NotForReplicationClause ret) {
        ret = new NotForReplicationClause(LookAheadToken.TextRange);
        Advance();

        if (!ParseScalarExpression(out var expression))
            return false;

        ret.Option = expression;

        if (GetLookAheadTokenKind() == TokenId.With) {
            Advance();
            if (!TryConsumeToken(TokenId.Private))
                return false;

            ret.SetIsNotForReplication(true);
        }

        ret.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes one token and builds a node that covers only that token; this method always returns
    /// true.
    /// </summary>
    private bool ParseBackupMasterKeyStatement(out SimpleNode ret) {
        ret = null;
        Advance();

        ret = new SimpleNode(Token.TextRange);
        ret.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses DELETE in a fixed clause order: optional TOP, optional FROM, a required target, then
    /// optional WITH hints, OUTPUT, a second FROM, WHERE, FOR and OPTION. Each optional clause is
    /// tried only when its leading keyword is next, so clauses out of this order are left
    /// unconsumed for the caller. Each result is stored in the fixed node property assigned below.
    /// </summary>
    private bool ParseDeleteStatement(out DeleteStatement ret) {
        ret = new DeleteStatement(LookAheadToken.TextRange);
        Advance();

        // TOP is left in place for ParseTopExpression, and its result is stored in WithClause.
        if (GetLookAheadTokenKind() == TokenId.Top) {
            if (!ParseTopExpression(out var selectTopClause))
                return false;

            ret.WithClause = selectTopClause;
        }

        // The first FROM is optional, so DELETE FROM t and DELETE t both reach the target check
        // with t next.
        if (GetLookAheadTokenKind() == TokenId.From)
            Advance();

        // The target is a multi-part name when the token is marked in TableNameStartTokens or is
        // an identifier. Otherwise it is a rowset function when the token is marked in
        // RowsetFunctionStartTokens. Anything else fails.
        if (TableNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier()) {
            if (!ParseMultiPartIdentifier(out var tableName))
                return false;

            ret.FromClause = tableName;
        }
        else if (RowsetFunctionStartTokens[(int)LookAheadToken.Id] != 0) {
            if (!ParseRowsetFunction(out var rowsetFunction))
                return false;

            ret.OutputClause = rowsetFunction;
        }
        else {
            return false;
        }

        // WITH is not consumed here but left for ParseTableHintWithList, as are the keywords of
        // the later clauses for their own parsers.
        if (GetLookAheadTokenKind() == TokenId.With) {
            if (!ParseTableHintWithList(out var tableHints))
                return false;

            ret.WhereClause = tableHints;
        }

        if (GetLookAheadTokenKind() == TokenId.Output) {
            if (!ParseIntoClause(out var outputClause))
                return false;

            ret.WhereCurrentOf = outputClause;
        }

        // A FROM here is a second one, after the target and any hints, since the optional first
        // FROM was already consumed; DELETE t FROM t JOIN u takes this branch.
        if (GetLookAheadTokenKind() == TokenId.From) {
            if (!ParseSearchKeyList(out var selectFromClause))
                return false;

            ret.OutputIntoClause = selectFromClause;
        }

        if (GetLookAheadTokenKind() == TokenId.Where) {
            if (!ParseWhereClause(out var selectWhereClause))
                return false;

            ret.ReturningClause = selectWhereClause;
        }

        if (GetLookAheadTokenKind() == TokenId.For) {
            if (!ParseForClause(out var forClause))
                return false;

            ret.TableHints = forClause;
        }

        if (GetLookAheadTokenKind() == TokenId.Option) {
            if (!ParseOptionClause(out var optimizerHints))
                return false;

            ret.QueryOptions = optimizerHints;
        }

        ret.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses a parenthesized table source: the token after the open paren selects a query, a
    /// VALUES list, or a MERGE, UPDATE, INSERT or DELETE statement. Each is stored in its own Part
    /// property and tagged with SetDerivedTableType. An optional alias and column list follow the
    /// close paren.
    /// </summary>
    private bool ParseDerivedTable(out DerivedTableNode ret) {
        var start = LookAheadToken;
        ret = new DerivedTableNode(start.TextRange);

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        switch (GetLookAheadTokenKind()) {
            // A second open paren is treated as the start of a nested query, so ((SELECT ...))
            // takes the subquery path.
            case TokenId.OpenParen:
            case TokenId.Select:
                if (!ParseQueryTail(out var subquery))
                    return false;

                ret.Part1 = subquery;
                ret.SetDerivedTableType(DerivedTableType.Subquery);
                break;
            case TokenId.Values:
                if (!ParseExpressionList(out EntryListNode3 valueConstructor))
                    return false;

                ret.Part2 = valueConstructor;
                ret.SetDerivedTableType(DerivedTableType.Values);
                break;
            case TokenId.Merge:
                if (!ParseMergeStatement(out var mergeSetTable))
                    return false;

                ret.Part3 = mergeSetTable;
                ret.SetDerivedTableType(DerivedTableType.Merge);
                break;
            case TokenId.Update:
                if (!ParseUpdateStatement(out var updateSetTable))
                    return false;

                ret.Part4 = updateSetTable;
                ret.SetDerivedTableType(DerivedTableType.Update);
                break;
            case TokenId.Insert:
                if (!ParseInsertStatement(out var selectInsertTable))
                    return false;

                ret.Part5 = selectInsertTable;
                ret.SetDerivedTableType(DerivedTableType.Insert);
                break;
            case TokenId.Delete:
                if (!ParseDeleteStatement(out var deleteSetTable))
                    return false;

                ret.Part6 = deleteSetTable;
                ret.SetDerivedTableType(DerivedTableType.Delete);
                break;
            default:
                return false;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        // The alias is parsed only when AheadIsAliasName agrees. Once this branch is entered, AS
        // is optional but a name must follow, either an identifier or a temp-variable token, or
        // the parse fails.
        if (AheadIsAliasName()) {
            if (GetLookAheadTokenKind() == TokenId.As)
                Advance();

            if (AheadIsIdentifier()) {
                if (!ParseIdentifier2(out var identifier))
                    return false;

                ret.Part7 = identifier;
            }
            else if (GetLookAheadTokenKind() == TokenId.TempVar) {
                if (!ParseIdentifier3(out var identTemp))
                    return false;

                ret.Part7 = identTemp;
            }
            else {
                return false;
            }

            // An open paren after the alias starts a column list of at least one identifier; for
            // (SELECT 1, 2) AS t (a, b), Items ends up holding a and b.
            if (GetLookAheadTokenKind() == TokenId.OpenParen) {
                Advance();

                if (!ParseIdentifier2(out var identifier))
                    return false;

                ret.Items.Add(identifier);

                while (GetLookAheadTokenKind() == TokenId.Comma) {
                    Advance();

                    if (!ParseIdentifier2(out var nextColumnName))
                        return false;

                    ret.Items.Add(nextColumnName);
                }

                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
            }
        }

        ret.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses the leading keyword, TRIGGER, then either ALL or a comma-separated list of trigger
    /// names, then ON followed by an object name, ALL SERVER or DATABASE. ALL sets the enabled flag
    /// instead of filling Statements, and the kind of ON target is recorded with SetTriggerOnType.
    /// </summary>
    private bool ParseTriggerStatement(out TriggerStatement ret) {
        ret = new TriggerStatement(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.Trigger))
            return false;

        if (GetLookAheadTokenKind() == TokenId.All) {
            Advance();
            ret.SetEnabled(true);
        }
        else if (TableNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier()) {
            if (!ParseMultiPartIdentifier(out var triggerName))
                return false;

            ret.Statements.Add(triggerName);

            while (GetLookAheadTokenKind() == TokenId.Comma) {
                Advance();
                if (!ParseMultiPartIdentifier(out var nextTriggerName))
                    return false;

                ret.Statements.Add(nextTriggerName);
            }
        }
        else {
            return false;
        }

        // ON is required after the trigger part; without it the parse fails before any target is
        // recorded.
        if (!TryConsumeToken(TokenId.On))
            return false;

        // Object names are tested first. ALL must be followed by SERVER, while DATABASE stands
        // alone, and only the object form fills Body.
        if (TableNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier()) {
            if (!ParseMultiPartIdentifier(out var triggerTableName))
                return false;

            ret.Body = triggerTableName;
            ret.SetTriggerOnType(TriggerOnType.Object);
        }
        else if (GetLookAheadTokenKind() == TokenId.All) {
            Advance();
            if (!TryConsumeToken(TokenId.Server))
                return false;

            ret.SetTriggerOnType(TriggerOnType.AllServer);
        }
        else if (GetLookAheadTokenKind() == TokenId.Database) {
            Advance();
            ret.SetTriggerOnType(TriggerOnType.Database);
        }
        else {
            return false;
        }

        ret.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses a call to one of the listed aggregate functions: name, open paren, optional ALL or
    /// DISTINCT, one expression, close paren and an optional OVER clause. Any other leading token
    /// fails before anything is consumed.
    /// </summary>
    private bool ParseAggregateFunction(out ExtendedStatement ret) {
        var start = LookAheadToken;

        ret = new ExtendedStatement(start.TextRange);

        switch (GetLookAheadTokenKind()) {
            case TokenId.Avg:
            case TokenId.Checksum_Agg:
            case TokenId.Count:
            case TokenId.Count_Big:
            case TokenId.Max:
            case TokenId.Min:
            case TokenId.Stdev:
            case TokenId.Stdevp:
            case TokenId.Sum:
            case TokenId.Var:
            case TokenId.Varp:
                Advance();
                break;
            default:
                return false;
        }

        // Left is set from SimpleName.ReadIdentifier with this parser, after the function-name
        // token has been consumed.
        ret.Left = SimpleName.ReadIdentifier(this);

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        // The outer switch only lets ALL and DISTINCT through. The inner switch consumes the
        // keyword, and only DISTINCT sets the IsAll flag. With neither keyword the expression is
        // parsed at once, so COUNT(x) and COUNT(ALL x) give nodes with the same flags and parts.
        switch (GetLookAheadTokenKind()) {
            case TokenId.All:
            case TokenId.Distinct: {
                    switch (GetLookAheadTokenKind()) {
                        case TokenId.All:
                            Advance();
                            break;
                        case TokenId.Distinct:
                            Advance();
                            ret.SetIsAll(true);
                            break;
                        default:
                            return false;
                    }

                    break;
                }
        }

        // Exactly one argument is parsed, so a comma after it makes the close-paren check fail.
        if (!ParseOrExpression(out var expression))
            return false;

        ret.Right = expression;

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        // OVER is not consumed here but left for ParseOverClause, and the result is stored in
        // Modifier.
        if (GetLookAheadTokenKind() == TokenId.Over) {
            if (!ParseOverClause(out var overClause))
                return false;

            ret.Modifier = overClause;
        }

        ret.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses the leading keyword, a required equals sign and one of HASH(column), ROUND_ROBIN or
    /// REPLICATE. The kind is recorded with SetDistributionType, and only HASH stores a target: the
    /// single column inside its parentheses.
    /// </summary>
    private bool ParseDistributionOption(out DistributionNode2 ret) {
        ret = new DistributionNode2(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.Equality))
            return false;

        switch (GetLookAheadTokenKind()) {
            case TokenId.Hash:
                Advance();
                // The type is set before the parenthesized column is checked, so a HASH option
                // that fails later still returns a node already marked Hash.
                ret.SetDistributionType(DistributionTableOptionType.Hash);

                if (!TryConsumeToken(TokenId.OpenParen))
                    return false;

                if (!ParseIdentifier2(out var distributionColumn))
                    return false;

                ret.DistributionTarget = distributionColumn;

                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
                break;
            case TokenId.Round_Robin:
                Advance();
                ret.SetDistributionType(DistributionTableOptionType.RoundRobin);
                break;
            case TokenId.Replicate:
                Advance();
                ret.SetDistributionType(DistributionTableOptionType.Replicate);
                break;
            default:
                return false;
        }

        ret.EndOffset = Token.EndOffset;
        return true;
    }
}
