/*
 * Reads Transact-SQL statements by choosing a sub-parser from one or two lookahead tokens, then
 * collects them into statement lists for blocks. All methods share one token cursor:
 * LookAheadToken is the next token, Advance consumes it, and Token is the token just consumed.
 * Each Parse method returns false at the first token it cannot accept, and on success sets its
 * node's EndOffset from Token. ParseStmtBlock recovers from a failed statement by skipping input
 * and reporting errors, while ParseStmtBlock2 gives up at the first failure. The remaining methods
 * parse pieces of larger statements: two-argument calls, string-or-variable operands, FOR
 * SYSTEM_TIME forms, system-versioning options, symmetric key options, query tails and table
 * constraints.
 */
using System.Collections.Generic;
using Parser.TSQL.Base;
using Statement = Parser.TSQL.Base.Ast.Statement;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    /// <summary>
    /// Picks a parser from the lookahead tokens. The multi-token checks for WITH, SELECT, "(
    /// SELECT" and CREATE INDEX run before the keyword switches, so their order decides which
    /// parser wins; for example CREATE INDEX never reaches the plain Create case. When a sub-parser
    /// fails, this method returns false with stmt still null. When it succeeds, it also consumes
    /// one optional semicolon and then overwrites the node's offsets.
    /// </summary>
    private bool ParseStmt(out Statement stmt)
    {
        // Every failure path returns before stmt is assigned, so callers always see null when the
        // result is false.
        stmt = null;

        int startOffset = LookAheadToken.StartOffset;

        // Any statement that starts with WITH goes to the CTE parser, whatever follows it.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            if (!ParseWithCteStmt(out var stmt0))
            {
                return false;
            }
            stmt = stmt0;
        }
        else if (AheadIsTokenSequence(TokenId.Select)
                 || AheadIsTokenSequence(TokenId.OpenParen, TokenId.Select))
        {
            // Matches both "SELECT" and "( SELECT". A parenthesis followed by anything else falls
            // through to the OpenParen case further down.
            if (!ParseQueryExpressionWithOption(out var stmt0))
            {
                return false;
            }
            stmt = stmt0;
        }
        else if (AheadIsTokenSequence(TokenId.Update, TokenId.Statistics))
        {
            // UPDATE STATISTICS (ParseUpdateStatisticsStatement skips UPDATE and requires STATISTICS).
            // This needs two tokens to match, so an UPDATE followed by any other word reaches the
            // Update case in the switch below.
            if (!ParseUpdateStatisticsStatement(out var stmt0))
            {
                return false;
            }
            stmt = stmt0;
        }
        else
        {
            // The first switch handles the data-changing statements, labels, DROP and CREATE. All
            // other leading tokens go to the nested switches in the default branch.
            var tokenId = GetLookAheadTokenKind();
            switch (tokenId)
            {
                case TokenId.Update:
                    if (!ParseUpdateStatement(out var stmt1))
                    {
                        return false;
                    }
                    stmt = stmt1;
                    break;
                case TokenId.Insert:
                    if (!ParseInsertStatement(out var stmt2))
                    {
                        return false;
                    }
                    stmt = stmt2;
                    break;
                case TokenId.Delete:
                    if (!ParseDeleteStatement(out var stmt3))
                    {
                        return false;
                    }
                    stmt = stmt3;
                    break;
                case TokenId.Merge:
                    if (!ParseMergeStatement(out var stmt4))
                    {
                        return false;
                    }
                    stmt = stmt4;
                    break;
                // A LabelName token forms a statement of its own.
                case TokenId.LabelName:
                    if (!ParseLabelStatement(out var stmt5))
                    {
                        return false;
                    }
                    stmt = stmt5;
                    break;
                case TokenId.Drop:
                    if (!ParseDropObject(out var stmt6))
                    {
                        return false;
                    }
                    stmt = stmt6;
                    break;
                case TokenId.Create:
                    if (!ParseCreateStatement(out var stmt7))
                    {
                        return false;
                    }
                    stmt = stmt7;
                    break;
                default:
                    tokenId = GetLookAheadTokenKind();
                    bool isExecute = tokenId == TokenId.Exec || tokenId == TokenId.Execute;
                    if (isExecute)
                    {
                        if (!ParseExecuteStatement(out ExecuteAsStatement stmt8))
                        {
                            return false;
                        }
                        stmt = stmt8;
                        break;
                    }

                    // The second-level switch covers control flow, cursors, transactions,
                    // permissions, server commands and the empty statement.
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Use:
                            if (!ParseUseStatement(out var stmt9))
                            {
                                return false;
                            }
                            stmt = stmt9;
                            break;
                        case TokenId.Set:
                            if (!ParseSetStatement(out WrapperStatementNode stmt10))
                            {
                                return false;
                            }
                            stmt = stmt10;
                            break;
                        case TokenId.Bulk:
                            if (!ParseBulkInsertStatement(out var stmt11))
                            {
                                return false;
                            }
                            stmt = stmt11;
                            break;
                        case TokenId.Declare:
                            if (!ParseDeclareStatement(out var stmt12))
                            {
                                return false;
                            }
                            stmt = stmt12;
                            break;
                        case TokenId.If:
                            if (!ParseIfStatement(out var stmt13))
                            {
                                return false;
                            }
                            stmt = stmt13;
                            break;
                        case TokenId.Print:
                            if (!ParsePrintStatement(out var stmt14))
                            {
                                return false;
                            }
                            stmt = stmt14;
                            break;
                        case TokenId.Open:
                            if (!ParseOpenStatement(out var stmt15))
                            {
                                return false;
                            }
                            stmt = stmt15;
                            break;
                        case TokenId.Fetch:
                            if (!ParseFetchStatement(out var stmt16))
                            {
                                return false;
                            }
                            stmt = stmt16;
                            break;
                        case TokenId.Deallocate:
                            if (!ParseDeallocateStatement(out ComparisonStatement stmt17))
                            {
                                return false;
                            }
                            stmt = stmt17;
                            break;
                        case TokenId.Close:
                            if (!ParseCloseStatement(out var stmt18))
                            {
                                return false;
                            }
                            stmt = stmt18;
                            break;
                        case TokenId.While:
                            if (!ParseWhileStatement(out var stmt19))
                            {
                                return false;
                            }
                            stmt = stmt19;
                            break;
                        case TokenId.Break:
                            if (!ParseBreakStatement(out var stmt20))
                            {
                                return false;
                            }
                            stmt = stmt20;
                            break;
                        case TokenId.Continue:
                            if (!ParseContinueStatement(out var stmt21))
                            {
                                return false;
                            }
                            stmt = stmt21;
                            break;
                        case TokenId.Return:
                            if (!ParseReturnStatement(out var stmt22))
                            {
                                return false;
                            }
                            stmt = stmt22;
                            break;
                        case TokenId.Alter:
                            if (!ParseAlterStatement(out var stmt23))
                            {
                                return false;
                            }
                            stmt = stmt23;
                            break;
                        case TokenId.Raiserror:
                            if (!ParseRaiseError(out var stmt24))
                            {
                                return false;
                            }
                            stmt = stmt24;
                            break;
                        case TokenId.Go:
                            if (!ParseGoStatement(out var stmt25))
                            {
                                return false;
                            }
                            stmt = stmt25;
                            break;
                        case TokenId.Goto:
                            if (!ParseGotoStatement(out var stmt26))
                            {
                                return false;
                            }
                            stmt = stmt26;
                            break;
                        case TokenId.Begin:
                        {
                            // BEGIN is consumed here, so every parser chosen below starts at the
                            // token after BEGIN.
                            Advance();
                            tokenId = GetLookAheadTokenKind();
                            switch (tokenId)
                            {
                                // CONVERSATION, DIALOG and DISTRIBUTED each have their own parser.
                                // Any other token after BEGIN is tried as the start of a block.
                                case TokenId.Conversation:
                                    if (!ParseBeginConversation(out var stmt27))
                                    {
                                        return false;
                                    }
                                    stmt = stmt27;
                                    break;
                                case TokenId.Dialog:
                                    if (!ParseBeginDialog(out var stmt28))
                                    {
                                        return false;
                                    }
                                    stmt = stmt28;
                                    break;
                                case TokenId.Tran:
                                case TokenId.Transaction:
                                    // BEGIN TRAN [name]: the same reader as BEGIN DISTRIBUTED TRAN,
                                    // at BEGIN's place (the word it skips is BEGIN itself).
                                    if (!ParseBeginTransaction(out PrintStatement beginTransaction))
                                    {
                                        return false;
                                    }
                                    stmt = beginTransaction;
                                    break;
                                case TokenId.Distributed:
                                    if (!ParseBeginDistributedStatement(out var stmt29))
                                    {
                                        return false;
                                    }
                                    stmt = stmt29;
                                    break;
                                default:
                                    // A block starts either when the token's entry in
                                    // BeginBlockTokens is nonzero, or when the token is an
                                    // identifier and HasNoTrailingStatement holds. Otherwise the
                                    // method fails with BEGIN already consumed.
                                    bool startsBlock = BeginBlockTokens[(int)LookAheadToken.Id] != 0 ||
                                                       (AheadIsTokenSequence(TokenId.Identifier) && HasNoTrailingStatement());
                                    if (startsBlock)
                                    {
                                        if (!ParseBeginEndStmt(out StatementBlock3 stmt30))
                                        {
                                            return false;
                                        }
                                        stmt = stmt30;
                                    }
                                    else
                                    {
                                        return false;
                                    }

                                    break;
                            }

                            break;
                        }
                        case TokenId.Send:
                            if (!ParseSendStatement(out var stmt31))
                            {
                                return false;
                            }
                            stmt = stmt31;
                            break;
                        case TokenId.Commit:
                            if (!ParseCommitStatement(out var stmt32))
                            {
                                return false;
                            }
                            stmt = stmt32;
                            break;
                        case TokenId.Rollback:
                            if (!ParseTransactionStatement(out var stmt33))
                            {
                                return false;
                            }
                            stmt = stmt33;
                            break;
                        case TokenId.Grant:
                            if (!ParseGrantStatement(out PrivilegeStatement3 stmt34))
                            {
                                return false;
                            }
                            stmt = stmt34;
                            break;
                        case TokenId.Deny:
                            if (!ParseDenyStatement(out var stmt35))
                            {
                                return false;
                            }
                            stmt = stmt35;
                            break;
                        case TokenId.Revoke:
                            if (!ParseRevokeStatement(out var stmt36))
                            {
                                return false;
                            }
                            stmt = stmt36;
                            break;
                        case TokenId.Reconfigure:
                            if (!ParseReconfigureStatement(out FlaggedStatement4 stmt37))
                            {
                                return false;
                            }
                            stmt = stmt37;
                            break;
                        case TokenId.Checkpoint:
                            if (!ParseCheckpointStatement(out var stmt38))
                            {
                                return false;
                            }
                            stmt = stmt38;
                            break;
                        case TokenId.Restore:
                            if (!ParseRestoreStatement(out var stmt39))
                            {
                                return false;
                            }
                            stmt = stmt39;
                            break;
                        case TokenId.Revert:
                            if (!ParseRevertStatement(out var stmt40))
                            {
                                return false;
                            }
                            stmt = stmt40;
                            break;
                        case TokenId.Waitfor:
                            if (!ParseWaitFor(out var stmt41))
                            {
                                return false;
                            }
                            stmt = stmt41;
                            break;
                        case TokenId.Truncate:
                            if (!ParseTruncateStatement(out var stmt42))
                            {
                                return false;
                            }
                            stmt = stmt42;
                            break;
                        case TokenId.Save:
                            if (!ParseSaveStatement(out var stmt43))
                            {
                                return false;
                            }
                            stmt = stmt43;
                            break;
                        case TokenId.Dbcc:
                            if (!ParseDbccStatement(out var stmt44))
                            {
                                return false;
                            }
                            stmt = stmt44;
                            break;
                        case TokenId.Throw:
                            if (!ParseThrowStatement(out var stmt45))
                            {
                                return false;
                            }
                            stmt = stmt45;
                            break;
                        case TokenId.Enable:
                            if (!ParseEnableTriggerStatement(out var stmt46))
                            {
                                return false;
                            }
                            stmt = stmt46;
                            break;
                        case TokenId.Disable:
                            if (!ParseDdlTriggerStatement(out var stmt47))
                            {
                                return false;
                            }
                            stmt = stmt47;
                            break;
                        case TokenId.Semicolon:
                            Advance();
                            // Token is now the semicolon that was just consumed, so its range is
                            // the statement's range.
                            stmt = new EmptyStatement(Token.TextRange);
                            break;
                        case TokenId.OpenParen:
                            if (!ParseParenthesizedStatement(out var stmt48))
                            {
                                return false;
                            }
                            stmt = stmt48;
                            break;
                        case TokenId.Setuser:
                            if (!ParseSetUserStatement(out var stmt49))
                            {
                                return false;
                            }
                            stmt = stmt49;
                            break;
                        case TokenId.Backup:
                            if (!ParseBackupStatement(out var stmt50))
                            {
                                return false;
                            }
                            stmt = stmt50;
                            break;
                        case TokenId.Kill:
                            // KILL is consumed first, so QUERY and STATS are tested as the token
                            // that follows it.
                            Advance();
                            tokenId = GetLookAheadTokenKind();
                            switch (tokenId)
                            {
                                case TokenId.Query:
                                    if (!ParseKillQueryNotification(out var stmt51))
                                    {
                                        return false;
                                    }
                                    stmt = stmt51;
                                    break;
                                case TokenId.Stats:
                                    if (!ParseKillStatsStatement(out var stmt52))
                                    {
                                        return false;
                                    }
                                    stmt = stmt52;
                                    break;
                                default:
                                    // Accepts the token as a KILL target if its entry in
                                    // KillTargetTokens is nonzero or any of the lookahead
                                    // predicates match. If none do, the method fails with KILL
                                    // already consumed.
                                    bool isKillTarget = KillTargetTokens[(int)LookAheadToken.Id] != 0 ||
                                                        AheadIsIdentifier() || AheadIsTableFunctionCall() ||
                                                        AheadIsExpressionStart() || AheadIsStatementKeyword() ||
                                                        AheadIsRankingFunctionCall();
                                    if (isKillTarget)
                                    {
                                        if (!ParseKillStatement(out var stmt53))
                                        {
                                            return false;
                                        }
                                        stmt = stmt53;
                                    }
                                    else
                                    {
                                        return false;
                                    }

                                    break;
                            }

                            break;
                        case TokenId.Shutdown:
                            if (!ParseShutdownStatement(out var stmt54))
                            {
                                return false;
                            }
                            stmt = stmt54;
                            break;
                        default:
                            // END starts a statement here only when CONVERSATION follows it.
                            // ParseStmtBlock stops at any other END, so a bare END never reaches
                            // this point from there.
                            if (AheadIsTokenSequence(TokenId.End) && AheadTwoIs(TokenId.Conversation))
                            {
                                if (!ParseEndConversation(out var stmt55))
                                {
                                    return false;
                                }
                                stmt = stmt55;
                            }
                            else if (AheadIsTokenSequence(TokenId.Identifier) && HasNoTrailingStatement())
                            {
                                if (!ParseImplicitExecuteStatement(out var stmt56))
                                {
                                    return false;
                                }
                                stmt = stmt56;
                            }
                            else
                            {
                                // The last cases are ADD and GET. Any other leading token fails
                                // without consuming input.
                                tokenId = GetLookAheadTokenKind();
                                if (tokenId == TokenId.Add)
                                {
                                    if (!ParseAddDropSignatureStmt(out var stmt57))
                                    {
                                        return false;
                                    }
                                    stmt = stmt57;
                                }
                                else if (tokenId == TokenId.Get)
                                {
                                    if (!ParseGetConversationGroupStatement(out var stmt58))
                                    {
                                        return false;
                                    }
                                    stmt = stmt58;
                                }
                                else
                                {
                                    return false;
                                }
                            }

                            break;
                    }

                    break;
            }
        }

        // The optional semicolon is consumed before EndOffset is read, so a terminated statement's
        // range includes its semicolon.
        if (GetLookAheadTokenKind() == TokenId.Semicolon)
        {
            Advance();
        }

        // stmt is not null here, because every branch above either assigns it or returns. These
        // two lines replace whatever offsets the sub-parser set.
        stmt.StartOffset = startOffset;
        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads statements until the input ends or a stop token is next. The stop tokens are AS, END
    /// not followed by CONVERSATION, GO (the batch separator) and BEGIN followed by PROCEDURE, FUNCTION or TRIGGER. Stop
    /// tokens are not consumed, so the caller can read them. The method always returns true, and a
    /// statement that fails to parse is skipped instead of ending the block.
    /// </summary>
    private bool ParseStmtBlock(out List<Statement> stmts)
    {
        stmts = new List<Statement>();
        // These two positions start at -1 and are passed by ref to both SkipUnrecognizedToken and
        // FlushErrors, so skipped input and error reporting share them across loop turns.
        int lastParseErrorsStartPos = -1;
        int lastParseErrorsEndPos = -1;
        while (!IsAtEnd)
        {
            // Checking the stop tokens before ParseStmt keeps the enclosing construct's END, or
            // the next routine's BEGIN PROCEDURE, from being parsed as a statement.
            if (AheadIsTokenSequence(TokenId.As)
                || AheadIsTokenSequence(TokenId.Go)
                || (AheadIsTokenSequence(TokenId.End) && !AheadTwoIs(TokenId.Conversation))
                || (AheadIsTokenSequence(TokenId.Begin) && AheadSecondIsAnyOf(new[]
                {
                    TokenId.Procedure, TokenId.Function, TokenId.Trigger
                })))
            {
                break;
            }

            // A failed ParseStmt may already have consumed tokens, for example BEGIN or KILL.
            // SkipUnrecognizedToken continues from wherever the cursor stopped, and the loop moves
            // forward on a failure only if input is consumed.
            if (ParseStmt(out var stmt))
            {
                stmts.Add(stmt);
                // Flushing after each success reports any run of skipped input that came before
                // this statement before parsing goes on.
                FlushErrors(CompilationUnit, ref lastParseErrorsStartPos, ref lastParseErrorsEndPos);
            }
            else
            {
                SkipUnrecognizedToken(ref lastParseErrorsStartPos, ref lastParseErrorsEndPos);
            }
        }

        // This final flush reports input that was skipped at the end of the block, where no later
        // success triggered a flush.
        FlushErrors(CompilationUnit, ref lastParseErrorsStartPos, ref lastParseErrorsEndPos);
        return true;
    }

    /// <summary>
    /// Reads statements until END is next, without consuming END. Unlike ParseStmtBlock, it has no
    /// end-of-input test and no recovery, and END CONVERSATION also stops it. The first failed
    /// statement makes it return false, with the statements parsed so far still in the list.
    /// </summary>
    private bool ParseStmtBlock2(out List<Statement> stmts)
    {
        stmts = new List<Statement>();

        while (!AheadIsTokenSequence(TokenId.End))
        {
            if (!ParseStmt(out var stmt))
            {
                return false;
            }

            stmts.Add(stmt);
        }

        return true;
    }

    /// <summary>
    /// Parses a leading token, then "( expr , expr )" and an optional WITHIN clause. The leading
    /// token is consumed without checking its kind, so the caller must have matched it. For F(a, b)
    /// WITHIN GROUP (...), Left is a, Right is b and Operator is the clause. Without WITHIN,
    /// Operator stays unset.
    /// </summary>
    private bool ParseWithinGroupCall(out BinaryConditionNode node)
    {
        // The node is created from the lookahead before Advance, so its range starts at the
        // leading token and not at the parenthesis.
        node = new BinaryConditionNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseBooleanExpression(out SqlExpression left))
        {
            return false;
        }

        node.Left = left;
        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        if (!ParseBooleanExpression(out SqlExpression right))
        {
            return false;
        }

        node.Right = right;
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // Only the WITHIN keyword is tested here; ParseWithinGroupClause reads the rest of the
        // clause.
        if (GetLookAheadTokenKind() == TokenId.Within)
        {
            if (!ParseWithinGroupClause(out FlaggedListNode withinGroup))
            {
                return false;
            }

            node.Operator = withinGroup;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes exactly one token and wraps its text and range. It never checks the token kind and
    /// never fails, so the caller decides whether the next token belongs here.
    /// </summary>
    private bool ParseStringLiteral(out QuotedStringLiteral literal)
    {
        Advance();
        literal = new QuotedStringLiteral(TokenText, Token.TextRange);
        literal.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts only a string literal or a local variable token, which are the two forms the FOR
    /// SYSTEM_TIME bounds use. Any other token returns false without consuming input, so an
    /// expression such as a function call fails here.
    /// </summary>
    private bool ParseStringOrVariable(out SqlExpression expression)
    {
        expression = null;

        switch (GetLookAheadTokenKind())
        {
            case TokenId.StringLiteral:
                if (!ParseStringLiteral(out QuotedStringLiteral literal))
                {
                    return false;
                }
                expression = literal;
                break;
            case TokenId.LocalVar:
                if (!ParseRawTokenText(out SimpleName variable))
                {
                    return false;
                }
                expression = variable;
                break;
            default:
                return false;
        }

        expression.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a leading token, then "( a , b [, c] )" and an optional alias. For X(a, b, c) AS t,
    /// First is a, Second is b, Third is c and Fourth is t. With only two arguments, Third stays
    /// unset.
    /// </summary>
    private bool ParseIdentityFunction(out AssignmentNode3 node)
    {
        node = new AssignmentNode3(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseBooleanExpression(out SqlExpression first))
        {
            return false;
        }

        node.First = first;
        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        if (!ParseBooleanExpression(out SqlExpression second))
        {
            return false;
        }

        node.Second = second;
        // Only one optional third argument is read. A fourth comma makes the close-parenthesis
        // check below fail.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseBooleanExpression(out SqlExpression third))
            {
                return false;
            }

            node.Third = third;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // The alias may come with or without AS. Once AS is consumed, a name is required, so a
        // bare AS fails.
        if (GetLookAheadTokenKind() == TokenId.As || AheadIsIdentifier())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }

            if (!ParseIdentifier2(out SimpleName alias))
            {
                return false;
            }

            node.Fourth = alias;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a query body, an optional ORDER BY, any number of set-operator parts, then an
    /// optional FOR clause. For "SELECT a FROM t ORDER BY a FOR XML ...", Body holds the query,
    /// Clause holds the ORDER BY, Items stays empty and Modifier holds the FOR clause.
    /// </summary>
    private bool ParseQueryExpressionClauses(out QueryExpressionNode value)
    {
        value = new QueryExpressionNode(LookAheadToken.TextRange);
        if (!ParseQueryExpression(out QueryExpression2 body))
        {
            return false;
        }

        value.Body = body;
        if (GetLookAheadTokenKind() == TokenId.Order)
        {
            if (!ParseOrderByClause(out SetClauseNode2 orderBy))
            {
                return false;
            }

            value.Clause = orderBy;
        }

        // The loop continues while the lookahead's entry in SetOperatorTokens is nonzero. Each
        // part that ParseSetOperator returns is appended in source order.
        while (SetOperatorTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseSetOperator(out JoinClause2 setOperator))
            {
                return false;
            }

            value.Items.Add(setOperator);
        }

        // FOR is handled here only when the next token is BROWSE, JSON or XML. Any other FOR is
        // left unconsumed for the caller.
        bool flag = AheadIsTokenSequence(TokenId.For);
        if (flag)
        {
            // Index 1 is the token after the lookahead FOR, so this peek needs no Advance.
            var tokenId = (TokenId)GetLookAheadTokenId(1);
            flag = tokenId == TokenId.Browse || tokenId == TokenId.Json || tokenId == TokenId.Xml;
        }

        if (flag)
        {
            if (!ParseForClause(out ForClauseNode forClause))
            {
                return false;
            }

            value.Modifier = forClause;
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one symmetric key option of the form "NAME = value". Each kind sets its option type
    /// and stores its value in its own slot: KEY_SOURCE in Option3, ALGORITHM in KeyName,
    /// IDENTITY_VALUE in Option1 and PROVIDER_KEY_NAME in Option2. An unknown option name returns
    /// false without consuming input.
    /// </summary>
    private bool ParseSymmetricKeyOption(out SymmetricKeyStatement value)
    {
        value = new SymmetricKeyStatement(LookAheadToken.TextRange);
        var tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            case TokenId.Key_Source:
                Advance();
                value.SetKeyOptionType(SymmetricKeyOptionType.KeySource);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // ParseStringLiteral does not check the token kind, so whatever token follows "="
                // is stored as the label text.
                if (!ParseStringLiteral(out QuotedStringLiteral label))
                {
                    return false;
                }

                value.Option3 = label;
                break;
            case TokenId.Algorithm:
                Advance();
                value.SetKeyOptionType(SymmetricKeyOptionType.Algorithm);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseEncryptionAlgorithm(out PunctuationNode algorithm))
                {
                    return false;
                }

                value.KeyName = algorithm;
                break;
            case TokenId.Identity_Value:
                Advance();
                value.SetKeyOptionType(SymmetricKeyOptionType.IdentityValue);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringLiteral(out QuotedStringLiteral label2))
                {
                    return false;
                }

                value.Option1 = label2;
                break;
            case TokenId.Provider_Key_Name:
                Advance();
                value.SetKeyOptionType(SymmetricKeyOptionType.ProviderKeyName);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringLiteral(out QuotedStringLiteral label3))
                {
                    return false;
                }

                value.Option2 = label3;
                break;
            // CREATION_DISPOSITION needs "=" followed by CREATE_NEW or OPEN_EXISTING; any other
            // token fails.
            case TokenId.Creation_Disposition:
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                tokenId = GetLookAheadTokenKind();
                switch (tokenId)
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

        value.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseSystemTimeClause(out SystemTimePeriod value)
    {
        value = new SystemTimePeriod(LookAheadToken.TextRange);
        var tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            // AS must be followed by OF. The single bound is stored in StartColumn.
            case TokenId.As:
                Advance();
                if (!TryConsumeToken(TokenId.Of))
                {
                    return false;
                }

                if (!ParseStringOrVariable(out var expr))
                {
                    return false;
                }

                value.StartColumn = expr;
                value.SetPeriodType(SystemTimeType.AsOf);
                break;
            case TokenId.From:
                Advance();
                if (!ParseStringOrVariable(out var expr2))
                {
                    return false;
                }

                value.PeriodStart = expr2;
                if (!TryConsumeToken(TokenId.To))
                {
                    return false;
                }

                if (!ParseStringOrVariable(out var expr3))
                {
                    return false;
                }

                value.PeriodEnd = expr3;
                value.SetPeriodType(SystemTimeType.FromTo);
                break;
            case TokenId.Between:
                Advance();
                if (!ParseStringOrVariable(out var expr4))
                {
                    return false;
                }

                value.EndColumn = expr4;
                if (!TryConsumeToken(TokenId.And))
                {
                    return false;
                }

                if (!ParseStringOrVariable(out var expr5))
                {
                    return false;
                }

                value.RetentionPeriod = expr5;
                value.SetPeriodType(SystemTimeType.Between);
                break;
            case TokenId.Contained:
                Advance();
                if (!TryConsumeToken(TokenId.In))
                {
                    return false;
                }

                // The ContainedIn type is set before the parenthesis is checked, so a failure
                // after this point leaves a node with the type set but no bounds.
                value.SetPeriodType(SystemTimeType.ContainedIn);
                if (!TryConsumeToken(TokenId.OpenParen))
                {
                    return false;
                }

                if (!ParseStringOrVariable(out var expr6))
                {
                    return false;
                }

                value.HistoryTable = expr6;
                if (!TryConsumeToken(TokenId.Comma))
                {
                    return false;
                }

                if (!ParseStringOrVariable(out var expr7))
                {
                    return false;
                }

                value.PeriodName = expr7;
                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }

                break;
            // ALL takes no bounds, so all the bound fields stay unset.
            case TokenId.All:
                Advance();
                value.SetPeriodType(SystemTimeType.All);
                break;
            default:
                return false;
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one entry of a SYSTEM_VERSIONING option list. DATA_CONSISTENCY_CHECK takes an on/off
    /// value stored in Range, HISTORY_RETENTION_PERIOD takes a count and unit or INFINITE, and
    /// HISTORY_TABLE takes a multipart name stored in Start. Every entry requires "=" after its
    /// keyword.
    /// </summary>
    private bool ParseSystemVersionOption(out PeriodDefinition value)
    {
        value = new PeriodDefinition(LookAheadToken.TextRange);
        TokenId tokenId2 = GetLookAheadTokenKind();
        switch (tokenId2)
        {
            case TokenId.Data_Consistency_Check:
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOnOffOption(out OnOffOptionNode consistencyCheck))
                {
                    return false;
                }

                value.Range = consistencyCheck;
                break;
            case TokenId.History_Retention_Period:
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                TokenId tokenId = GetLookAheadTokenKind();
                // A count must be followed by a unit. For example, "6 MONTHS" stores 6 in End and
                // sets the unit to Months, while "6" alone fails.
                if (tokenId == TokenId.IntegerLiteral)
                {
                    if (!ParseTokenValue(out NumericLiteral period))
                    {
                        return false;
                    }

                    value.End = period;
                    // Singular and plural units map to separate PeriodUnit values, so DAY and DAYS
                    // stay distinct in the tree.
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Day:
                            Advance();
                            value.SetPeriodUnit(PeriodUnit.Day);
                            break;
                        case TokenId.Days:
                            Advance();
                            value.SetPeriodUnit(PeriodUnit.Days);
                            break;
                        case TokenId.Week:
                            Advance();
                            value.SetPeriodUnit(PeriodUnit.Week);
                            break;
                        case TokenId.Weeks:
                            Advance();
                            value.SetPeriodUnit(PeriodUnit.Weeks);
                            break;
                        case TokenId.Month:
                            Advance();
                            value.SetPeriodUnit(PeriodUnit.Month);
                            break;
                        case TokenId.Months:
                            Advance();
                            value.SetPeriodUnit(PeriodUnit.Months);
                            break;
                        case TokenId.Year:
                            Advance();
                            value.SetPeriodUnit(PeriodUnit.Year);
                            break;
                        case TokenId.Years:
                            Advance();
                            value.SetPeriodUnit(PeriodUnit.Years);
                            break;
                        default:
                            return false;
                    }
                }
                else if (tokenId == TokenId.Infinite)
                {
                    Advance();
                }
                else
                {
                    return false;
                }

                break;
            case TokenId.History_Table:
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseMultipartName(out FullyQualifiedNameNode historyTable))
                {
                    return false;
                }

                value.Start = historyTable;
                break;
            default:
                return false;
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes a leading token without checking its kind, requires "=", then takes OFF or ON. ON
    /// may be followed by a parenthesized, comma-separated list of options. For example, "= ON
    /// (HISTORY_TABLE = h, DATA_CONSISTENCY_CHECK = ON)" adds two entries to Items.
    /// </summary>
    private bool ParseSystemVersioningClause(out ItemListNode7 value)
    {
        value = new ItemListNode7(LookAheadToken.TextRange);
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
                Advance();
                // The list after ON is optional, so Items stays empty when no parenthesis follows.
                // Once the parenthesis is consumed, at least one option is required, so "ON ()"
                // fails.
                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                {
                    Advance();
                    if (!ParseSystemVersionOption(out var option))
                    {
                        return false;
                    }

                    value.Items.Add(option);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseSystemVersionOption(out var option2))
                        {
                            return false;
                        }

                        value.Items.Add(option2);
                    }

                    if (!TryConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                }

                break;
            default:
                return false;
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one table constraint: an optional "CONSTRAINT name", then PRIMARY KEY or UNIQUE with
    /// columns and options, CHECK, or FOREIGN KEY. For example, "CONSTRAINT pk PRIMARY KEY
    /// CLUSTERED (id) WITH FILLFACTOR = 80" sets Expression to pk, the type to PrimaryKey, calls
    /// SetUnique(true), puts id in Columns and stores 80 in Alias.
    /// </summary>
    private bool ParseTableConstraint(out ProcedureStatement value)
    {
        value = new ProcedureStatement(LookAheadToken.TextRange);
        // The name is read as a multipart name and stored in Expression. Without CONSTRAINT,
        // Expression stays unset.
        if (GetLookAheadTokenKind() == TokenId.Constraint)
        {
            Advance();
            if (!ParseMultipartName(out FullyQualifiedNameNode constraintName))
            {
                return false;
            }

            value.Expression = constraintName;
        }

        TokenId tokenId = GetLookAheadTokenKind();
        if (tokenId == TokenId.Primary || tokenId == TokenId.Unique)
        {
            switch (tokenId)
            {
                // PRIMARY must be followed by KEY, while UNIQUE stands alone.
                case TokenId.Primary:
                    Advance();
                    if (!TryConsumeToken(TokenId.Key))
                    {
                        return false;
                    }

                    value.SetConstraintType(TableConstraintType.PrimaryKey);
                    break;
                case TokenId.Unique:
                    Advance();
                    value.SetConstraintType(TableConstraintType.UniqueKey);
                    break;
            }

            tokenId = GetLookAheadTokenKind();
            // CLUSTERED calls SetUnique(true) and NONCLUSTERED calls SetUnique(false). When
            // neither keyword is present, SetUnique is not called.
            if (tokenId == TokenId.Clustered)
            {
                Advance();
                value.SetUnique(true);
            }
            else if (tokenId == TokenId.Nonclustered)
            {
                Advance();
                value.SetUnique(false);
            }

            if (!TryConsumeToken(TokenId.OpenParen))
            {
                return false;
            }

            // The column list needs at least one sort key. Each column is added to Columns in
            // source order.
            if (!ParseSortKey(out ConstraintEntry column))
            {
                return false;
            }

            value.Columns.Add(column);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseSortKey(out ConstraintEntry column2))
                {
                    return false;
                }

                value.Columns.Add(column2);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }

            // After WITH comes either a parenthesized list of index options, added to Items, or
            // "FILLFACTOR = n", stored in Alias. Any other token after WITH fails.
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                Advance();
                tokenId = GetLookAheadTokenKind();
                if (tokenId == TokenId.OpenParen)
                {
                    Advance();
                    if (!ParseIndexOption(out IndexDefinition indexOption))
                    {
                        return false;
                    }

                    value.Items.Add(indexOption);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseIndexOption(out IndexDefinition indexOption2))
                        {
                            return false;
                        }

                        value.Items.Add(indexOption2);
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

                    if (!ParseTokenValue(out NumericLiteral fillFactor))
                    {
                        return false;
                    }

                    value.Alias = fillFactor;
                }
                else
                {
                    return false;
                }
            }

            // ON is not consumed here. ParseIndexReference receives it as its lookahead.
            if (GetLookAheadTokenKind() == TokenId.On)
            {
                if (!ParseIndexReference(out PairNode storage))
                {
                    return false;
                }

                value.Options = storage;
            }
        }
        else
        {
            tokenId = GetLookAheadTokenKind();
            // The CHECK and FOREIGN parsers start at their own keyword. Any other token fails,
            // including one that follows a CONSTRAINT name that was already consumed.
            if (tokenId == TokenId.Check)
            {
                if (!ParseCheckConstraint(out FlaggedChildNode check))
                {
                    return false;
                }

                value.Name = check;
                value.SetConstraintType(TableConstraintType.Check);
            }
            else if (tokenId == TokenId.Foreign)
            {
                if (!ParseForeignKeyConstraint(out ForeignKeyConstraint foreignKey))
                {
                    return false;
                }

                value.Arguments = foreignKey;
                value.SetConstraintType(TableConstraintType.ForeignKey);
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
