/*
 * Turns a token stream into statement nodes. ParseStatement looks at the lookahead token, and
 * sometimes the one after it, to pick one statement-specific parser. It then consumes an optional
 * semicolon and stamps the node's start and end offsets. ParseStatementList drives it across a
 * batch, stopping at GO, END or CREATE PROCEDURE/FUNCTION/TRIGGER and collecting unparsable
 * stretches for error reporting, while ParseBatchStatements reads up to END and fails on the first
 * bad statement. The clause methods share one pattern: build the node from the lookahead token's
 * range, consume tokens in a fixed order, return false once an expected token or sub-clause is
 * missing, and set EndOffset from the last consumed token.
 */
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Parses one statement from the lookahead token and returns false when no branch matches or
    /// the chosen sub-parser fails, in which case statement is always null. In most branches this
    /// method does not consume the leading keyword, so the called parser sees that keyword as its
    /// own lookahead. Only BEGIN, KILL and a lone semicolon are advanced past here.
    /// </summary>
    private bool ParseStatement(out Statement statement)
    {
        statement = null;

        // Captured before any token is consumed, so the span starts at the first keyword even for
        // BEGIN and KILL, whose keyword is consumed below before their sub-parser runs.
        var startOffset = LookAheadToken.StartOffset;

        // A leading WITH is checked first, so any statement that starts with WITH goes to
        // ParseWithStatement whatever keyword follows it.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            if (!ParseWithStatement(out Statement withStatement))
                return false;
            statement = withStatement;
        }
        else if (AheadIsTokenSequence(TokenId.Select) || AheadIsTokenSequence(TokenId.OpenParen, TokenId.Select))
        {
            // Reached for SELECT or for '(' directly followed by SELECT. The two-token check sends
            // a parenthesized SELECT here before the later '(' case, which would otherwise pass it
            // to ParseParenthesizedStatement.
            if (!ParseSelectStatement(out SelectStatement select))
                return false;
            statement = select;
        }
        else if (AheadIsTokenSequence(TokenId.Update, TokenId.Statistics))
        {
            // UPDATE STATISTICS is matched as a two-token sequence before the switch, because the
            // UPDATE case below would otherwise send it to ParseUpdateStatement.
            if (!ParseTableSourceWithHints(out ContainerStatement updateStatistics))
                return false;
            statement = updateStatistics;
        }
        else
        {
            // The remaining statements are chosen by the single lookahead token; each branch
            // assigns statement only after its sub-parser has succeeded.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Update:
                    if (!ParseUpdateStatement(out UpdateStatement2 update))
                        return false;
                    statement = update;
                    break;

                case TokenId.Insert:
                    if (!ParseInsertStatement(out InsertStatement insert))
                        return false;
                    statement = insert;
                    break;

                case TokenId.Delete:
                    if (!ParseDeleteStatement(out DeleteStatement delete))
                        return false;
                    statement = delete;
                    break;

                case TokenId.Merge:
                    if (!ParseMergeStatement(out MergeStatement8 merge))
                        return false;
                    statement = merge;
                    break;

                case TokenId.LabelName:
                    if (!ParseSuffixedIdentifier(out SingleChildStatement4 label))
                        return false;
                    statement = label;
                    break;

                case TokenId.Drop:
                    if (!ParseDropStatement(out Statement drop))
                        return false;
                    statement = drop;
                    break;

                case TokenId.Create:
                    if (!TryParseCreateStatement(out Statement create))
                        return false;
                    statement = create;
                    break;

                default:
                    // EXEC and EXECUTE both go to ParseExecuteStatement and produce an
                    // ExecuteAsStatement.
                    if (GetLookAheadTokenKind() == TokenId.Exec || GetLookAheadTokenKind() == TokenId.Execute)
                    {
                        if (!ParseExecuteStatement(out ExecuteAsStatement execute))
                            return false;
                        statement = execute;
                    }
                    else
                    {
                        // Second-level dispatch for all other leading keywords. Its default branch
                        // handles END CONVERSATION and a bare identifier, and returns false for
                        // anything else.
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.Use:
                                if (!ParseKeywordStatement(out TableActionStatement use))
                                    return false;
                                statement = use;
                                break;

                            case TokenId.Set:
                                if (!ParseSetStatement(out WrapperStatementNode setStatement))
                                    return false;
                                statement = setStatement;
                                break;

                            case TokenId.Bulk:
                                if (!ParseBindingStatement(out BulkInsertStatement2 bulkInsert))
                                    return false;
                                statement = bulkInsert;
                                break;

                            case TokenId.Declare:
                                if (!ParseDeclareStatement(out DeclareVariableStatement declare))
                                    return false;
                                statement = declare;
                                break;

                            case TokenId.If:
                                if (!ParseIfStatement(out IfElseStatement ifStatement))
                                    return false;
                                statement = ifStatement;
                                break;

                            case TokenId.Print:
                                if (!ParseExpressionList(out StatementList print))
                                    return false;
                                statement = print;
                                break;

                            case TokenId.Open:
                                if (!ParseKeyStatement(out Statement open))
                                    return false;
                                statement = open;
                                break;

                            case TokenId.Fetch:
                                if (!ParseFetchClause(out FetchStatement fetch))
                                    return false;
                                statement = fetch;
                                break;

                            case TokenId.Deallocate:
                                if (!ParseVariableReference(out ComparisonStatement deallocate))
                                    return false;
                                statement = deallocate;
                                break;

                            case TokenId.Close:
                                if (!ParseCloseStatement(out Statement close))
                                    return false;
                                statement = close;
                                break;

                            case TokenId.While:
                                if (!ParseWhileStatement(out ConditionalStatement7 whileStatement))
                                    return false;
                                statement = whileStatement;
                                break;

                            case TokenId.Break:
                                if (!ParseBareKeywordClause(out PlainStatement2 breakStatement))
                                    return false;
                                statement = breakStatement;
                                break;

                            case TokenId.Continue:
                                if (!TryParseKeywordOnlyClause(out PlainStatement continueStatement))
                                    return false;
                                statement = continueStatement;
                                break;

                            case TokenId.Return:
                                if (!ParseParameterDeclaration(out SingleExpressionStatement returnStatement))
                                    return false;
                                statement = returnStatement;
                                break;

                            case TokenId.Alter:
                                if (!ParseAlterStatement(out Statement alter))
                                    return false;
                                statement = alter;
                                break;

                            case TokenId.Raiserror:
                                if (!ParseRaiseError(out RaiseErrorStatement raiseError))
                                    return false;
                                statement = raiseError;
                                break;

                            case TokenId.Go:
                                if (!ParseBareKeywordOption(out PassThroughStatement go))
                                    return false;
                                statement = go;
                                break;

                            case TokenId.Goto:
                                if (!ParseSingleIdentifier(out ExpressionStatement3 gotoStatement))
                                    return false;
                                statement = gotoStatement;
                                break;

                            case TokenId.Begin:
                                // BEGIN is consumed here, so the sub-parsers below start at the
                                // word after it, such as CONVERSATION, DIALOG or DISTRIBUTED. The
                                // statement's start offset still points at BEGIN because it was
                                // captured earlier.
                                Advance();
                                switch (GetLookAheadTokenKind())
                                {
                                    case TokenId.Conversation:
                                        if (!ParseBeginConversation(out ConditionalStatement8 beginConversation))
                                            return false;
                                        statement = beginConversation;
                                        break;

                                    case TokenId.Dialog:
                                        if (!ParseBeginDialog(out ConditionalRoutineStatement beginDialog))
                                            return false;
                                        statement = beginDialog;
                                        break;

                                    case TokenId.Distributed:
                                        if (!ParseOptionalVariable(out SingleExpressionStatement3 beginDistributed))
                                            return false;
                                        statement = beginDistributed;
                                        break;

                                    default:
                                        // Any other token after BEGIN is accepted only when
                                        // BeginStatementTokens has a non-zero entry at its token
                                        // id, or when it is an identifier and
                                        // HasNoTrailingStatement holds. The table is indexed by
                                        // the raw TokenId value, so it needs an entry for every
                                        // id.
                                        if (BeginStatementTokens[(int)LookAheadToken.Id] != 0 ||
                                            (AheadIsTokenSequence(TokenId.Identifier) && HasNoTrailingStatement()))
                                        {
                                            if (!ParseBeginStatement(out Statement begin))
                                                return false;
                                            statement = begin;
                                        }
                                        else
                                        {
                                            // The caller sees this failure with BEGIN already
                                            // consumed.
                                            return false;
                                        }
                                        break;
                                }
                                break;

                            case TokenId.Send:
                                if (!ParseSendStatement(out ConditionalListStatement send))
                                    return false;
                                statement = send;
                                break;

                            case TokenId.Commit:
                                if (!ParseCommitStatement(out CommitTransaction commit))
                                    return false;
                                statement = commit;
                                break;

                            case TokenId.Rollback:
                                if (!ParseFunctionCall(out PrintStatement rollback))
                                    return false;
                                statement = rollback;
                                break;

                            case TokenId.Grant:
                                if (!ParseGrantStatement(out PrivilegeStatement3 grant))
                                    return false;
                                statement = grant;
                                break;

                            case TokenId.Deny:
                                if (!ParseDenyStatement(out PrivilegeStatement2 deny))
                                    return false;
                                statement = deny;
                                break;

                            case TokenId.Revoke:
                                if (!ParseRevokeStatement(out GrantStatement3 revoke))
                                    return false;
                                statement = revoke;
                                break;

                            case TokenId.Reconfigure:
                                if (!ParseWithOption(out FlaggedStatement4 reconfigure))
                                    return false;
                                statement = reconfigure;
                                break;

                            case TokenId.Checkpoint:
                                if (!ParseCheckpoint(out CheckpointStatement checkpoint))
                                    return false;
                                statement = checkpoint;
                                break;

                            case TokenId.Restore:
                                if (!ParseRestoreStatement(out RestoreStatement restore))
                                    return false;
                                statement = restore;
                                break;

                            case TokenId.Revert:
                                if (!ParseNullLiteral(out EmptyStatementNode revert))
                                    return false;
                                statement = revert;
                                break;

                            case TokenId.Waitfor:
                                if (!ParseWaitForStatement(out WaitForStatement waitFor))
                                    return false;
                                statement = waitFor;
                                break;

                            case TokenId.Truncate:
                                if (!ParseTruncateStatement(out CompoundStatement2 truncate))
                                    return false;
                                statement = truncate;
                                break;

                            case TokenId.Save:
                                if (!ParseIdentityOption(out SingleChildStatement5 save))
                                    return false;
                                statement = save;
                                break;

                            case TokenId.Dbcc:
                                if (!ParseDbccStatement(out DbccStatement2 dbcc))
                                    return false;
                                statement = dbcc;
                                break;

                            case TokenId.Throw:
                                if (!ParseTripleArgumentClause(out DelimitedStatement throwStatement))
                                    return false;
                                statement = throwStatement;
                                break;

                            case TokenId.Enable:
                                if (!ParseCreateTriggerOn(out TriggerStatement4 enable))
                                    return false;
                                statement = enable;
                                break;

                            case TokenId.Disable:
                                if (!ParseTriggerEnableDisable(out TriggerStatement disable))
                                    return false;
                                statement = disable;
                                break;

                            case TokenId.Semicolon:
                                // A lone semicolon becomes an EmptyStatement built from that
                                // token's range. Because the trailing-semicolon check below also
                                // runs, ';;' yields one EmptyStatement whose end offset is at the
                                // second semicolon.
                                Advance();
                                Token semicolon = Token;
                                statement = new EmptyStatement(semicolon.TextRange);
                                break;

                            case TokenId.OpenParen:
                                // A '(' that is not followed by SELECT reaches this branch, since
                                // the parenthesized SELECT was taken earlier.
                                if (!ParseParenthesizedStatement(out WrapperStatement3 parenthesized))
                                    return false;
                                statement = parenthesized;
                                break;

                            case TokenId.Setuser:
                                if (!ParseStringLiteralOption(out StatementWithChild setUser))
                                    return false;
                                statement = setUser;
                                break;

                            case TokenId.Backup:
                                if (!ParseBackupStatement(out CompoundStatement5 backup))
                                    return false;
                                statement = backup;
                                break;

                            case TokenId.Kill:
                                // KILL is consumed before the inner switch so that QUERY and STATS
                                // are matched as the second word; the chosen parser starts after
                                // KILL.
                                Advance();
                                switch (GetLookAheadTokenKind())
                                {
                                    case TokenId.Query:
                                        if (!ParseKillQueryNotification(out RestoreOptionStatement killQuery))
                                            return false;
                                        statement = killQuery;
                                        break;

                                    case TokenId.Stats:
                                        if (!ParseNamedArgument(out WrapperStatement killStats))
                                            return false;
                                        statement = killStats;
                                        break;

                                    default:
                                        // Any other KILL target is accepted if KillTargetTokens
                                        // has a non-zero entry at the token id, or if any of the
                                        // identifier, function-call, expression, statement-keyword
                                        // or ranking-function checks holds.
                                        if (KillTargetTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() ||
                                            AheadIsTableFunctionCall() || AheadIsExpressionStart() ||
                                            AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
                                        {
                                            if (!ParseKillStatement(out KillStatement kill))
                                                return false;
                                            statement = kill;
                                        }
                                        else
                                        {
                                            // Fails with KILL already consumed, as in the BEGIN
                                            // case.
                                            return false;
                                        }
                                        break;
                                }
                                break;

                            case TokenId.Shutdown:
                                if (!ParseOptionalWith(out NoOpStatement shutdown))
                                    return false;
                                statement = shutdown;
                                break;

                            case TokenId.Get:
                                if (!ParseGetStatement(out TwoPartStatement2 getStatement))
                                    return false;
                                statement = getStatement;
                                break;

                            case TokenId.Rename:
                                if (!ParseRenameStatement(out RenameStatementNode rename))
                                    return false;
                                statement = rename;
                                break;

                            case TokenId.Add:
                                if (!ParseAddStatement(out BlockStatement3 addStatement))
                                    return false;
                                statement = addStatement;
                                break;

                            default:
                                // END is parsed as a statement here only when CONVERSATION follows
                                // it. ParseStatementList stops at every other END, so block
                                // terminators are never read as statements there.
                                if (AheadIsTokenSequence(TokenId.End) && AheadTwoIs(TokenId.Conversation))
                                {
                                    if (!ParseEndConversation(out DeleteStatementNode endConversation))
                                        return false;
                                    statement = endConversation;
                                }
                                else if (AheadIsTokenSequence(TokenId.Identifier) && HasNoTrailingStatement())
                                {
                                    // A statement that begins with a plain identifier, when
                                    // HasNoTrailingStatement holds, is parsed by
                                    // ParseEventActionList into an ExecuteAsStatement, the same
                                    // node type that EXEC produces.
                                    if (!ParseEventActionList(out ExecuteAsStatement procedureCall))
                                        return false;
                                    statement = procedureCall;
                                }
                                else
                                {
                                    // Any other leading token makes ParseStatement fail without
                                    // consuming anything in this method.
                                    return false;
                                }
                                break;
                        }
                    }
                    break;
            }
        }

        // One optional semicolon is consumed so that it belongs to this statement. For 'PRINT 1;;'
        // the first semicolon ends the PRINT, and the second is read by the next call as an
        // EmptyStatement.
        if (GetLookAheadTokenKind() == TokenId.Semicolon)
        {
            Advance();
        }
        // Both offsets are overwritten after the sub-parser returns, so the node spans from its
        // first token through the last consumed one, semicolon included, whatever range the
        // sub-parser set.
        statement.StartOffset = startOffset;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses statements until input ends or a batch boundary appears, and always returns true; a
    /// statement that fails does not stop the loop. The boundaries GO, END (except END
    /// CONVERSATION) and CREATE PROCEDURE/FUNCTION/TRIGGER are left unconsumed for the caller to
    /// handle.
    /// </summary>
    private bool ParseStatementList(out List<Statement> statements)
    {
        statements = new List<Statement>();
        statements = new List<Statement>();
        // Both ends start at -1, their state before any unrecognized token has been seen.
        // SkipUnrecognizedToken and FlushErrors read and update them by reference.
        int unrecognizedTokenStart = -1;
        int unrecognizedTokenEnd = -1;
        // IsAtEnd is tested before the boundary checks, so a batch with no terminator simply ends
        // at the end of input.
        while (!IsAtEnd)
        {
            if (AheadIsTokenSequence(TokenId.Go) ||
                (AheadIsTokenSequence(TokenId.End) && !AheadTwoIs(TokenId.Conversation)) ||
                (AheadIsTokenSequence(TokenId.Create) && AheadSecondIsAnyOf(new[] { TokenId.Procedure, TokenId.Function, TokenId.Trigger })))
            {
                break;
            }

            if (ParseStatement(out Statement item))
            {
                statements.Add(item);
                // Flushing after each successful statement closes the run of unrecognized tokens
                // before it, so separate bad stretches are handed to FlushErrors one at a time
                // instead of being merged.
                FlushErrors(CompilationUnit, ref unrecognizedTokenStart, ref unrecognizedTokenEnd);
                continue;
            }

            // On failure the pending range is extended through SkipUnrecognizedToken, and the loop
            // then tries ParseStatement again.
            SkipUnrecognizedToken(ref unrecognizedTokenStart, ref unrecognizedTokenEnd);
        }

        // Handles a run of unrecognized tokens that reached the end of input or a boundary with no
        // good statement after it.
        FlushErrors(CompilationUnit, ref unrecognizedTokenStart, ref unrecognizedTokenEnd);

        return true;
    }

    /// <summary>
    /// Reads statements until the lookahead is END and leaves END unconsumed. Unlike
    /// ParseStatementList it has no recovery and no GO or CREATE boundary: the first statement that
    /// fails makes the whole call fail, and statements then holds only those parsed before it.
    /// </summary>
    private bool ParseBatchStatements(out List<Statement> statements)
    {
        statements = new List<Statement>();
        while (!AheadIsTokenSequence(TokenId.End))
        {
            if (!ParseStatement(out Statement item))
                return false;
            statements.Add(item);
        }

        return true;
    }

    /// <summary>
    /// Reads KEYWORD '(' expr ',' expr ')' with an optional WITHIN clause; the keyword is consumed
    /// by the first Advance without a kind check, so the caller must already have matched it. For
    /// 'KEYWORD(a, b) WITHIN ...', Left is a, Right is b and Operator holds the WITHIN clause. On
    /// failure the node is still returned, partly filled.
    /// </summary>
    private bool ParseRangeArguments(out BinaryConditionNode node)
    {
        node = new BinaryConditionNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        if (!ParseOrExpression(out SqlExpression left))
            return false;
        node.Left = left;

        if (!TryConsumeToken(TokenId.Comma))
            return false;

        if (!ParseOrExpression(out SqlExpression right))
            return false;
        node.Right = right;

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        if (GetLookAheadTokenKind() == TokenId.Within)
        {
            if (!ParseWithinGroupClause(out FlaggedListNode within))
                return false;
            node.Operator = within;
        }

        // Set after the optional WITHIN clause so that the span covers it when it is present.
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the next token without checking its kind and wraps its text and range as a
    /// QuotedStringLiteral, so it always returns true. ParseValueOperand calls it only after seeing
    /// a StringLiteral token.
    /// </summary>
    private bool ParseStringOperand(out QuotedStringLiteral literal)
    {
        literal = null;
        Advance();
        literal = new QuotedStringLiteral(TokenText, Token.TextRange);
        literal.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts only a local variable or a string literal. Any other token fails without being
    /// consumed, so a number or function call in a temporal boundary is rejected.
    /// </summary>
    private bool ParseValueOperand(out SqlExpression expression)
    {
        expression = null;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.LocalVar: {
                if (!ParseStringIdentifier(out SimpleName variable))
                    return false;
                expression = variable;
                break;
            }
            case TokenId.StringLiteral: {
                if (!ParseStringOperand(out QuotedStringLiteral literal))
                    return false;
                expression = literal;
                break;
            }
            default:
                return false;
        }

        // EndOffset is taken from the last consumed token for both branches.
        expression.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads KEYWORD '(' expr ',' expr [',' expr] ')' [[AS] alias]. For example, 'KEYWORD(t, c, v)
    /// AS x' sets First to t, Second to c, Third to v and Fourth to x, while 'KEYWORD(t, c)' leaves
    /// Third and Fourth unset.
    /// </summary>
    private bool ParseFullTextTableSource(out AssignmentNode3 node)
    {
        node = new AssignmentNode3(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        if (!ParseOrExpression(out SqlExpression first))
            return false;
        node.First = first;

        if (!TryConsumeToken(TokenId.Comma))
            return false;

        if (!ParseOrExpression(out SqlExpression second))
            return false;
        node.Second = second;

        // Only one extra argument is allowed; a fourth comma-separated expression makes the
        // close-parenthesis check fail.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrExpression(out SqlExpression third))
                return false;
            node.Third = third;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        // The alias is read when AS is ahead or the next token is an identifier, so AS is
        // optional. Once AS has been consumed, a missing name makes the call fail.
        if (GetLookAheadTokenKind() == TokenId.As || AheadIsIdentifier())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }
            if (!ParseObjectNameToken(out SimpleName alias))
                return false;
            node.Fourth = alias;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Builds a query from a query expression followed by an optional ORDER BY, any number of
    /// set-operator clauses and an optional FOR clause. They are tried in that fixed order, so each
    /// clause is recognized only after the ones before it.
    /// </summary>
    private bool ParseSelectQueryBody(out QueryExpressionNode query)
    {
        query = new QueryExpressionNode(LookAheadToken.TextRange);
        if (!ParseQueryExpression(out QueryExpression2 body))
            return false;
        query.Body = body;

        if (GetLookAheadTokenKind() == TokenId.Order)
        {
            if (!ParseOrderByClause(out SetClauseNode2 orderBy))
                return false;
            query.Clause = orderBy;
        }

        // SetOperatorTokens is indexed by the lookahead token id. Every id with a non-zero entry
        // starts another ParseSetOperator call, and each result is appended to Items in source
        // order.
        while (SetOperatorTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseSetOperator(out JoinClause2 setOperator))
                return false;
            query.Items.Add(setOperator);
        }

        // FOR counts as this query's clause only when BROWSE, JSON or XML follows it. With any
        // other following token, FOR is left unconsumed for the caller.
        bool hasForClause = AheadIsTokenSequence(TokenId.For);
        if (hasForClause)
        {
            TokenId next = (TokenId)GetLookAheadTokenId(1);
            hasForClause = next == TokenId.Browse || next == TokenId.Json || next == TokenId.Xml;
        }

        if (hasForClause)
        {
            if (!ParseForClause(out ForClauseNode forClause))
                return false;
            query.Modifier = forClause;
        }

        query.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one option of the form NAME = value and records which option it was through
    /// SetKeyOptionType. The option keyword is consumed before '=' is required; an unknown keyword
    /// fails without consuming anything.
    /// </summary>
    private bool ParseSymmetricKeyOption(out SymmetricKeyStatement key)
    {
        key = new SymmetricKeyStatement(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            // KEY_SOURCE, IDENTITY_VALUE and PROVIDER_KEY_NAME each take the next token as a
            // string via ParseStringOperand and store it in Option3, Option1 and Option2
            // respectively.
            case TokenId.Key_Source:
                Advance();
                key.SetKeyOptionType(SymmetricKeyOptionType.KeySource);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                if (!ParseStringOperand(out QuotedStringLiteral keySource))
                    return false;
                key.Option3 = keySource;
                break;
            case TokenId.Algorithm:
                Advance();
                key.SetKeyOptionType(SymmetricKeyOptionType.Algorithm);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                // ALGORITHM is read by its own parser and stored in KeyName.
                if (!ParseEncryptionAlgorithm(out PunctuationNode algorithm))
                    return false;
                key.KeyName = algorithm;
                break;
            case TokenId.Identity_Value:
                Advance();
                key.SetKeyOptionType(SymmetricKeyOptionType.IdentityValue);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                if (!ParseStringOperand(out QuotedStringLiteral identityValue))
                    return false;
                key.Option1 = identityValue;
                break;
            case TokenId.Provider_Key_Name:
                Advance();
                key.SetKeyOptionType(SymmetricKeyOptionType.ProviderKeyName);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                if (!ParseStringOperand(out QuotedStringLiteral providerKeyName))
                    return false;
                key.Option2 = providerKeyName;
                break;
            case TokenId.Creation_Disposition:
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                // CREATION_DISPOSITION accepts only CREATE_NEW or OPEN_EXISTING after '='; any
                // other token fails.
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
            default:
                return false;
        }
        // EndOffset covers the value token, so the span runs from the option keyword to its value.
        key.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseTemporalTableClause(out SystemTimePeriod period)
    {
        period = new SystemTimePeriod(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            // 'AS OF @t' stores @t in StartColumn with type AsOf; OF is required directly after
            // AS.
            case TokenId.As:
                Advance();
                if (!TryConsumeToken(TokenId.Of))
                    return false;

                if (!ParseValueOperand(out SqlExpression asOf))
                {
                    return false;
                }
                period.StartColumn = asOf;
                period.SetPeriodType(SystemTimeType.AsOf);
                break;
            case TokenId.From:
                Advance();
                if (!ParseValueOperand(out SqlExpression fromStart))
                {
                    return false;
                }
                period.PeriodStart = fromStart;
                if (!TryConsumeToken(TokenId.To))
                    return false;
                if (!ParseValueOperand(out SqlExpression fromEnd))
                {
                    return false;
                }
                period.PeriodEnd = fromEnd;
                period.SetPeriodType(SystemTimeType.FromTo);
                break;
            // BETWEEN stores its lower bound in EndColumn and its upper bound in RetentionPeriod,
            // and requires AND between them.
            case TokenId.Between:
                Advance();
                if (!ParseValueOperand(out SqlExpression betweenStart))
                {
                    return false;
                }
                period.EndColumn = betweenStart;
                if (!TryConsumeToken(TokenId.And))
                    return false;
                if (!ParseValueOperand(out SqlExpression betweenEnd))
                {
                    return false;
                }
                period.RetentionPeriod = betweenEnd;
                period.SetPeriodType(SystemTimeType.Between);
                break;
            // CONTAINED IN sets its type before the parenthesized pair is read, then stores the
            // two values in HistoryTable and PeriodName. 'CONTAINED IN (@a, @b)' needs both
            // parentheses and the comma.
            case TokenId.Contained:
                Advance();
                if (!TryConsumeToken(TokenId.In))
                    return false;
                period.SetPeriodType(SystemTimeType.ContainedIn);
                if (!TryConsumeToken(TokenId.OpenParen))
                    return false;
                if (!ParseValueOperand(out SqlExpression containedStart))
                {
                    return false;
                }
                period.HistoryTable = containedStart;
                if (!TryConsumeToken(TokenId.Comma))
                    return false;
                if (!ParseValueOperand(out SqlExpression containedEnd))
                {
                    return false;
                }
                period.PeriodName = containedEnd;
                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
                break;
            case TokenId.All:
                Advance();
                period.SetPeriodType(SystemTimeType.All);
                break;
            default:
                return false;
        }
        period.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one NAME = value option of a system-versioning list. DATA_CONSISTENCY_CHECK stores an
    /// on/off node in Range, HISTORY_RETENTION_PERIOD stores a count in End together with its unit,
    /// and HISTORY_TABLE stores a name in Start. An unknown name fails without consuming anything.
    /// </summary>
    private bool ParseTableOption(out PeriodDefinition option)
    {
        option = new PeriodDefinition(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Data_Consistency_Check:
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                if (!ParseOnOffOption(out OnOffOptionNode consistencyCheck))
                    return false;
                option.Range = consistencyCheck;
                break;
            case TokenId.History_Retention_Period:
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                switch (GetLookAheadTokenKind())
                {
                    // A count must be followed by a unit: '6 MONTHS' stores 6 in End and
                    // PeriodUnit.Months, while '6' alone or '6 HOURS' fails. Singular and plural
                    // units are kept apart, so '1 DAY' and '1 DAYS' record different units.
                    case TokenId.IntegerLiteral:
                        if (!ParseIdentifierToken(out NumericLiteral retention))
                            return false;
                        option.End = retention;
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.Day:
                                Advance();
                                option.SetPeriodUnit(PeriodUnit.Day);
                                break;
                            case TokenId.Days:
                                Advance();
                                option.SetPeriodUnit(PeriodUnit.Days);
                                break;
                            case TokenId.Week:
                                Advance();
                                option.SetPeriodUnit(PeriodUnit.Week);
                                break;
                            case TokenId.Weeks:
                                Advance();
                                option.SetPeriodUnit(PeriodUnit.Weeks);
                                break;
                            case TokenId.Month:
                                Advance();
                                option.SetPeriodUnit(PeriodUnit.Month);
                                break;
                            case TokenId.Months:
                                Advance();
                                option.SetPeriodUnit(PeriodUnit.Months);
                                break;
                            case TokenId.Year:
                                Advance();
                                option.SetPeriodUnit(PeriodUnit.Year);
                                break;
                            case TokenId.Years:
                                Advance();
                                option.SetPeriodUnit(PeriodUnit.Years);
                                break;
                            default:
                                return false;
                        }
                        break;
                    // INFINITE takes no count and no unit.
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
                    return false;
                // The table name is read by ParseColumnReference, and the call fails if that does
                // not parse.
                if (!ParseColumnReference(out FullyQualifiedNameNode historyTable))
                {
                    return false;
                }
                option.Start = historyTable;
                break;
            default:
                return false;
        }

        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads KEYWORD = OFF, or KEYWORD = ON with an optional parenthesized, comma-separated list of
    /// table options; the leading keyword is consumed without a kind check. For example, 'ON
    /// (HISTORY_TABLE = h, DATA_CONSISTENCY_CHECK = ON)' adds two items in source order.
    /// </summary>
    private bool ParseSystemVersioningOption(out ItemListNode7 systemVersioning)
    {
        systemVersioning = new ItemListNode7(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Equality))
            return false;
        switch (GetLookAheadTokenKind())
        {
            // OFF and a bare ON both leave Items empty.
            case TokenId.Off:
                Advance();
                break;
            case TokenId.On:
                Advance();
                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                {
                    Advance();
                    // At least one option is required after '(', so '()' fails. A trailing comma
                    // also fails, because each comma demands another option.
                    if (!ParseTableOption(out PeriodDefinition first))
                        return false;
                    systemVersioning.Items.Add(first);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseTableOption(out PeriodDefinition next))
                            return false;
                        systemVersioning.Items.Add(next);
                    }
                    if (!TryConsumeToken(TokenId.CloseParen))
                        return false;
                }
                break;
            default:
                return false;
        }
        // When a list was read, EndOffset covers its closing parenthesis.
        systemVersioning.EndOffset = Token.EndOffset;
        return true;
    }
}
