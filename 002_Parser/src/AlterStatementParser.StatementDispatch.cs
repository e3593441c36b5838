/*
 * Turns a stream of T-SQL tokens into syntax-tree nodes by recursive descent on one lookahead
 * token. ParseStatement picks a sub-parser from the leading one or two token kinds, absorbs one
 * optional trailing semicolon, and stamps the node's start and end offsets. ParseStatementBatch
 * calls it in a loop, stops at batch or block boundaries, and skips single tokens it cannot parse.
 * The remaining methods parse clause-level pieces: query tails, system-time clauses,
 * temporal-table and SYSTEM_VERSIONING options, symmetric-key options and table constraints. All
 * methods share one convention: return false at the first mismatch, leaving the out node partly
 * filled and the position wherever it stopped, and on success set EndOffset from the last consumed
 * token.
 */
#nullable enable

using System;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Dispatches on the lookahead token to exactly one statement parser and returns its node. The
    /// order of tests matters: WITH, SELECT or ( SELECT, and UPDATE STATISTICS are checked before
    /// the single-keyword branches. So UPDATE STATISTICS never reaches ParseUpdateStatement, and (
    /// SELECT never reaches ParseParenthesizedStatement. When the first token matches no branch,
    /// nothing is consumed and false is returned. BEGIN and KILL are consumed before their second
    /// token is examined, so a failure there leaves the keyword consumed.
    /// </summary>
    private bool ParseStatement(out Statement? obj)
    {
        obj = null;
        var lookAhead = LookAheadToken;
        // Captured before any sub-parser runs so that the final StartOffset covers the leading
        // keyword, even for the BEGIN and KILL branches that Advance past it before their node is
        // built.
        int startOffset = lookAhead.StartOffset;
        // A leading WITH always goes to ParseCommonTableExpression. No other branch is tried after
        // it, even if that parse fails.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            if (!ParseCommonTableExpression(out var ret))
            {
                return false;
            }

            obj = ret;
        }
        else if (AheadIsTokenSequence(TokenId.Select) || AheadIsTokenSequence(TokenId.OpenParen, TokenId.Select))
        {
            if (!ParseSelectStatementBody(out var ret))
            {
                return false;
            }

            obj = ret;
        }
        else if (AheadIsTokenSequence(TokenId.Update, TokenId.Statistics))
        {
            // UPDATE followed by STATISTICS is caught here, ahead of the plain UPDATE test below,
            // so only the two-token form reaches this parser.
            if (!ParseUpdateStatisticsStatement(out ContainerStatement? ret))
            {
                return false;
            }

            obj = ret;
        }
        else
        {
            // Single-keyword dispatch. Nothing has been consumed yet, so each sub-parser below is
            // called with its keyword still ahead.
            TokenId tokenId = GetLookAheadTokenKind();
            if (tokenId == TokenId.Update)
            {
                if (!ParseUpdateStatement(out var update))
                {
                    return false;
                }
                obj = update;
            }
            else if (tokenId == TokenId.Insert)
            {
                if (!ParseInsertStatement(out var insert))
                {
                    return false;
                }
                obj = insert;
            }
            else if (tokenId == TokenId.Delete)
            {
                if (!ParseDeleteStatement(out var delete))
                {
                    return false;
                }
                obj = delete;
            }
            else if (tokenId == TokenId.Merge)
            {
                if (!ParseMergeStatement(out var merge))
                {
                    return false;
                }
                obj = merge;
            }
            else if (tokenId == TokenId.LabelName)
            {
                if (!ParseLabelStatement(out var label))
                {
                    return false;
                }
                obj = label;
            }
            else if (tokenId == TokenId.Drop)
            {
                if (!ParseDropStatement(out var drop))
                {
                    return false;
                }
                obj = drop;
            }
            else if (tokenId == TokenId.Create)
            {
                if (!ParseCreateStatement(out var create))
                {
                    return false;
                }
                obj = create;
            }
            else if (tokenId == TokenId.Exec || tokenId == TokenId.Execute)
            {
                if (!ParseExecuteStatement(out ExecuteAsStatement? ret2))
                {
                    return false;
                }

                obj = ret2;
            }
            else
            {
                // Re-reads the same lookahead kind. No token has been consumed since the read
                // above, so tokenId cannot have changed.
                tokenId = GetLookAheadTokenKind();
                if (tokenId == TokenId.Use)
                {
                    if (!ParseUseStatement(out var use))
                    {
                        return false;
                    }
                    obj = use;
                }
                else if (tokenId == TokenId.Set)
                {
                    if (!ParseSetStatement(out var set))
                    {
                        return false;
                    }
                    obj = set;
                }
                else if (tokenId == TokenId.Bulk)
                {
                    if (!ParseBulkInsertStatement(out var bulkInsert))
                    {
                        return false;
                    }
                    obj = bulkInsert;
                }
                else if (tokenId == TokenId.Declare)
                {
                    if (!ParseDeclareStatement(out var declare))
                    {
                        return false;
                    }
                    obj = declare;
                }
                else if (tokenId == TokenId.If)
                {
                    if (!ParseIfStatement(out var ifStatement))
                    {
                        return false;
                    }
                    obj = ifStatement;
                }
                else if (tokenId == TokenId.Print)
                {
                    if (!ParsePrintStatement(out StatementList print))
                    {
                        return false;
                    }
                    obj = print;
                }
                else if (tokenId == TokenId.Open)
                {
                    if (!ParseOpenStatement(out var open))
                    {
                        return false;
                    }
                    obj = open;
                }
                else if (tokenId == TokenId.Fetch)
                {
                    if (!ParseFetchStatement(out var fetch))
                    {
                        return false;
                    }
                    obj = fetch;
                }
                else if (tokenId == TokenId.Deallocate)
                {
                    if (!ParseDeallocateStatement(out ComparisonStatement deallocate))
                    {
                        return false;
                    }
                    obj = deallocate;
                }
                else if (tokenId == TokenId.Close)
                {
                    if (!ParseCloseStatement(out var close))
                    {
                        return false;
                    }
                    obj = close;
                }
                else if (tokenId == TokenId.While)
                {
                    if (!ParseWhileStatement(out var whileStatement))
                    {
                        return false;
                    }
                    obj = whileStatement;
                }
                else if (tokenId == TokenId.Break)
                {
                    if (!ParseBreakStatement(out PlainStatement2? breakStatement))
                    {
                        return false;
                    }
                    obj = breakStatement;
                }
                else if (tokenId == TokenId.Continue)
                {
                    if (!ParseContinueStatement(out var continueStatement))
                    {
                        return false;
                    }
                    obj = continueStatement;
                }
                else if (tokenId == TokenId.Return)
                {
                    if (!ParseReturnStatement(out var returnStatement))
                    {
                        return false;
                    }
                    obj = returnStatement;
                }
                else if (tokenId == TokenId.Alter)
                {
                    if (!ParseAlterStatement(out var alter))
                    {
                        return false;
                    }
                    obj = alter;
                }
                else if (tokenId == TokenId.Raiserror)
                {
                    if (!RaiseErrorLegacyStatement(out var raiseError))
                    {
                        return false;
                    }
                    obj = raiseError;
                }
                else if (tokenId == TokenId.Go)
                {
                    if (!ParseGoStatement(out var go))
                    {
                        return false;
                    }
                    obj = go;
                }
                else if (tokenId == TokenId.Goto)
                {
                    if (!ParseGotoStatement(out ExpressionStatement3 gotoStatement))
                    {
                        return false;
                    }
                    obj = gotoStatement;
                }
                else if (tokenId == TokenId.Begin)
                {
                    // BEGIN is consumed first so that the switch can look at the word after it.
                    // CONVERSATION, DIALOG and DISTRIBUTED get their own parsers, and anything
                    // else is tried as a block.
                    Advance();
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Conversation:
                            if (!ParseBeginConversation(out var beginConversation))
                            {
                                return false;
                            }
                            obj = beginConversation;
                            break;
                        case TokenId.Dialog:
                            if (!ParseBeginDialog(out var beginDialog))
                            {
                                return false;
                            }
                            obj = beginDialog;
                            break;
                        case TokenId.Distributed:
                            if (!TransactionStatement(out var beginDistributed))
                            {
                                return false;
                            }
                            obj = beginDistributed;
                            break;
                        default:
                            {
                                var lookAheadToken = LookAheadToken;
                                // A block is accepted only if the token after BEGIN has a non-zero
                                // entry in StatementStartTokens, or is an identifier for which
                                // HasNoTrailingStatement holds. Otherwise the statement fails with
                                // BEGIN already consumed, and ParseStatementBatch resumes from the
                                // token after it.
                                if (StatementStartTokens[(int)lookAheadToken.Id] == 0 && !(AheadIsTokenSequence(TokenId.Identifier) && HasNoTrailingStatement()))
                                {
                                    return false;
                                }

                                if (!ParseBlockStatement(out var block))
                                {
                                    return false;
                                }
                                obj = block;
                                break;
                            }
                    }
                }
                else if (tokenId == TokenId.Send)
                {
                    if (!ParseSendStatement(out var send))
                    {
                        return false;
                    }
                    obj = send;
                }
                else if (tokenId == TokenId.Commit)
                {
                    if (!ParseCommitStatement(out var commit))
                    {
                        return false;
                    }
                    obj = commit;
                }
                else if (tokenId == TokenId.Rollback)
                {
                    if (!TransactionStatement(out var rollback))
                    {
                        return false;
                    }
                    obj = rollback;
                }
                else if (tokenId == TokenId.Grant)
                {
                    if (!ParseGrantStatement(out var grant))
                    {
                        return false;
                    }
                    obj = grant;
                }
                else if (tokenId == TokenId.Deny)
                {
                    if (!ParseDenyStatement(out var deny))
                    {
                        return false;
                    }
                    obj = deny;
                }
                else if (tokenId == TokenId.Revoke)
                {
                    if (!ParseRevokeStatement(out var revoke))
                    {
                        return false;
                    }
                    obj = revoke;
                }
                else if (tokenId == TokenId.Reconfigure)
                {
                    if (!ParseReconfigureStatement(out var reconfigure))
                    {
                        return false;
                    }
                    obj = reconfigure;
                }
                else if (tokenId == TokenId.Checkpoint)
                {
                    if (!MatchCheckpointStatement(out var checkpoint))
                    {
                        return false;
                    }
                    obj = checkpoint;
                }
                else if (tokenId == TokenId.Restore)
                {
                    if (!ParseRestoreStatement(out var restore))
                    {
                        return false;
                    }
                    obj = restore;
                }
                else if (tokenId == TokenId.Revert)
                {
                    if (!ParseRevertStatement(out var revert))
                    {
                        return false;
                    }
                    obj = revert;
                }
                else if (tokenId == TokenId.Waitfor)
                {
                    if (!ParseWaitForStatement(out var waitFor))
                    {
                        return false;
                    }
                    obj = waitFor;
                }
                else if (tokenId == TokenId.Truncate)
                {
                    if (!ParseTruncateStatement(out var truncate))
                    {
                        return false;
                    }
                    obj = truncate;
                }
                else if (tokenId == TokenId.Save)
                {
                    if (!ParseSaveStatement(out var save))
                    {
                        return false;
                    }
                    obj = save;
                }
                else if (tokenId == TokenId.Dbcc)
                {
                    if (!ParseDbccStatement(out var dbcc))
                    {
                        return false;
                    }
                    obj = dbcc;
                }
                else if (tokenId == TokenId.Throw)
                {
                    if (!ParseThrowStatement(out var throwStatement))
                    {
                        return false;
                    }
                    obj = throwStatement;
                }
                else if (tokenId == TokenId.Enable)
                {
                    if (!ParseTriggerStatement(out TriggerStatement enable))
                    {
                        return false;
                    }
                    obj = enable;
                }
                else if (tokenId == TokenId.Disable)
                {
                    if (!ParseTriggerStatement(out TriggerStatement disable))
                    {
                        return false;
                    }
                    obj = disable;
                }
                else if (tokenId == TokenId.Semicolon)
                {
                    // A lone semicolon becomes an EmptyStatement spanning that semicolon. Because
                    // it is consumed here, the trailing-semicolon check at the end can still
                    // absorb a second one. For example, ;; yields one EmptyStatement whose
                    // EndOffset is that of the second semicolon.
                    Advance();
                    var token = Token;
                    obj = new EmptyStatement(token.TextRange);
                }
                else if (tokenId == TokenId.OpenParen)
                {
                    if (!ParseParenthesizedStatement(out var parenthesized))
                    {
                        return false;
                    }
                    obj = parenthesized;
                }
                else if (tokenId == TokenId.Setuser)
                {
                    if (!ParseSetUserStatement(out var setUser))
                    {
                        return false;
                    }
                    obj = setUser;
                }
                else if (tokenId == TokenId.Backup)
                {
                    if (!ParseBackupStatement(out var backup))
                    {
                        return false;
                    }
                    obj = backup;
                }
                else if (tokenId == TokenId.Kill)
                {
                    // KILL is consumed first. QUERY and STATS select dedicated parsers, and every
                    // other following token falls to the general KILL form.
                    Advance();
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Query:
                            if (!ParseKillQueryNotification(out var killQuery))
                            {
                                return false;
                            }
                            obj = killQuery;
                            break;
                        case TokenId.Stats:
                            if (!ParseKillStatsStatement(out var killStats))
                            {
                                return false;
                            }
                            obj = killStats;
                            break;
                        default:
                            {
                                var lookAheadToken = LookAheadToken;
                                // The general KILL form needs the next token either to have a
                                // non-zero entry in KillTargetTokens or to pass one of the five
                                // lookahead tests. If none holds, the statement fails with KILL
                                // already consumed.
                                if (KillTargetTokens[(int)lookAheadToken.Id] == 0 && !AheadIsIdentifier() && !AheadIsTableFunctionCall() && !AheadIsExpressionStart() && !AheadIsStatementKeyword() && !AheadIsRankingFunctionCall())
                                {
                                    return false;
                                }

                                if (!ParseKillStatement(out var kill))
                                {
                                    return false;
                                }
                                obj = kill;
                                break;
                            }
                    }
                }
                else if (tokenId == TokenId.Shutdown)
                {
                    if (!ParseOptionalWith(out var shutdown))
                    {
                        return false;
                    }
                    obj = shutdown;
                }
                else if (AheadIsTokenSequence(TokenId.End) && AheadTwoIs(TokenId.Conversation))
                {
                    // END starts a statement here only when CONVERSATION follows it. A bare END is
                    // left unconsumed, which matches the stop test in ParseStatementBatch and the
                    // loop condition in ParseStatementsUntilGo.
                    if (!ParseEndConversation(out var endConversation))
                    {
                        return false;
                    }
                    obj = endConversation;
                }
                else if (AheadIsTokenSequence(TokenId.Identifier) && HasNoTrailingStatement())
                {
                    // Tried only after every keyword branch has failed, so an identifier-led
                    // statement is considered only when no keyword matched.
                    if (!ParseImplicitExecuteStatement(out var implicitExecute))
                    {
                        return false;
                    }
                    obj = implicitExecute;
                }
                else
                {
                    // Last-resort switch for ADD and GET. Any other token fails the statement with
                    // nothing consumed, and that is the case ParseStatementBatch recovers from by
                    // skipping.
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Add:
                            if (!ParseAddStatement(out var ret3))
                            {
                                return false;
                            }

                            obj = ret3;
                            break;
                        case TokenId.Get:
                            if (!ParseGetConversationGroupStatement(out var getConversationGroup))
                            {
                                return false;
                            }
                            obj = getConversationGroup;
                            break;
                        default:
                            return false;
                    }
                }
            }
        }

        // At most one trailing semicolon is absorbed into the statement, so the statement's
        // EndOffset includes it. For example, for DECLARE @x int; the node ends at the semicolon
        // rather than at int.
        if (GetLookAheadTokenKind() == TokenId.Semicolon)
        {
            Advance();
        }

        // obj is non-null here because every path that reaches this point either returned false or
        // assigned a sub-parser's result. This relies on each sub-parser leaving a non-null node
        // whenever it returns true. EndOffset is rewritten from the last consumed token, which
        // overrides any value the sub-parser set so that a swallowed semicolon is covered.
        obj!.StartOffset = startOffset;
        obj.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Collects statements until the tokens run out or a boundary appears, and always returns true
    /// because parse failures are recovered from, not propagated. A failed ParseStatement does not
    /// rewind, so skipping starts wherever that attempt stopped, not at the statement's first
    /// token.
    /// </summary>
    private bool ParseStatementBatch(out System.Collections.Generic.List<Statement> statements)
    {
        // Sync-on-error: an unrecognized token has no match in the grammar, but
        // rather than aborting the whole batch, skip the token and resume parsing.

        statements = [];

        // Both counters start at -1 and are threaded by reference through SkipUnrecognizedToken
        // and FlushErrors. Those two calls are the only code here that can change them.
        int batchErrorFrom = -1;
        int batchErrorCount = -1;

        // The loop ends only when IsAtEnd becomes true, a boundary is hit, or progress is made. If
        // ParseStatement fails, progress therefore depends on SkipUnrecognizedToken advancing the
        // position.
        while (!IsAtEnd)
        {
            // Stop at the end of the batch, at an END that does not end a conversation,
            // or at a nested CREATE PROCEDURE/FUNCTION/TRIGGER.
            if (AheadIsTokenSequence(TokenId.Go) ||
                (AheadIsTokenSequence(TokenId.End) && !AheadTwoIs(TokenId.Conversation)) ||
                (AheadIsTokenSequence(TokenId.Create) && AheadSecondIsAnyOf(new[] { TokenId.Procedure, TokenId.Function, TokenId.Trigger })))
            {
                // The boundary token is left unconsumed for the caller. For example, with CREATE
                // PROCEDURE ahead, the caller still sees CREATE as the next token. An END followed
                // by CONVERSATION is not a boundary and is parsed as a statement.
                break;
            }

            if (ParseStatement(out Statement? statement))
            {
                statements.Add(statement!);
                // Called after each successful statement and once more after the loop. Any state
                // gathered by SkipUnrecognizedToken is therefore handed to FlushErrors before
                // parsing moves past the next good statement.
                FlushErrors(CompilationUnit, ref batchErrorFrom, ref batchErrorCount);
                continue;
            }

            // Reached only when ParseStatement returned false. The loop then retries
            // ParseStatement at the new position, so a run of unknown tokens is skipped one call
            // at a time until something parses.
            SkipUnrecognizedToken(ref batchErrorFrom, ref batchErrorCount);
        }

        FlushErrors(CompilationUnit, ref batchErrorFrom, ref batchErrorCount);
        // Always true, even for an empty batch or a batch made only of skipped tokens.
        return true;
    }

    /// <summary>
    /// Parses statements until END is the next token and leaves END unconsumed for the caller.
    /// Unlike ParseStatementBatch, it has no recovery: the first failed statement fails the whole
    /// list. If END is already ahead, the list is empty and the result is true.
    /// </summary>
    private bool ParseStatementsUntilGo(out System.Collections.Generic.List<Statement> statements)
    {
        statements = [];
        while (!AheadIsTokenSequence(TokenId.End))
        {
            if (!ParseStatement(out Statement? statement))
            {
                return false;
            }
            statements.Add(statement!);
        }
        return true;
    }

    /// <summary>
    /// Parses a keyword, then ( expr , expr ), then an optional WITHIN clause. The leading token is
    /// consumed by Advance without a kind check, so the caller must have dispatched on it already.
    /// The node's text range starts at that token.
    /// </summary>
    private bool ParseStringAggFunction(out BinaryConditionNode obj)
    {
        obj = new BinaryConditionNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        if (!ParseOrExpression(out var left))
        {
            return false;
        }
        obj.Left = left;
        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }
        if (!ParseOrExpression(out var right))
        {
            return false;
        }
        obj.Right = right;
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        // WITHIN after the closing parenthesis is handed to ParseWithinGroupClause and stored as
        // Operator. Without it, Operator is not assigned here.
        if (GetLookAheadTokenKind() == TokenId.Within)
        {
            if (!ParseWithinGroupClause(out var withinGroup))
            {
                return false;
            }
            obj.Operator = withinGroup;
        }
        obj.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes one token without checking its kind, wraps its text and range, and never fails. Any
    /// kind check must therefore happen in the caller, as ParseVariableOrString does. Where a
    /// caller skips the check, whatever token is in that position is wrapped as the literal.
    /// </summary>
    private bool ParseStringLiteral(out QuotedStringLiteral obj)
    {
        Advance();
        // TokenText and Token refer to the token just consumed, so the Advance above must come
        // first.
        obj = new QuotedStringLiteral(TokenText, Token.TextRange);
        obj.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts only a local-variable token, parsed via ParseTextKeyword, or a string literal. Any
    /// other token fails with nothing consumed. This supplies every date operand in
    /// ParseSystemTimeClause.
    /// </summary>
    private bool ParseVariableOrString(out SqlExpression? obj)
    {
        obj = null;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.LocalVar:
                {
                    if (!ParseTextKeyword(out var variable))
                    {
                        return false;
                    }
                    obj = variable;
                    break;
                }
            case TokenId.StringLiteral:
                {
                    if (!ParseStringLiteral(out QuotedStringLiteral stringLiteral))
                    {
                        return false;
                    }
                    obj = stringLiteral;
                    break;
                }
            default:
                return false;
        }
        obj!.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a keyword, then ( expr , expr [, expr] ), then an optional [AS] alias; the leading
    /// token is consumed unchecked. A comma after the second argument signals the optional third.
    /// For example, X(t, c) AS ft fills First, Second and Fourth, while X(t, c, 10) fills First,
    /// Second and Third.
    /// </summary>
    private bool ParseFullTextTableReference(out AssignmentNode3 obj)
    {
        obj = new AssignmentNode3(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        if (!ParseOrExpression(out var first))
        {
            return false;
        }
        obj.First = first;
        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }
        if (!ParseOrExpression(out var second))
        {
            return false;
        }
        obj.Second = second;
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrExpression(out var third))
            {
                return false;
            }
            obj.Third = third;
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        // An alias may follow with or without AS. Once AS is consumed, a name accepted by
        // ParseIdentifier2 is required, otherwise the whole reference fails.
        if (GetLookAheadTokenKind() == TokenId.As || AheadIsIdentifier())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }
            if (!ParseIdentifier2(out var alias))
            {
                return false;
            }
            obj.Fourth = alias;
        }
        obj.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a query expression and then, in fixed order, an optional ORDER BY, any number of set
    /// operators, and an optional FOR clause. Because ORDER BY is tested before the set-operator
    /// loop, only an ORDER BY that directly follows the first query expression lands in Clause.
    /// </summary>
    private bool ParseQueryTail(out QueryExpressionNode obj)
    {
        obj = new QueryExpressionNode(LookAheadToken.TextRange);
        if (!ParseQueryExpression(out var body))
        {
            return false;
        }
        obj.Body = body;
        if (GetLookAheadTokenKind() == TokenId.Order)
        {
            if (!ParseOrderByClause(out var orderBy))
            {
                return false;
            }
            obj.Clause = orderBy;
        }
        // SetOperatorTokens is indexed by token id. Each non-zero entry for the lookahead triggers
        // another ParseSetOperator call, and the results are appended to Items in source order.
        while (SetOperatorTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseSetOperator(out var setOperator))
            {
                return false;
            }
            obj.Items.Add(setOperator);
        }
        // FOR alone is not enough: the token after it must be BROWSE, JSON or XML. For example,
        // FOR XML goes to ParseForClause, while FOR UPDATE leaves FOR unconsumed for the caller.
        bool hasForClause = AheadIsTokenSequence(TokenId.For);
        if (hasForClause)
        {
            // Peeks at the token after FOR without consuming anything, so FOR stays ahead if the
            // test fails.
            var next = (TokenId)GetLookAheadTokenId(1);
            hasForClause = next == TokenId.Browse || next == TokenId.Json || next == TokenId.Xml;
        }
        if (hasForClause)
        {
            if (!ParseForClause(out var forClause))
            {
                return false;
            }
            obj.Modifier = forClause;
        }
        obj.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one NAME = value symmetric-key option and records which option it was through
    /// SetKeyOptionType. KEY_SOURCE, IDENTITY_VALUE and PROVIDER_KEY_NAME take a string literal,
    /// stored in Option3, Option1 and Option2 respectively. ALGORITHM takes a name stored in
    /// KeyName. Any other leading token fails with nothing consumed.
    /// </summary>
    private bool ParseSymmetricKeyOption(out SymmetricKeyStatement obj)
    {
        obj = new SymmetricKeyStatement(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Key_Source:
                {
                    Advance();
                    // The option type is set before = is checked, so a node returned from a failed
                    // parse already carries its type.
                    obj.SetKeyOptionType(SymmetricKeyOptionType.KeySource);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseStringLiteral(out QuotedStringLiteral stringLiteral))
                    {
                        return false;
                    }
                    obj.Option3 = stringLiteral;
                    break;
                }
            case TokenId.Algorithm:
                {
                    Advance();
                    obj.SetKeyOptionType(SymmetricKeyOptionType.Algorithm);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseEncryptionAlgorithm(out var algorithmName))
                    {
                        return false;
                    }
                    obj.KeyName = algorithmName;
                    break;
                }
            case TokenId.Identity_Value:
                {
                    Advance();
                    obj.SetKeyOptionType(SymmetricKeyOptionType.IdentityValue);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseStringLiteral(out QuotedStringLiteral stringLiteral))
                    {
                        return false;
                    }
                    obj.Option1 = stringLiteral;
                    break;
                }
            case TokenId.Provider_Key_Name:
                {
                    Advance();
                    obj.SetKeyOptionType(SymmetricKeyOptionType.ProviderKeyName);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseStringLiteral(out QuotedStringLiteral stringLiteral))
                    {
                        return false;
                    }
                    obj.Option2 = stringLiteral;
                    break;
                }
            case TokenId.Creation_Disposition:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    // After CREATION_DISPOSITION =, only CREATE_NEW or OPEN_EXISTING is accepted.
                    // Any other token fails the option after the = has been consumed.
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Create_New:
                            Advance();
                            break;
                        case TokenId.Open_Existing:
                            Advance();
                            break;
                        default:
                            return false;
                    }
                    break;
                }
            default:
                return false;
        }

        obj.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one of five temporal query forms: AS OF x, FROM x TO y, BETWEEN x AND y, CONTAINED IN
    /// (x, y), or ALL. Each operand is a local variable or a string literal. The form is recorded
    /// with SetPeriodType, and the operands go to form-specific fields, so consumers must read the
    /// fields that match the period type.
    /// </summary>
    private bool ParseSystemTimeClause(out SystemTimePeriod obj)
    {
        obj = new SystemTimePeriod(this.LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.As:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Of))
                    {
                        return false;
                    }
                    if (!ParseVariableOrString(out var dateExpression))
                    {
                        return false;
                    }
                    // AS OF stores its single operand in StartColumn.
                    obj.StartColumn = dateExpression;
                    obj.SetPeriodType(SystemTimeType.AsOf);
                    break;
                }
            case TokenId.From:
                {
                    Advance();
                    if (!ParseVariableOrString(out var dateExpression))
                    {
                        return false;
                    }
                    // FROM x TO y stores x in PeriodStart and y in PeriodEnd.
                    obj.PeriodStart = dateExpression;
                    if (!TryConsumeToken(TokenId.To))
                    {
                        return false;
                    }
                    if (!ParseVariableOrString(out var dateExpression2))
                    {
                        return false;
                    }
                    obj.PeriodEnd = dateExpression2;
                    obj.SetPeriodType(SystemTimeType.FromTo);
                    break;
                }
            case TokenId.Between:
                {
                    Advance();
                    if (!ParseVariableOrString(out var dateExpression))
                    {
                        return false;
                    }
                    // BETWEEN uses different fields from FROM ... TO. For example, BETWEEN @a AND
                    // @b sets EndColumn to @a and RetentionPeriod to @b.
                    obj.EndColumn = dateExpression;
                    if (!TryConsumeToken(TokenId.And))
                    {
                        return false;
                    }
                    if (!ParseVariableOrString(out var dateExpression2))
                    {
                        return false;
                    }
                    obj.RetentionPeriod = dateExpression2;
                    obj.SetPeriodType(SystemTimeType.Between);
                    break;
                }
            case TokenId.Contained:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.In))
                    {
                        return false;
                    }
                    obj.SetPeriodType(SystemTimeType.ContainedIn);
                    if (!TryConsumeToken(TokenId.OpenParen))
                    {
                        return false;
                    }
                    if (!ParseVariableOrString(out var dateExpression))
                    {
                        return false;
                    }
                    // CONTAINED IN (x, y) stores x in HistoryTable and y in PeriodName. The period
                    // type is already set at this point, so a failure inside the parentheses still
                    // returns a typed node.
                    obj.HistoryTable = dateExpression;
                    if (!TryConsumeToken(TokenId.Comma))
                    {
                        return false;
                    }
                    if (!ParseVariableOrString(out var dateExpression2))
                    {
                        return false;
                    }
                    obj.PeriodName = dateExpression2;
                    if (!TryConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                    break;
                }
            case TokenId.All:
                {
                    Advance();
                    // ALL takes no operands, so only the period type is set.
                    obj.SetPeriodType(SystemTimeType.All);
                    break;
                }
            default:
                return false;
        }
        obj.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one temporal-table option. DATA_CONSISTENCY_CHECK = ON|OFF goes into Range.
    /// HISTORY_RETENTION_PERIOD = n unit goes into End plus a period unit. HISTORY_TABLE = name
    /// goes into Start. Any other leading token fails with nothing consumed. ParseSystemVersioning
    /// calls this once per comma-separated entry.
    /// </summary>
    private bool ParseTemporalTableOption(out PeriodDefinition obj)
    {
        obj = new PeriodDefinition(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Data_Consistency_Check:
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOnOffOption(out var onOff))
                {
                    return false;
                }
                obj.Range = onOff;
                break;
            case TokenId.History_Retention_Period:
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.IntegerLiteral:
                        {
                            // The count is parsed through ParseKeyword as a NumericLiteral, and a
                            // singular or plural unit must follow it. For example, 6 MONTHS sets
                            // End to 6 and the unit to Months. A number with no recognised unit
                            // fails the option.
                            if (!ParseKeyword(out NumericLiteral? number))
                            {
                                return false;
                            }
                            obj.End = number;
                            switch (GetLookAheadTokenKind())
                            {
                                case TokenId.Day:
                                    Advance();
                                    obj.SetPeriodUnit(PeriodUnit.Day);
                                    break;
                                case TokenId.Days:
                                    Advance();
                                    obj.SetPeriodUnit(PeriodUnit.Days);
                                    break;
                                case TokenId.Week:
                                    Advance();
                                    obj.SetPeriodUnit(PeriodUnit.Week);
                                    break;
                                case TokenId.Weeks:
                                    Advance();
                                    obj.SetPeriodUnit(PeriodUnit.Weeks);
                                    break;
                                case TokenId.Month:
                                    Advance();
                                    obj.SetPeriodUnit(PeriodUnit.Month);
                                    break;
                                case TokenId.Months:
                                    Advance();
                                    obj.SetPeriodUnit(PeriodUnit.Months);
                                    break;
                                case TokenId.Year:
                                    Advance();
                                    obj.SetPeriodUnit(PeriodUnit.Year);
                                    break;
                                case TokenId.Years:
                                    Advance();
                                    obj.SetPeriodUnit(PeriodUnit.Years);
                                    break;
                                default:
                                    return false;
                            }

                            break;
                        }
                    case TokenId.Infinite:
                        Advance();
                        break;
                    default:
                        return false;
                }

                break;
            case TokenId.History_Table:
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // The history table may be a multi-part name such as dbo.History.
                if (!ParseMultiPartIdentifier(out var historyTable))
                {
                    return false;
                }
                obj.Start = historyTable;
                break;
            default:
                return false;
        }

        obj.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses SYSTEM_VERSIONING = OFF, or = ON with an optional parenthesized option list; the
    /// leading token is consumed unchecked. Options are added to Items in order, so Items stays
    /// empty for OFF and for ON without parentheses.
    /// </summary>
    private bool ParseSystemVersioning(out ItemListNode7 obj)
    {
        obj = new ItemListNode7(this.LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Off:
                Advance();
                break;
            case TokenId.On:
                {
                    Advance();
                    // Optional parenthesized, comma-separated list of temporal table options.
                    if (GetLookAheadTokenKind() == TokenId.OpenParen)
                    {
                        // Once ( is seen, at least one option is required, so an empty () fails.
                        // Entries are comma-separated, and a trailing comma fails because another
                        // option is then expected. For example, ON (HISTORY_TABLE = dbo.H,
                        // DATA_CONSISTENCY_CHECK = ON) adds two items.
                        Advance();
                        if (!ParseTemporalTableOption(out var firstOption))
                        {
                            return false;
                        }
                        obj.Items.Add(firstOption);
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            if (!ParseTemporalTableOption(out var nextOption))
                            {
                                return false;
                            }
                            obj.Items.Add(nextOption);
                        }
                        if (!TryConsumeToken(TokenId.CloseParen))
                        {
                            return false;
                        }
                    }

                    break;
                }
            default:
                return false;
        }
        obj.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an optional CONSTRAINT name followed by a PRIMARY KEY, UNIQUE, CHECK or FOREIGN KEY
    /// constraint. It sets the constraint type and fills fields by kind. PRIMARY KEY and UNIQUE use
    /// Columns for keys, ClauseItems for index options, ThirdOption for FILLFACTOR and FourthOption
    /// for the ON clause. CHECK uses FirstOption, and FOREIGN KEY uses SecondOption. The node's
    /// range starts at CONSTRAINT when it is present.
    /// </summary>
    private bool ParseTableConstraint(out OptionedNode obj)
    {
        obj = new OptionedNode(LookAheadToken.TextRange);
        // The name is optional. When it is absent, Expression is not assigned here.
        if (GetLookAheadTokenKind() == TokenId.Constraint)
        {
            Advance();
            if (!ParseMultiPartIdentifier(out var constraintName))
            {
                return false;
            }
            obj.Expression = constraintName;
        }

        TokenId tokenId = GetLookAheadTokenKind();
        if (tokenId == TokenId.Primary || tokenId == TokenId.Unique)
        {
            if (tokenId == TokenId.Primary)
            {
                Advance();
                // PRIMARY must be followed by KEY, whereas UNIQUE stands alone.
                if (!TryConsumeToken(TokenId.Key))
                {
                    return false;
                }
                obj.SetConstraintType(TableConstraintType.PrimaryKey);
            }
            else
            {
                Advance();
                obj.SetConstraintType(TableConstraintType.UniqueKey);
            }

            tokenId = GetLookAheadTokenKind();
            // CLUSTERED sets the flag to true and NONCLUSTERED sets it to false. When neither
            // appears, SetFlag is not called and the node keeps whatever value it was constructed
            // with.
            if (tokenId == TokenId.Clustered)
            {
                Advance();
                obj.SetFlag(true);
            }
            else if (tokenId == TokenId.Nonclustered)
            {
                Advance();
                obj.SetFlag(false);
            }

            // The parenthesized column list is mandatory and must be non-empty. For example, (Id,
            // Name) adds two sort keys to Columns.
            if (!TryConsumeToken(TokenId.OpenParen))
            {
                return false;
            }
            if (!ParseSortKey(out var firstColumn))
            {
                return false;
            }
            obj.Columns.Add(firstColumn);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseSortKey(out var nextColumn))
                {
                    return false;
                }
                obj.Columns.Add(nextColumn);
            }
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }

            // WITH must be followed by either a parenthesized index-option list, which goes into
            // ClauseItems, or FILLFACTOR = n. Anything else fails the constraint after WITH has
            // been consumed. For example, WITH FILLFACTOR = 80 stores 80 in ThirdOption.
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                Advance();
                tokenId = GetLookAheadTokenKind();
                if (tokenId == TokenId.OpenParen)
                {
                    Advance();
                    if (!ParseIndexDefinition(out IndexDefinition firstIndexOption))
                    {
                        return false;
                    }
                    obj.ClauseItems.Add(firstIndexOption);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseIndexDefinition(out IndexDefinition nextIndexOption))
                        {
                            return false;
                        }
                        obj.ClauseItems.Add(nextIndexOption);
                    }
                    if (!TryConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                }
                else if (tokenId == TokenId.Fillfactor)
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }
                    if (!ParseKeyword(out NumericLiteral? fillFactor))
                    {
                        return false;
                    }
                    obj.ThirdOption = fillFactor;
                }
                else
                {
                    return false;
                }
            }

            // ON is not advanced here, so ParseKeyReference is called with ON still ahead.
            if (GetLookAheadTokenKind() == TokenId.On)
            {
                if (!ParseKeyReference(out var onClause))
                {
                    return false;
                }
                obj.FourthOption = onClause;
            }
        }
        else if (tokenId == TokenId.Check)
        {
            // CHECK is not consumed here, and ParseCheckConstraint is called with it ahead. The
            // type is set only after a successful parse, unlike PRIMARY KEY and UNIQUE, which set
            // it as soon as the keyword matches.
            if (!ParseCheckConstraint(out var check))
            {
                return false;
            }
            obj.FirstOption = check;
            obj.SetConstraintType(TableConstraintType.Check);
        }
        else if (tokenId == TokenId.Foreign)
        {
            // FOREIGN is likewise left ahead for ParseForeignKeyConstraint, and the type is set
            // only after that parse succeeds.
            if (!ParseForeignKeyConstraint(out var foreignKey))
            {
                return false;
            }
            obj.SecondOption = foreignKey;
            obj.SetConstraintType(TableConstraintType.ForeignKey);
        }
        else
        {
            // Any other token after the optional name fails the constraint. If a CONSTRAINT name
            // was parsed, those tokens stay consumed.
            return false;
        }

        obj.EndOffset = Token.EndOffset;
        return true;
    }
}
