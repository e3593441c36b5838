/*
 * Each method parses one construct by recursive descent over a shared token cursor. It peeks at
 * the next token with GetLookAheadTokenKind or LookAheadToken, moves forward with Advance or
 * TryConsumeToken, and hands sub-parts to other Parse methods. A node's range starts at the
 * lookahead token and its EndOffset is set from the last consumed token once parsing succeeds. The
 * first mismatch returns false with the partly built node still in the out parameter, and callers
 * pass that failure upward without recovering. ParseDbccStatement dispatches to the trace, usage
 * and user-option methods below. ParseDerivedTable calls back into the statement parsers,
 * including ParseDeleteStatement.
 */
using Parser.TSQL.Base;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Consumes DBCC, then picks a sub-parser from the single keyword that follows. Each case
    /// stores the sub-node on the result and records the command kind with SetDbccType. Any
    /// sub-parser failure returns false at once.
    /// </summary>
    private bool ParseDbccStatement(out DbccStatement2 result)
    {
        // The range is taken before Advance, so the node starts at the DBCC token and is widened
        // at the end.
        result = new DbccStatement2(LookAheadToken.TextRange);
        Advance(); // DBCC

        // Nothing is advanced over here, so the chosen sub-parser starts on the command keyword;
        // the shown ones, such as ParseDbccTraceOn, consume it themselves.
        var keywordId = GetLookAheadTokenKind();
        switch (keywordId)
        {
            case TokenId.Checkalloc:
                if (!ParseCheckTableClause(out var op1)) return false;
                result.Argument = op1; result.SetDbccType(DbccType.CheckAlloc);
                break;
            case TokenId.Checkcatalog:
                if (!ParseCheckTableOptions(out ChildAndListNode op2)) return false;
                result.Option = op2; result.SetDbccType(DbccType.CheckCatalog);
                break;
            case TokenId.Checkconstraints:
                if (!ParseCheckCatalogOptions(out var op3)) return false;
                result.Command = op3; result.SetDbccType(DbccType.CheckConstraints);
                break;
            case TokenId.Checkdb:
                if (!ParseCheckTableWithOptions(out var op4)) return false;
                result.Target = op4; result.SetDbccType(DbccType.CheckDb);
                break;
            case TokenId.Checkfilegroup:
                if (!ParseCheckDbOptions(out var op5)) return false;
                result.Parameter = op5; result.SetDbccType(DbccType.CheckFileGroup);
                break;
            case TokenId.Checkident:
                if (!ParseIdentityReseed(out var op6)) return false;
                result.Setting = op6; result.SetDbccType(DbccType.CheckIdent);
                break;
            case TokenId.Checktable:
                if (!ParseCheckIndexOptions(out var op7)) return false;
                result.Flag = op7; result.SetDbccType(DbccType.CheckTable);
                break;
            case TokenId.Cleantable:
                if (!ParseDbccRangeClause(out var op8)) return false;
                result.Table = op8; result.SetDbccType(DbccType.CleanTable);
                break;
            case TokenId.Clonedatabase:
                if (!ParseStatisticsRangeClause(out var op9)) return false;
                result.SecondaryIndex = op9; result.SetDbccType(DbccType.CloneDatabase);
                break;
            case TokenId.Dbreindex:
                if (!ParseDbccShrinkClause(out var op10)) return false;
                result.Column = op10; result.SetDbccType(DbccType.DbReindex);
                break;
            case TokenId.Dropcleanbuffers:
                if (!ParseDbccWithClause(out var op11)) return false;
                result.Result = op11; result.SetDbccType(DbccType.DropCleanBuffers);
                break;
            case TokenId.Freeproccache:
                if (!ParseDbccPageClause(out var op12)) return false;
                result.Trace = op12; result.SetDbccType(DbccType.FreeProcCache);
                break;
            case TokenId.Freesessioncache:
                if (!ParseDbccFreeClause(out var op13)) return false;
                result.Row = op13; result.SetDbccType(DbccType.FreeSessionCache);
                break;
            case TokenId.Freesystemcache:
                if (!ParseDbccFilterClause(out var op14)) return false;
                result.Schema = op14; result.SetDbccType(DbccType.FreeSystemCache);
                break;
            case TokenId.Help:
                if (!ParseDbccOneArgClause(out var op16)) return false;
                result.Database = op16; result.SetDbccType(DbccType.Help);
                break;
            case TokenId.Indexdefrag:
                if (!ParseDbccFourArgClause(out var op18)) return false;
                result.Check = op18; result.SetDbccType(DbccType.IndexDefrag);
                break;
            case TokenId.Inputbuffer:
                if (!ParseDbccTwoArgClause(out var op17)) return false;
                result.Repair = op17; result.SetDbccType(DbccType.IndexBuffer);
                break;
            case TokenId.Opentran:
                if (!ParseDbccRepairClause(out var op19)) return false;
                result.Report = op19; result.SetDbccType(DbccType.OpenTran);
                break;
            case TokenId.Outputbuffer:
                if (!ParseDbccFileClause(out var op20)) return false;
                result.Summary = op20; result.SetDbccType(DbccType.OutputBuffer);
                break;
            case TokenId.Proccache:
                if (!ParseDbccWithNoArgs(out var op21)) return false;
                result.Limit = op21; result.SetDbccType(DbccType.ProcCache);
                break;
            case TokenId.Show_Statistics:
                if (!ParseDbccStatsClause(out var op22)) return false;
                result.Filter = op22; result.SetDbccType(DbccType.ShowStatistics);
                break;
            case TokenId.Showcontig:
                if (!ParseDbccShowClause(out var op23)) return false;
                result.Sort = op23; result.SetDbccType(DbccType.ShowContig);
                break;
            case TokenId.Shrinkdatabase:
                if (!ParseDbccSeedClause(out var op24)) return false;
                result.Group = op24; result.SetDbccType(DbccType.ShrinkDatabase);
                break;
            case TokenId.Shrinkfile:
                if (!ParseDbccMoveClause(out var op25)) return false;
                result.SecurityTarget = op25; result.SetDbccType(DbccType.ShrinkFile);
                break;
            case TokenId.Sqlperf:
                if (!ParseDbccSqlPerfClause(out var op26)) return false;
                result.SecurityFilter = op26; result.SetDbccType(DbccType.SqlPerf);
                break;
            case TokenId.Traceoff:
                if (!ParseDbccTraceOff(out var op27)) return false;
                result.SecurityRole = op27; result.SetDbccType(DbccType.TraceOff);
                break;
            case TokenId.Traceon:
                if (!ParseDbccTraceOn(out var op28)) return false;
                result.SecurityPredicate = op28; result.SetDbccType(DbccType.TraceOn);
                break;
            case TokenId.Tracestatus:
                if (!ParseDbccTraceStatus(out var op29)) return false;
                result.SecurityAction = op29; result.SetDbccType(DbccType.TraceStatus);
                break;
            case TokenId.Updateusage:
                if (!ParseDbccUpdateUsage(out var op30)) return false;
                result.SecurityPolicy = op30; result.SetDbccType(DbccType.UpdateUsage);
                break;
            case TokenId.Useroptions:
                if (!ParseDbccUserOptions(out var op31)) return false;
                result.SecurityOptions = op31; result.SetDbccType(DbccType.UserOptions);
                break;
            default:
                // Any other word that lexes as an identifier is parsed by the generic clause
                // instead of being rejected.
                if (AheadIsIdentifier())
                {
                    if (!ParseDbccDllNameFreeClause(out var op15)) return false;
                    result.Status = op15; result.SetDbccType(DbccType.DllNameFree);
                }
                else
                {
                    // A token that is neither a listed keyword nor an identifier fails the whole
                    // command.
                    return false;
                }
                break;
        }

        // Token is the last consumed token, so the node spans from DBCC to the end of the chosen
        // clause.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses TRACEOFF, a parenthesized comma-separated list of one or more expressions, and an
    /// optional WITH NO_INFOMSGS; TRACEOFF (1204, 1222) gives two items. An empty list fails
    /// because the first expression is always parsed.
    /// </summary>
    private bool ParseDbccTraceOff(out ExpressionListNode8 result)
    {
        result = new ExpressionListNode8(LookAheadToken.TextRange);
        Advance(); // Traceoff
        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        if (!ParseOrExpression(out var e1)) return false;
        result.Items.Add(e1);
        // Every comma must be followed by another expression, so a trailing comma before the close
        // paren makes ParseOrExpression fail.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrExpression(out var e2)) return false;
            result.Items.Add(e2);
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        // WITH is optional, but once consumed it must be followed by NO_INFOMSGS; no other option
        // is accepted and the option is not stored on the node.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same grammar as ParseDbccTraceOff, built into an ArgumentListNode3: TRACEON (1204, 1222, -1)
    /// WITH NO_INFOMSGS yields three items and also consumes the trailing option.
    /// </summary>
    private bool ParseDbccTraceOn(out ArgumentListNode3 result)
    {
        result = new ArgumentListNode3(LookAheadToken.TextRange);
        Advance(); // Traceon
        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        if (!ParseOrExpression(out var e1)) return false;
        result.Items.Add(e1);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrExpression(out var e2)) return false;
            result.Items.Add(e2);
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Unlike TRACEON and TRACEOFF, the argument list may be empty: TRACESTATUS() gives zero items
    /// and TRACESTATUS(-1) gives one.
    /// </summary>
    private bool ParseDbccTraceStatus(out ChildListNode3 result)
    {
        result = new ChildListNode3(LookAheadToken.TextRange);
        Advance(); // Tracestatus
        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        // The list is parsed only when a nonzero ExpressionStartTokens entry for the token's id or
        // one of the lookahead predicates says an expression can start here. Otherwise the list is
        // skipped and the close paren is expected directly.
        if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            if (!ParseOrExpression(out var e1)) return false;
            result.Items.Add(e1);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseOrExpression(out var e2)) return false;
                result.Items.Add(e2);
            }
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses UPDATEUSAGE with one to three positional expressions, stored in order in Operand,
    /// Condition and ElseValue, then an optional WITH list of usage options. For UPDATEUSAGE (0, t,
    /// 1) WITH COUNT_ROWS, NO_INFOMSGS all three slots are filled and Items holds two option nodes.
    /// </summary>
    private bool ParseDbccUpdateUsage(out ConditionalListNode result)
    {
        result = new ConditionalListNode(LookAheadToken.TextRange);
        Advance(); // Updateusage
        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        if (!ParseOrExpression(out var e1)) return false;
        result.Operand = e1;
        // The second and third arguments are optional but positional: a third is reached only
        // after a second. A fourth comma is left for the close-paren check to reject.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrExpression(out var e2)) return false;
            result.Condition = e2;
        }
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrExpression(out var e3)) return false;
            result.ElseValue = e3;
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        // After WITH at least one option is required and more follow commas. Duplicates are not
        // checked, so WITH COUNT_ROWS, COUNT_ROWS adds two items.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!ParseDbccUsageOption(out var opt)) return false;
            result.Items.Add(opt);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseDbccUsageOption(out var opt2)) return false;
                result.Items.Add(opt2);
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts exactly COUNT_ROWS or NO_INFOMSGS as a PlainNode covering that token; the node
    /// records only its range, not which option it was.
    /// </summary>
    private bool ParseDbccUsageOption(out PlainNode result)
    {
        var token = LookAheadToken;
        result = new PlainNode(token.TextRange);
        var keywordId = GetLookAheadTokenKind();
        switch (keywordId)
        {
            case TokenId.Count_Rows: Advance(); break;
            case TokenId.No_Infomsgs: Advance(); break;
            // Any other token fails without being consumed, which fails the WITH list in the
            // caller.
            default: return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// USEROPTIONS takes no argument list; only the optional WITH NO_INFOMSGS may follow it.
    /// </summary>
    private bool ParseDbccUserOptions(out EmptyNode4 result)
    {
        result = new EmptyNode4(LookAheadToken.TextRange);
        Advance(); // Useroptions
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.No_Infomsgs)) return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading token, then an optional GLOBAL that calls SetNegated, then one name.
    /// Identifiers and TempVar tokens go to Left and a LocalVar token goes to Right, so exactly one
    /// of the two is set on success.
    /// </summary>
    private bool ParseVariableReference(out ComparisonStatement result)
    {
        result = new ComparisonStatement(LookAheadToken.TextRange);
        Advance();

        if (GetLookAheadTokenKind() == TokenId.Global)
        {
            Advance();
            result.SetNegated(true);
        }

        if (AheadIsIdentifier())
        {
            if (!ParseObjectNameToken(out var identifier)) return false;
            result.Left = identifier;
        }
        else
        {
            SimpleName identifier;
            // Reached only for non-identifier tokens; any kind other than LocalVar or TempVar
            // fails.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                    if (!ParseStringIdentifier(out identifier)) return false;
                    result.Right = identifier;
                    break;
                // The TempVar token is consumed and wrapped directly, taking its text and range
                // from the token just consumed instead of going through a name parser.
                case TokenId.TempVar:
                    Advance();
                    result.Left = new SimpleName(TokenText, Token.TextRange);
                    break;
                default:
                    return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Handles two shapes. A LocalVar starts a comma-separated list of declarations, each parsed by
    /// ParseMergeSourceItem, and sets the type to Variables. Any other variable or identifier
    /// starts a cursor declaration, sets the type to Cursor, and allows an optional AS before the
    /// definition.
    /// </summary>
    private bool ParseDeclareStatement(out DeclareVariableStatement result)
    {
        result = new DeclareVariableStatement(LookAheadToken.TextRange);
        Advance(); // DECLARE

        // The first declaration must succeed before the type is set; with two comma-separated
        // declarations, Declarations holds two entries.
        if (GetLookAheadTokenKind() == TokenId.LocalVar)
        {
            if (!ParseMergeSourceItem(out var declaration)) return false;
            result.Declarations.Add(declaration);
            result.SetDeclareType(DeclareType.Variables);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseMergeSourceItem(out var nextDeclaration)) return false;
                result.Declarations.Add(nextDeclaration);
            }
        }
        else
        {
            // A name that is neither a variable token nor an identifier fails the whole statement.
            var kind = GetLookAheadTokenKind();
            var isVariable = kind == TokenId.LocalVar || kind == TokenId.TempVar;
            if (isVariable || AheadIsIdentifier())
            {
                if (!ParseVariableOrIdentifier(out var target)) return false;
                result.Target = target;
                result.SetDeclareType(DeclareType.Cursor);
                // AS is optional and not recorded, so ParseDeclareCursor starts on the same kind
                // of token with or without it.
                if (GetLookAheadTokenKind() == TokenId.As)
                {
                    Advance();
                }
                if (!ParseDeclareCursor(out var cursor)) return false;
                result.Value = cursor;
            }
            else
            {
                return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading token and parses one scalar expression as the option. An optional WITH
    /// must then be followed by STATUSONLY, and the flag is set only when both tokens are present.
    /// </summary>
    private bool ParseSetOptionStatement(out NotForReplicationClause result)
    {
        result = new NotForReplicationClause(LookAheadToken.TextRange);
        Advance();

        if (!ParseScalarExpression(out var option)) return false;
        result.Option = option;
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Statusonly)) return false;
            result.SetIsNotForReplication(true);
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Never fails: the token is consumed first and the node is built from it, so its range comes
    /// from Token and not LookAheadToken as in the other parsers here.
    /// </summary>
    private bool ParseEmptyStatement(out SimpleNode result)
    {
        Advance();
        result = new SimpleNode(Token.TextRange);
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses DELETE with an optional TOP, an optional FROM word and one target. Optional trailing
    /// clauses follow, tested once each in a fixed order: WITH hints, OUTPUT, a FROM source list,
    /// WHERE, FOR and OPTION. A clause written out of this order is left unconsumed for the caller.
    /// </summary>
    private bool ParseDeleteStatement(out DeleteStatement result)
    {
        result = new DeleteStatement(LookAheadToken.TextRange);
        Advance(); // DELETE

        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            if (!ParseParenthesizedTopClause(out var top)) return false;
            result.WithClause = top;
        }
        // This FROM is only the word before the target and is discarded; a second FROM after the
        // target is parsed below as a source list, as in DELETE FROM t FROM t JOIN u ON ...
        if (GetLookAheadTokenKind() == TokenId.From)
        {
            Advance();
        }

        // The target is an object name when the lookup table marks the token as a name start or it
        // is an identifier; otherwise it must start a rowset function. The object-name test wins
        // when both would match.
        if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseColumnReference(out FullyQualifiedNameNode target)) return false;
            result.FromClause = target;
        }
        else if (RowsetFunctionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseRowsetFunction(out var rowset)) return false;
            result.OutputClause = rowset;
        }
        else
        {
            // With no recognizable target the statement fails, including a DELETE whose FROM is
            // followed by nothing usable.
            return false;
        }

        // WITH, OUTPUT, FROM, WHERE, FOR and OPTION are not advanced over here; each is left for
        // the parser that handles that clause.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            if (!ParseTableHintList(out var hints)) return false;
            result.WhereClause = hints;
        }
        if (GetLookAheadTokenKind() == TokenId.Output)
        {
            if (!ParseFetchStatement(out var output)) return false;
            result.WhereCurrentOf = output;
        }
        if (GetLookAheadTokenKind() == TokenId.From)
        {
            if (!ParseItemList(out TableSourceList sources)) return false;
            result.OutputIntoClause = sources;
        }
        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            if (!ParseWhereClause(out var where)) return false;
            result.ReturningClause = where;
        }
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            if (!ParseForClause(out var forClause)) return false;
            result.TableHints = forClause;
        }
        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            if (!ParseOptionClause(out var options)) return false;
            result.QueryOptions = options;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a parenthesized table source: a query, a VALUES list, or a MERGE, UPDATE, INSERT or
    /// DELETE statement, stored in one of Part1 to Part6 with a matching type. An optional alias
    /// then goes in Part7 and an optional column list in Items. For (VALUES (1, 2)) AS v (a, b) the
    /// type is Values, Part7 holds v and Items holds a and b.
    /// </summary>
    private bool ParseDerivedTable(out DerivedTableNode result)
    {
        result = new DerivedTableNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.OpenParen)) return false;

        var kind = GetLookAheadTokenKind();
        // A second open paren goes to the query body parser, so a nested parenthesized query is
        // handled there.
        if (kind == TokenId.OpenParen || kind == TokenId.Select)
        {
            if (!ParseSelectQueryBody(out var query)) return false;
            result.Part1 = query;
            result.SetDerivedTableType(DerivedTableType.Subquery);
        }
        else
        {
            // Non-query bodies are chosen by their leading keyword, which is not consumed here and
            // so reaches the delegated statement parser.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Values:
                    if (!ParseItemList(out EntryListNode3 values)) return false;
                    result.Part2 = values; result.SetDerivedTableType(DerivedTableType.Values);
                    break;
                case TokenId.Merge:
                    if (!ParseMergeStatement(out var merge)) return false;
                    result.Part3 = merge; result.SetDerivedTableType(DerivedTableType.Merge);
                    break;
                case TokenId.Update:
                    if (!ParseUpdateStatement(out var update)) return false;
                    result.Part4 = update; result.SetDerivedTableType(DerivedTableType.Update);
                    break;
                case TokenId.Insert:
                    if (!ParseInsertStatement(out var insert)) return false;
                    result.Part5 = insert; result.SetDerivedTableType(DerivedTableType.Insert);
                    break;
                case TokenId.Delete:
                    if (!ParseDeleteStatement(out var deleteStatement)) return false;
                    result.Part6 = deleteStatement; result.SetDerivedTableType(DerivedTableType.Delete);
                    break;
                default:
                    return false;
            }
        }

        // The close paren is required after every body kind, so the inner parser must stop before
        // it.
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        // Whether an alias follows is decided by AheadIsAliasName; without one, the source ends at
        // the close paren and Items stays empty.
        if (AheadIsAliasName())
        {
            // AS is optional and not recorded, but a name is then required: AS followed by
            // anything other than an identifier or TempVar fails below.
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }
            if (AheadIsIdentifier())
            {
                if (!ParseObjectNameToken(out var alias)) return false;
                result.Part7 = alias;
            }
            else if (GetLookAheadTokenKind() == TokenId.TempVar)
            {
                if (!ParseIdentifier(out var tempAlias)) return false;
                result.Part7 = tempAlias;
            }
            else
            {
                return false;
            }

            // A column list is accepted only after an alias; it needs at least one name and a
            // closing paren.
            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();
                if (!ParseObjectNameToken(out var column)) return false;
                result.Items.Add(column);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseObjectNameToken(out var nextColumn)) return false;
                    result.Items.Add(nextColumn);
                }
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword and a required TRIGGER, then either ALL, which calls
    /// SetEnabled, or comma-separated trigger names into Statements. A required ON follows, then
    /// the scope: an object name in Body, DATABASE, or ALL SERVER. ON ALL SERVER sets AllServer and
    /// leaves Body unset.
    /// </summary>
    private bool ParseTriggerEnableDisable(out TriggerStatement result)
    {
        result = new TriggerStatement(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Trigger)) return false;

        // ALL is tested before names, so it is never parsed as a trigger name in this position.
        if (GetLookAheadTokenKind() == TokenId.All)
        {
            Advance();
            result.SetEnabled(true);
        }
        else if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseColumnReference(out FullyQualifiedNameNode trigger)) return false;
            result.Statements.Add(trigger);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseColumnReference(out FullyQualifiedNameNode nextTrigger)) return false;
                result.Statements.Add(nextTrigger);
            }
        }
        else
        {
            return false;
        }

        if (!TryConsumeToken(TokenId.On)) return false;

        // The name test runs first, so DATABASE and ALL reach the switch only when both the
        // name-start table and AheadIsIdentifier reject them.
        if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseColumnReference(out FullyQualifiedNameNode objectName)) return false;
            result.Body = objectName;
            result.SetTriggerOnType(TriggerOnType.Object);
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Database:
                    Advance();
                    result.SetTriggerOnType(TriggerOnType.Database);
                    break;
                // ALL must be followed by SERVER; ALL alone fails after it has been consumed.
                case TokenId.All:
                    Advance();
                    if (!TryConsumeToken(TokenId.Server)) return false;
                    result.SetTriggerOnType(TriggerOnType.AllServer);
                    break;
                default:
                    return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one of the listed aggregate keywords, a parenthesized argument with an optional ALL
    /// or DISTINCT before it, and an optional OVER window. The name goes to Left, the argument to
    /// Right and the window to Modifier, so COUNT(DISTINCT x) OVER (...) sets all three.
    /// </summary>
    private bool ParseAggregateFunction(out ExtendedStatement result)
    {
        TokenId id;
        var token = LookAheadToken;
        result = new ExtendedStatement(token.TextRange);
        var keywordId = GetLookAheadTokenKind();
        switch (keywordId)
        {
            case TokenId.Avg: Advance(); break;
            case TokenId.Checksum_Agg: Advance(); break;
            case TokenId.Count: Advance(); break;
            case TokenId.Count_Big: Advance(); break;
            case TokenId.Max: Advance(); break;
            case TokenId.Min: Advance(); break;
            case TokenId.Stdev: Advance(); break;
            case TokenId.Stdevp: Advance(); break;
            case TokenId.Sum: Advance(); break;
            case TokenId.Var: Advance(); break;
            case TokenId.Varp: Advance(); break;
            default: return false;
        }
        // Runs only after a listed keyword was consumed; any other keyword has already returned
        // false.
        result.Left = SimpleName.ReadIdentifier(this);

        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        id = GetLookAheadTokenKind();
        // At most one quantifier is taken and neither is required. An argument expression must
        // always follow, so empty parentheses fail at ParseOrExpression.
        if (id == TokenId.All || id == TokenId.Distinct)
        {
            id = GetLookAheadTokenKind();
            switch (id)
            {
                case TokenId.All: Advance(); break;
                case TokenId.Distinct:
                    Advance();
                    result.SetIsAll(true);
                    break;
                default: return false;
            }
        }
        if (!ParseOrExpression(out var e)) return false;
        result.Right = e;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        // OVER is not consumed here; ParseWindowSpecification receives it as the lookahead.
        if (GetLookAheadTokenKind() == TokenId.Over)
        {
            if (!ParseWindowSpecification(out var o)) return false;
            result.Modifier = o;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses DISTRIBUTION = followed by HASH (column), ROUND_ROBIN or REPLICATE and records the
    /// type. Only HASH sets a target, so DISTRIBUTION = HASH(id) puts id in DistributionTarget and
    /// the other two leave it unset.
    /// </summary>
    private bool ParseDistributionOption(out DistributionNode2 result)
    {
        result = new DistributionNode2(LookAheadToken.TextRange);
        Advance(); // Distribution

        if (!TryConsumeToken(TokenId.Equality)) return false;
        var keywordId = GetLookAheadTokenKind();
        switch (keywordId)
        {
            case TokenId.Hash:
                Advance();
                result.SetDistributionType(DistributionTableOptionType.Hash);
                // HASH needs exactly one column name in parentheses; a second name or a missing
                // paren fails.
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                if (!ParseObjectNameToken(out var p)) return false;
                result.DistributionTarget = p;
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                break;
            case TokenId.Round_Robin:
                Advance();
                result.SetDistributionType(DistributionTableOptionType.RoundRobin);
                break;
            case TokenId.Replicate:
                Advance();
                result.SetDistributionType(DistributionTableOptionType.Replicate);
                break;
            // Any other keyword after the equals sign fails the option, as does a missing equals
            // sign above.
            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }
}
