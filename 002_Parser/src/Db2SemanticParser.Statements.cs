/*
 * The Db2 statement and clause rules that the other parts of Db2SemanticParser call and no file
 * held: the procedural statements (IF, CASE, WHILE, LOOP, REPEAT, FOR, SIGNAL, DECLARE), the DML
 * and table statements (INSERT, UPDATE, DELETE, TRUNCATE, LOCK, SAVEPOINT), the authorization
 * and catalog statements (GRANT, REVOKE, TRANSFER, COMMENT), CREATE TABLE / VIEW / TRIGGER, and
 * the table, index, routine and type clauses that those rules use. Each rule starts at its first
 * keyword, fills the node it returns, ends it at the last consumed token, and returns false at
 * the first token that does not fit.
 */
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

internal sealed partial class Db2SemanticParser
{
    // ---------------------------------------------------------------- shared helpers

    /// <summary>
    /// Statements up to (not including) one of the end tokens; a semicolon after a statement is
    /// consumed. Running out of tokens fails.
    /// </summary>
    private bool ParseStatementsUntil(OwnedList<Statement> statements, params TokenId[] ends)
    {
        // The end check runs before anything else, so a body that opens on one of its end tokens
        // gives an empty list and success. For example, "LOOP END LOOP" leaves Statements empty.
        // The end token is never consumed here; each caller checks and consumes it itself.
        while (!LookAheadIn(ends))
        {
            // Running out of tokens before any end token appears fails the whole list, so an
            // unterminated block cannot return true.
            if (!HasLookAheadToken)
                return false;
            // A statement that does not parse fails the list at once. No token is skipped to
            // resume, and the statements already added stay in the caller's list.
            if (!ParseStatement(out Statement statement))
                return false;
            statements.Add(statement);
            // The semicolon is optional. A statement with no semicolon after it is still accepted,
            // and the next pass tests whatever token follows it.
            if (CurrentTokenId() == TokenId.Semicolon)
                Advance();
        }
        // Reaching here means the lookahead is one of the end tokens. ParseRepeatStatement relies
        // on this when it advances past UNTIL without checking it.
        return true;
    }

    /// <summary>END keyword [label]: the closing of a labelled block.</summary>
    private bool ParseBlockEnd(TokenId keyword, out IdentifierExpression? endLabel)
    {
        // The label is set to null first, so every false return and every block without a label
        // hands back null.
        endLabel = null;
        // keyword is the block's own word, such as TokenId.While for "END WHILE". A different word
        // after END fails, so "END LOOP" cannot close a WHILE.
        if (!ConsumeToken(TokenId.End) || !ConsumeToken(keyword))
            return false;
        // A label is read only when the next token is a non-reserved word, so a semicolon or a
        // keyword after the block leaves endLabel null. The end label is not compared with any
        // start label here.
        if (IsNonReservedWord())
            return ParseIdentifier(out endLabel);
        return true;
    }

    /// <summary>A parenthesized, comma-separated list of identifiers.</summary>
    private bool ParseIdentifierList(OwnedList<IdentifierExpression> list)
    {
        // The list must open on "(". Callers that treat the list as optional test for OpenParen
        // before calling.
        if (!ConsumeToken(TokenId.OpenParen))
            return false;
        // At least one identifier is required: "()" fails at ParseIdentifier, and so does a
        // trailing comma as in "(a, )". Identifiers are appended in source order.
        do
        {
            if (!ParseIdentifier(out IdentifierExpression item))
                return false;
            list.Add(item);
        }
        while (ConsumeToken(TokenId.Comma));
        // The closing parenthesis is the final check, so the result is false when the list ends on
        // anything else.
        return ConsumeToken(TokenId.CloseParen);
    }

    /// <summary>
    /// Reads exactly one string literal token. Any other token returns false with literal null and
    /// nothing consumed.
    /// </summary>
    private bool ParseStringLiteralNode(out StringLiteralNode literal)
    {
        literal = null;
        if (CurrentTokenId() != TokenId.StringLiteral)
            return false;
        // Advance comes first because the node is built from Token, the token just consumed.
        // Building it before the advance would take the text and range of the previous token.
        Advance();
        literal = new StringLiteralNode(TokenText, Token.TextRange);
        return true;
    }

    /// <summary>[WHERE condition]</summary>
    private bool ParseOptionalWhere(out WhereClauseNode? where)
    {
        where = null;
        // A missing WHERE is success with where null. The result is false only when WHERE is
        // present and its condition fails to parse.
        if (CurrentTokenId() != TokenId.Where)
            return true;
        where = new WhereClauseNode(LookAheadToken.TextRange);
        // The node's range starts at the WHERE keyword itself. Advancing skips the keyword so the
        // condition parse begins on its first operand.
        Advance();
        // The whole condition, including AND and OR, is read by ParseOrExpression.
        if (!ParseOrExpression(out Expression condition))
            return false;
        where.Condition = condition;
        where.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>table-name [[AS] correlation-name]</summary>
    private bool ParseTableNameAlias(out TableNameAliasNode target)
    {
        // The node's start is taken from the first token of the table name, before any token is
        // consumed.
        target = new TableNameAliasNode(LookAheadToken.TextRange);
        if (!ParseQualifiedName(out QualifiedName2 name))
            return false;
        target.TableName = name;
        // An AS commits to an alias, so "t AS" followed by a token that ParseIdentifier rejects
        // fails. Without AS, an alias is taken only when the next token is a non-reserved word, as
        // in "t x".
        if (ConsumeToken(TokenId.As) || IsNonReservedWord())
        {
            if (!ParseIdentifier(out IdentifierExpression alias))
                return false;
            target.Alias = alias;
        }
        // The end is the alias when one was read, otherwise the last part of the table name.
        target.EndOffset = Token.EndOffset;
        return true;
    }

    // ---------------------------------------------------------------- procedural statements

    /// <summary>IF condition THEN statements {ELSEIF ...} [ELSE statements] END IF</summary>
    private bool ParseIfStatement(out DbIfStatement node)
    {
        // The range starts at IF, and the caller has already confirmed that keyword, so it is
        // skipped unchecked.
        node = new DbIfStatement(LookAheadToken.TextRange);
        Advance(); // IF
        // The condition runs from after IF up to THEN, which must follow it.
        if (!ParseOrExpression(out Expression condition))
            return false;
        node.Condition = condition;
        if (!ConsumeToken(TokenId.Then))
            return false;
        // Statements nested in the branch, such as an inner IF with its own END IF, are consumed
        // whole by ParseStatement. Only an ELSEIF, ELSE or END at this level stops the THEN
        // branch.
        if (!ParseStatementsUntil(node.Statements, TokenId.Elseif, TokenId.Else, TokenId.End))
            return false;
        // Each ELSEIF branch goes to the ConditionalBlock2 overload and is appended in source
        // order. The loop ends at the first token that is not ELSEIF.
        while (CurrentTokenId() == TokenId.Elseif)
        {
            if (!ParseIfStatement(out ConditionalBlock2 branch))
                return false;
            node.ElseIfClauses.Add(branch);
        }
        // ConsumeToken short-circuits here. Without ELSE, ElseStatements stays empty and parsing
        // moves straight to END IF; with ELSE, the body runs up to END.
        if (ConsumeToken(TokenId.Else) && !ParseStatementsUntil(node.ElseStatements, TokenId.End))
            return false;
        // Both END and IF are required, so "END" followed by anything else fails.
        if (!ConsumeToken(TokenId.End) || !ConsumeToken(TokenId.If))
            return false;
        // The node ends at the IF of "END IF".
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>CASE [selector] WHEN ... THEN statements ... [ELSE statements] END CASE</summary>
    private bool ParseCaseStatement(out CaseStatement3 statement)
    {
        // CASE is skipped unchecked; the caller has already matched it.
        statement = new CaseStatement3(LookAheadToken.TextRange);
        Advance(); // CASE
        // A WHEN right after CASE means a searched CASE with no selector. Any other token starts
        // the selector expression, as in "CASE x WHEN 1 THEN ...".
        if (CurrentTokenId() != TokenId.When)
        {
            if (!ParseOrExpression(out Expression selector))
                return false;
            statement.Selector = selector;
        }
        // Each WHEN clause is read by ParseWhenClause and kept in source order.
        while (CurrentTokenId() == TokenId.When)
        {
            if (!ParseWhenClause(out ConditionalBlockStatement when))
                return false;
            statement.WhenClauses.Add(when);
        }
        // Zero WHEN clauses fail, so "CASE x END CASE" is rejected even though it would parse
        // otherwise.
        if (statement.WhenClauses.Count == 0)
            return false;
        // ELSE is optional. When present, its statements run up to END and go into ElseBranch.
        if (ConsumeToken(TokenId.Else) && !ParseStatementsUntil(statement.ElseBranch, TokenId.End))
            return false;
        // END CASE closes the statement. Unlike the loops, no end label is accepted.
        if (!ConsumeToken(TokenId.End) || !ConsumeToken(TokenId.Case))
            return false;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>WHILE condition DO statements END WHILE [label]</summary>
    private bool ParseWhileStatement(out WhileNode statement)
    {
        statement = new WhileNode(LookAheadToken.TextRange);
        Advance(); // WHILE
        // The condition is read up to DO, which is required next.
        if (!ParseOrExpression(out Expression condition))
            return false;
        statement.Condition = condition;
        // DO must follow the condition, and the body runs up to END at this level.
        if (!ConsumeToken(TokenId.Do) || !ParseStatementsUntil(statement.Statements, TokenId.End))
            return false;
        // END WHILE is required, with an optional trailing label.
        if (!ParseBlockEnd(TokenId.While, out IdentifierExpression? endLabel))
            return false;
        statement.EndLabel = endLabel;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>LOOP statements END LOOP [label]</summary>
    private bool ParseLoopStatement(out LoopNode statement)
    {
        statement = new LoopNode(LookAheadToken.TextRange);
        Advance(); // LOOP
        // Only END stops the body. The loop itself has no condition, so the node keeps only
        // statements and the label.
        if (!ParseStatementsUntil(statement.Statements, TokenId.End))
            return false;
        if (!ParseBlockEnd(TokenId.Loop, out IdentifierExpression? endLabel))
            return false;
        statement.EndLabel = endLabel;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>REPEAT statements UNTIL condition END REPEAT [label]</summary>
    private bool ParseRepeatStatement(out RepeatStatement statement)
    {
        statement = new RepeatStatement(LookAheadToken.TextRange);
        Advance(); // REPEAT
        // Only UNTIL ends the body of a REPEAT.
        if (!ParseStatementsUntil(statement.Statements, TokenId.Until))
            return false;
        // ParseStatementsUntil returns true only with UNTIL as the lookahead, so this unchecked
        // Advance always skips UNTIL itself.
        Advance(); // UNTIL
        // The condition is read after UNTIL and is followed by END REPEAT and an optional label.
        if (!ParseOrExpression(out Expression condition))
            return false;
        statement.Condition = condition;
        if (!ParseBlockEnd(TokenId.Repeat, out IdentifierExpression? endLabel))
            return false;
        statement.EndLabel = endLabel;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// FOR loop-name AS [cursor-name CURSOR [WITH HOLD] FOR] select DO statements END FOR [label]
    /// </summary>
    private bool ParseForStatement(out ForLoopStatement2 statement)
    {
        statement = new ForLoopStatement2(LookAheadToken.TextRange);
        Advance(); // FOR
        // The loop name comes right after FOR and is stored as Iterator.
        if (!ParseIdentifier(out IdentifierExpression iterator))
            return false;
        statement.Iterator = iterator;
        // AS is required between the loop name and either the cursor part or the query.
        if (!ConsumeToken(TokenId.As))
            return false;
        // A two-token lookahead decides the form. A non-reserved word followed by CURSOR starts
        // the optional cursor part; anything else means the query follows AS directly, as in "FOR
        // r AS SELECT ...".
        if (IsNonReservedWord() && NextTokenIn(new[] { TokenId.Cursor }))
        {
            if (!ParseIdentifier(out IdentifierExpression cursor))
                return false;
            // The cursor name is stored in Range, and the CURSOR keyword that the lookahead
            // already confirmed is then skipped.
            statement.Range = cursor;
            Advance(); // CURSOR
            // WITH may be left out. When it is present it must be followed by HOLD, and the hold
            // setting is not stored.
            if (ConsumeToken(TokenId.With) && !ConsumeToken(TokenId.Hold))
                return false;
            if (!ConsumeToken(TokenId.For))
                return false;
        }
        // The query is read by ParseExpressionStatement into a SubquerySelectStatement2 and stored
        // as Body.
        if (!ParseExpressionStatement(out SubquerySelectStatement2 query))
            return false;
        statement.Body = query;
        // DO must follow the query, and the loop body runs up to END at this level.
        if (!ConsumeToken(TokenId.Do) || !ParseStatementsUntil(statement.Statements, TokenId.End))
            return false;
        if (!ParseBlockEnd(TokenId.For, out IdentifierExpression? endLabel))
            return false;
        statement.EndLabel = endLabel;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// {SIGNAL | RESIGNAL} [SQLSTATE [VALUE] 'state' | condition-name] [SET MESSAGE_TEXT = value]
    /// </summary>
    private bool ParseSignalStatement(out SignalNode statement)
    {
        // The node's range starts at SIGNAL or RESIGNAL.
        statement = new SignalNode(LookAheadToken.TextRange);
        // The flag is read before Advance because it tests the current token, which is either
        // SIGNAL or RESIGNAL.
        statement.SetIsResignal(CurrentTokenId() == TokenId.Resignal);
        Advance(); // SIGNAL or RESIGNAL
        // In the SQLSTATE form, VALUE is optional and the state is one primary expression.
        if (ConsumeToken(TokenId.Sqlstate))
        {
            ConsumeToken(TokenId.Value);
            if (!ParsePrimaryExpression(out Expression state))
                return false;
            statement.StateExpression = state;
        }
        else if (IsNonReservedWord())
        {
            // A condition name goes into the same StateExpression field as an SQLSTATE value.
            // Neither form is required, so a bare RESIGNAL leaves StateExpression null.
            if (!ParseIdentifier(out IdentifierExpression condition))
                return false;
            statement.StateExpression = condition;
        }
        // SET is accepted only as SET MESSAGE_TEXT =, followed by one expression stored in
        // MessageExpression.
        if (ConsumeToken(TokenId.Set))
        {
            if (!ConsumeToken(TokenId.Message_Text) || !ConsumeToken(TokenId.Equality))
                return false;
            if (!ParseOrExpression(out Expression message))
                return false;
            statement.MessageExpression = message;
        }
        // The end is the last token read, which may be SIGNAL itself when nothing follows it.
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// DECLARE {CONTINUE | EXIT | UNDO} HANDLER FOR condition {, condition} statement
    /// | DECLARE name CURSOR [WITH HOLD] [WITH RETURN [TO CALLER | TO CLIENT]] FOR statement
    /// | DECLARE name CONDITION [FOR [SQLSTATE [VALUE]] 'state']
    /// | DECLARE name {, name} data-type [DEFAULT value]
    /// </summary>
    private bool ParseDeclareStatement(out DeclareStatement statement)
    {
        // The node's range starts at DECLARE.
        statement = new DeclareStatement(LookAheadToken.TextRange);
        Advance(); // DECLARE
        // The word after DECLARE picks the branch. CONTINUE, EXIT or UNDO means a handler; any
        // other token is read as the first declared name.
        HandlerActionType action = CurrentTokenId() switch
        {
            TokenId.Continue => HandlerActionType.Continue,
            TokenId.Exit => HandlerActionType.Exit,
            TokenId.Undo => HandlerActionType.Undo,
            _ => HandlerActionType.Invalid,
        };
        if (action != HandlerActionType.Invalid)
        {
            // The action word is consumed only after it has been recognized, so the name branch
            // still sees its first token.
            Advance();
            statement.SetKind(DeclareKind.Handler);
            statement.SetHandlerAction(action);
            // The continue flag is kept alongside the action, and both come from the same token.
            statement.SetIsHandlerContinue(action == HandlerActionType.Continue);
            // HANDLER FOR must follow the action word before the condition list.
            if (!ConsumeToken(TokenId.Handler) || !ConsumeToken(TokenId.For))
                return false;
            // The conditions: SQLEXCEPTION, SQLWARNING, NOT FOUND, SQLSTATE [VALUE] 'state' or a
            // condition name, comma-separated.
            do
            {
                // NOT FOUND, SQLEXCEPTION and SQLWARNING are consumed and not recorded, so a
                // handler for these alone leaves both Condition and Names empty.
                if (ConsumeToken(TokenId.Not))
                {
                    if (!ConsumeToken(TokenId.Found))
                        return false;
                }
                else if (ConsumeToken(TokenId.Sqlstate))
                {
                    ConsumeToken(TokenId.Value);
                    if (!ParsePrimaryExpression(out Expression state))
                        return false;
                    // ??= keeps only the first SQLSTATE. With "SQLSTATE 'a', SQLSTATE 'b'", the
                    // second value is parsed and then dropped.
                    statement.Condition ??= state;
                }
                else if (!ConsumeToken(TokenId.Sqlexception) && !ConsumeToken(TokenId.Sqlwarning))
                {
                    // Any other condition must be a name, collected in Names in source order.
                    if (!ParseIdentifier(out IdentifierExpression name))
                        return false;
                    statement.Names.Add(name);
                }
            }
            while (ConsumeToken(TokenId.Comma));
            // The handler body is a single statement read by ParseStatement. The node ends at that
            // statement's last token.
            if (!ParseStatement(out Statement body))
                return false;
            statement.HandlerBody = body;
            statement.EndOffset = Token.EndOffset;
            return true;
        }

        // Every form other than a handler starts with one or more comma-separated names. The code
        // accepts several names before CURSOR and CONDITION as well as before a data type.
        do
        {
            if (!ParseIdentifier(out IdentifierExpression name))
                return false;
            statement.Names.Add(name);
        }
        while (ConsumeToken(TokenId.Comma));

        // The word after the names picks the kind: CURSOR, CONDITION, or anything else as a data
        // type.
        if (ConsumeToken(TokenId.Cursor))
        {
            statement.SetKind(DeclareKind.Cursor);
            // WITH HOLD and WITH RETURN may each appear, in either order and more than once. A
            // WITH followed by any other word fails.
            while (ConsumeToken(TokenId.With))
            {
                if (ConsumeToken(TokenId.Return))
                {
                    // TO is optional. When it is present, the single token after it is skipped
                    // without a check.
                    if (ConsumeToken(TokenId.To))
                        Advance(); // CALLER or CLIENT
                }
                else if (!ConsumeToken(TokenId.Hold))
                    return false;
            }
            // FOR is required, and the cursor's statement is read by ParseStatement, so its kind
            // is not limited here.
            if (!ConsumeToken(TokenId.For))
                return false;
            if (!ParseStatement(out Statement query))
                return false;
            statement.CursorQuery = query;
        }
        else if (ConsumeToken(TokenId.Condition))
        {
            statement.SetKind(DeclareKind.Condition);
            // The FOR clause is optional. SQLSTATE and VALUE are both optional words before the
            // state expression.
            if (ConsumeToken(TokenId.For))
            {
                ConsumeToken(TokenId.Sqlstate);
                ConsumeToken(TokenId.Value);
                if (!ParsePrimaryExpression(out Expression state))
                    return false;
                statement.Condition = state;
            }
        }
        else
        {
            // Any other token after the names is read as a data type, and a type that does not
            // parse fails the DECLARE.
            statement.SetKind(DeclareKind.Variable);
            if (!ParseDataType(out DataTypeNode type))
                return false;
            statement.DataType = type;
            // DEFAULT is optional, and its value is a full expression.
            if (ConsumeToken(TokenId.Default))
            {
                if (!ParseOrExpression(out Expression value))
                    return false;
                statement.DefaultValue = value;
            }
        }
        // The end is the last token of the type, the default, the cursor statement or the
        // condition.
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    // ---------------------------------------------------------------- DML and table statements

    /// <summary>SAVEPOINT name [UNIQUE] ON ROLLBACK RETAIN CURSORS [ON ROLLBACK RETAIN LOCKS]</summary>
    private bool ParseSavepointStatement(out Parser.TSQL.Base.SavepointStatement statement)
    {
        // The node's range starts at SAVEPOINT.
        statement = new Parser.TSQL.Base.SavepointStatement(LookAheadToken.TextRange);
        Advance(); // SAVEPOINT
        // The savepoint name is required and comes right after SAVEPOINT.
        if (!ParseIdentifier(out IdentifierExpression name))
            return false;
        statement.Name = name;
        // UNIQUE is accepted and not recorded.
        ConsumeToken(TokenId.Unique);
        // Each clause is ON ROLLBACK RETAIN followed by CURSORS or LOCKS. Clauses may repeat and
        // come in any order, and the node only records that at least one was seen. With none,
        // SetIsRollback is never called.
        while (ConsumeToken(TokenId.On))
        {
            if (!ConsumeToken(TokenId.Rollback) || !ConsumeToken(TokenId.Retain))
                return false;
            statement.SetIsRollback(true);
            // Either word ends a clause, so the node does not record whether cursors or locks were
            // retained.
            if (!ConsumeToken(TokenId.Cursors) && !ConsumeToken(TokenId.Locks))
                return false;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>LOCK TABLE name IN {SHARE | EXCLUSIVE} MODE</summary>
    private bool ParseLockStatement(out LockStatement statement)
    {
        statement = new LockStatement(LookAheadToken.TextRange);
        Advance(); // LOCK
        // TABLE is required after LOCK, followed by the qualified table name.
        if (!ConsumeToken(TokenId.Table) || !ParseQualifiedName(out QualifiedName2 table))
            return false;
        statement.Table = table;
        // IN must precede the mode word.
        if (!ConsumeToken(TokenId.In))
            return false;
        // The mode must be SHARE or EXCLUSIVE. Any other word fails before MODE is checked.
        if (ConsumeToken(TokenId.Share))
            statement.SetLockMode(LockTableMode.Share);
        else if (ConsumeToken(TokenId.Exclusive))
            statement.SetLockMode(LockTableMode.Exclusive);
        else
            return false;
        // MODE closes the statement; the node ends at it.
        if (!ConsumeToken(TokenId.Mode))
            return false;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// TRUNCATE [TABLE] name [DROP | REUSE STORAGE] [IGNORE | RESTRICT WHEN DELETE TRIGGERS]
    /// [CONTINUE | RESTART IDENTITY] [IMMEDIATE]
    /// </summary>
    private bool ParseTruncateStatement(out TruncateStatement2 statement)
    {
        statement = new TruncateStatement2(LookAheadToken.TextRange);
        Advance(); // TRUNCATE
        // TABLE is optional, so "TRUNCATE t" and "TRUNCATE TABLE t" give the same node.
        ConsumeToken(TokenId.Table);
        if (!ParseQualifiedName(out QualifiedName2 table))
            return false;
        statement.TableName = table;
        // Options are read in any order until a token starts none of them or the tokens run out.
        // IMMEDIATE is consumed without being recorded. Each recognized lead word must be followed
        // by its full keyword sequence or the statement fails.
        while (HasLookAheadToken)
        {
            if (ConsumeToken(TokenId.Drop))
            {
                // DROP and REUSE both need STORAGE after them.
                if (!ConsumeToken(TokenId.Storage)) return false;
                statement.SetStorageType(TruncateStorageType.DropStorage);
            }
            else if (ConsumeToken(TokenId.Reuse))
            {
                if (!ConsumeToken(TokenId.Storage)) return false;
                statement.SetStorageType(TruncateStorageType.ReuseStorage);
            }
            else if (ConsumeToken(TokenId.Ignore))
            {
                // IGNORE is followed directly by DELETE TRIGGERS; only RESTRICT takes WHEN first.
                if (!ConsumeToken(TokenId.Delete) || !ConsumeToken(TokenId.Triggers)) return false;
                statement.SetTriggerType(TruncateTriggerType.IgnoreDeleteTriggers);
            }
            else if (ConsumeToken(TokenId.Restrict))
            {
                if (!ConsumeToken(TokenId.When) || !ConsumeToken(TokenId.Delete) || !ConsumeToken(TokenId.Triggers)) return false;
                statement.SetTriggerType(TruncateTriggerType.RestrictWhenDeleteTriggers);
            }
            else if (ConsumeToken(TokenId.Continue))
            {
                // CONTINUE and RESTART both need IDENTITY after them.
                if (!ConsumeToken(TokenId.Identity)) return false;
                statement.SetIdentityType(TruncateIdentityType.ContinueIdentity);
            }
            else if (ConsumeToken(TokenId.Restart))
            {
                if (!ConsumeToken(TokenId.Identity)) return false;
                statement.SetIdentityType(TruncateIdentityType.RestartIdentity);
            }
            else if (!ConsumeToken(TokenId.Immediate))
                break;
        }
        // The end is the last option consumed, or the table name when there are none.
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>INSERT INTO name [(column, ...)] {fullselect | VALUES ...}</summary>
    private bool ParseInsertStatement(out InsertStatement2 statement)
    {
        statement = new InsertStatement2(LookAheadToken.TextRange);
        Advance(); // INSERT
        // INTO and the table name are both required.
        if (!ConsumeToken(TokenId.Into) || !ParseQualifiedName(out QualifiedName2 table))
            return false;
        statement.Table = table;
        // A "(" opens a column list only when the token after it cannot start a query. "INSERT
        // INTO t (a, b) VALUES ..." reads [a, b]. "INSERT INTO t (SELECT ...)" or "((" leaves the
        // parenthesis for ParseFullSelect.
        if (CurrentTokenId() == TokenId.OpenParen && !IsQueryStartAfterParen() && !ParseIdentifierList(statement.Columns))
            return false;
        // Everything after the table and column list, including a VALUES form, is read by
        // ParseFullSelect.
        if (!ParseFullSelect(out FullSelectNode query))
            return false;
        statement.Query = query;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>True when "(" opens a query (SELECT, VALUES or WITH) rather than a column list.</summary>
    private bool IsQueryStartAfterParen()
        => NextTokenIn(new[] { TokenId.Select, TokenId.Values, TokenId.With, TokenId.OpenParen });

    /// <summary>UPDATE name [[AS] alias] SET column = value {, column = value} [WHERE condition]</summary>
    private bool ParseUpdateStatement(out Db2UpdateStatement statement)
    {
        statement = new Db2UpdateStatement(LookAheadToken.TextRange);
        Advance(); // UPDATE
        // The target may carry an alias, as in "UPDATE t x SET ...".
        if (!ParseTableNameAlias(out TableNameAliasNode table))
            return false;
        statement.Table = table;
        // SET is required after the target.
        if (!ConsumeToken(TokenId.Set))
            return false;
        do
        {
            // Each item's range starts at its target column, and each assignment is a single
            // column set to a single value.
            var item = new SetClauseNode(LookAheadToken.TextRange);
            // The target is a qualified name, so "x.col = 1" is accepted.
            if (!ParseQualifiedName(out QualifiedName2 target))
                return false;
            item.SingleTarget = target;
            // The value may be DEFAULT or an expression, both read by ParseDefaultOrExpression.
            if (!ConsumeToken(TokenId.Equality) || !ParseDefaultOrExpression(out Expression value))
                return false;
            item.SingleExpression = value;
            item.EndOffset = Token.EndOffset;
            statement.SetItems.Add(item);
        }
        while (ConsumeToken(TokenId.Comma));
        // WHERE is optional; see ParseOptionalWhere for how a missing clause gives null.
        if (!ParseOptionalWhere(out WhereClauseNode? where))
            return false;
        statement.Where = where;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>DELETE FROM name [[AS] alias] [WHERE condition]</summary>
    private bool ParseDeleteStatement(out DeleteStatement2 statement)
    {
        statement = new DeleteStatement2(LookAheadToken.TextRange);
        Advance(); // DELETE
        // FROM is required, and the target may carry an alias.
        if (!ConsumeToken(TokenId.From) || !ParseTableNameAlias(out TableNameAliasNode target))
            return false;
        statement.Target = target;
        // With no WHERE, Where stays null and the statement ends at the target.
        if (!ParseOptionalWhere(out WhereClauseNode? where))
            return false;
        statement.Where = where;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    // ---------------------------------------------------------------- CREATE TABLE / VIEW / TRIGGER / USER MAPPING

    private static readonly TokenId[] TableSuffixStarts =
    [
        TokenId.Data, TokenId.Organize, TokenId.Distribute, TokenId.Partition, TokenId.Compress, TokenId.Value,
        TokenId.With, TokenId.Not, TokenId.Ccsid, TokenId.Security, TokenId.Options,
    ];

    /// <summary>
    /// TABLE name {( element {, element} ) | AS ( fullselect ) WITH NO DATA} [suffix ...], where an
    /// element is a column definition, a table constraint or a period definition. CREATE and an
    /// OR REPLACE are consumed by the caller.
    /// </summary>
    private bool ParseCreateTable(out CreateTableStatement2 statement)
    {
        // The caller has consumed CREATE and any OR REPLACE, so the lookahead here is TABLE.
        statement = new CreateTableStatement2(LookAheadToken.TextRange);
        Advance(); // TABLE
        if (!ParseQualifiedName(out QualifiedName2 name))
            return false;
        statement.TableName = name;
        // AS selects the result-table form; any other token requires a parenthesized element list.
        if (ConsumeToken(TokenId.As))
        {
            statement.Type = CreateTableType.AsResultTable;
            // The fullselect must be wrapped in parentheses and is stored as Schema.
            if (!ConsumeToken(TokenId.OpenParen) || !ParseFullSelect(out FullSelectNode query) || !ConsumeToken(TokenId.CloseParen))
                return false;
            statement.Schema = query;
            // The WITH clause is optional, and NO is optional inside it, so both "WITH DATA" and
            // "WITH NO DATA" pass. Only DATA is required after WITH.
            if (ConsumeToken(TokenId.With))
            {
                ConsumeToken(TokenId.No);
                if (!ConsumeToken(TokenId.Data))
                    return false;
            }
        }
        else
        {
            statement.Type = CreateTableType.ElementList;
            if (!ConsumeToken(TokenId.OpenParen))
                return false;
            do
            {
                var item = new Db2CreateTableItem(LookAheadToken.TextRange);
                // TableConstraintStartBits is indexed by the numeric token id, and a nonzero entry
                // marks a token that opens a table constraint. It is checked before PERIOD and the
                // column fallback, so such a token is never read as a column name.
                if (TableConstraintStartBits[(int)LookAheadToken.Id] != 0)
                {
                    if (!ParseTableConstraint(out TableConstraintNode2 constraint))
                        return false;
                    item.ConstraintItem = constraint;
                    item.SetItemType(TableItemType.TableConstraint);
                }
                else if (CurrentTokenId() == TokenId.Period)
                {
                    // PERIOD starts a period definition, stored as ExtraItem.
                    if (!ParsePeriodDefinition(out PeriodDefinitionNode period))
                        return false;
                    item.ExtraItem = period;
                    item.SetItemType(TableItemType.Period);
                }
                else
                {
                    // Any other token starts a column definition, read by ParseNicknameDefinition.
                    if (!ParseNicknameDefinition(out ColumnDefinitionNode8 column))
                        return false;
                    item.ColumnItem = column;
                    item.SetItemType(TableItemType.Column);
                }
                // Each item ends at its own last token, and items keep source order.
                item.EndOffset = Token.EndOffset;
                statement.Items.Add(item);
            }
            while (ConsumeToken(TokenId.Comma));
            // The element list must close with ")", so a trailing comma or a stray token fails
            // here.
            if (!ConsumeToken(TokenId.CloseParen))
                return false;
        }
        // Suffixes are read while the lookahead is in TableSuffixStarts. A new suffix kind needs
        // its first token added to that array; otherwise the loop stops before it and the
        // statement ends there.
        while (LookAheadIn(TableSuffixStarts))
        {
            if (!ParseTableSuffix(out TableDefinitionStatement3 suffix))
                return false;
            statement.Suffixes.Add(suffix);
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>VIEW name [(column, ...)] AS [WITH common-table-expressions] fullselect [WITH CHECK OPTION]</summary>
    private bool ParseCreateView(out CreateViewStatement5 statement)
    {
        // The caller has consumed CREATE; the lookahead here is VIEW.
        statement = new CreateViewStatement5(LookAheadToken.TextRange);
        Advance(); // VIEW
        if (!ParseQualifiedName(out QualifiedName2 name))
            return false;
        statement.ViewName = name;
        // The column list is optional and is stored in Aliases.
        if (CurrentTokenId() == TokenId.OpenParen && !ParseIdentifierList(statement.Aliases))
            return false;
        // AS is required before the view's query.
        if (!ConsumeToken(TokenId.As))
            return false;
        // A WITH before the query holds common table expressions, read by ParseFieldList into
        // With.
        if (CurrentTokenId() == TokenId.With)
        {
            if (!ParseFieldList(out WithClauseNode2 with))
                return false;
            statement.With = with;
        }
        if (!ParseFullSelect(out FullSelectNode query))
            return false;
        statement.Query = query;
        // A WITH after the query can only be the check option here. CASCADED or LOCAL is skipped
        // without being recorded, then CHECK OPTION is required.
        if (CurrentTokenId() == TokenId.With)
        {
            Advance();
            if (CurrentTokenId() is TokenId.Cascaded or TokenId.Local)
                Advance();
            if (!ConsumeToken(TokenId.Check) || !ConsumeToken(TokenId.Option))
                return false;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// USER MAPPING FOR {user | USER} SERVER server-name [OPTIONS (name 'value' {, name 'value'})]
    /// </summary>
    private bool ParseCreateUser(out AlterItemsStatement statement)
    {
        // The node's range starts at USER.
        statement = new AlterItemsStatement(LookAheadToken.TextRange);
        Advance(); // USER
        // USER must be followed by MAPPING FOR.
        if (!ConsumeToken(TokenId.Mapping) || !ConsumeToken(TokenId.For))
            return false;
        // The user is read as an identifier and stored in Target.
        if (!ParseIdentifier(out IdentifierExpression user))
            return false;
        statement.Target = user;
        // SERVER and the server name are required, and the name is stored in Source.
        if (!ConsumeToken(TokenId.Server) || !ParseIdentifier(out IdentifierExpression server))
            return false;
        statement.Source = server;
        // OPTIONS is optional. When present, its list must be parenthesized with at least one
        // pair.
        if (ConsumeToken(TokenId.Options))
        {
            if (!ConsumeToken(TokenId.OpenParen))
                return false;
            do
            {
                var option = new PairNode4(LookAheadToken.TextRange);
                // A leading ADD is accepted and dropped, so "ADD n 'v'" and "n 'v'" give the same
                // pair.
                ConsumeToken(TokenId.Add);
                // Each pair is a name and a string literal. Any other value form fails the
                // statement.
                if (!ParseIdentifier(out IdentifierExpression optionName) || !ParseStringLiteralNode(out StringLiteralNode value))
                    return false;
                option.First = optionName;
                option.Second = value;
                option.EndOffset = Token.EndOffset;
                statement.Items.Add(option);
            }
            while (ConsumeToken(TokenId.Comma));
            if (!ConsumeToken(TokenId.CloseParen))
                return false;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// TRIGGER name {NO CASCADE BEFORE | BEFORE | AFTER | INSTEAD OF} {INSERT | DELETE | UPDATE
    /// [OF column, ...]} ON table [REFERENCING {OLD | NEW | OLD TABLE | NEW TABLE} [AS] name ...]
    /// [FOR EACH {ROW | STATEMENT}] [MODE DB2SQL] [WHEN (condition)] statement
    /// </summary>
    private bool ParseCreateTrigger(out TriggerDefinition statement)
    {
        // The caller has consumed CREATE; the lookahead here is TRIGGER.
        statement = new TriggerDefinition(LookAheadToken.TextRange);
        Advance(); // TRIGGER
        if (!ParseQualifiedName(out QualifiedName2 name))
            return false;
        statement.TriggerName = name;
        // The timing is required. NO must be followed by CASCADE BEFORE, and INSTEAD must be
        // followed by OF.
        if (ConsumeToken(TokenId.No))
        {
            if (!ConsumeToken(TokenId.Cascade) || !ConsumeToken(TokenId.Before))
                return false;
            statement.SetTiming(TriggerTiming.NoCascadeBefore);
        }
        else if (ConsumeToken(TokenId.Before))
            statement.SetTiming(TriggerTiming.Before);
        else if (ConsumeToken(TokenId.After))
            statement.SetTiming(TriggerTiming.After);
        else if (ConsumeToken(TokenId.Instead))
        {
            if (!ConsumeToken(TokenId.Of))
                return false;
            statement.SetTiming(TriggerTiming.InsteadOf);
        }
        else
            return false;

        // The event is required. Only UPDATE may take an OF list of columns.
        if (ConsumeToken(TokenId.Insert))
            statement.SetTriggerEvent(TriggerEvent.Insert);
        else if (ConsumeToken(TokenId.Delete))
            statement.SetTriggerEvent(TriggerEvent.Delete);
        else if (ConsumeToken(TokenId.Update))
        {
            statement.SetTriggerEvent(TriggerEvent.Update);
            if (ConsumeToken(TokenId.Of))
            {
                do
                {
                    if (!ParseIdentifier(out IdentifierExpression column))
                        return false;
                    statement.UpdateColumns.Add(column);
                }
                while (ConsumeToken(TokenId.Comma));
            }
        }
        else
            return false;

        // ON and the subject table are required.
        if (!ConsumeToken(TokenId.On) || !ParseQualifiedName(out QualifiedName2 table))
            return false;
        statement.TableName = table;

        // REFERENCING may be followed by zero or more entries. The loop ends at the first token
        // that is not OLD, NEW, OLD_TABLE or NEW_TABLE.
        if (ConsumeToken(TokenId.Referencing))
        {
            while (CurrentTokenId() is TokenId.Old or TokenId.New or TokenId.Old_Table or TokenId.New_Table)
            {
                var referencing = new TriggerReferencingNode(LookAheadToken.TextRange);
                // The kind comes from two flags. For "NEW TABLE AS nt", the NEW token gives isOld
                // false; TABLE then sets isTable, giving NewTable. For "OLD o", both flags stay as
                // set, giving OldRow.
                bool isOld = CurrentTokenId() is TokenId.Old or TokenId.Old_Table;
                bool isTable = CurrentTokenId() is TokenId.Old_Table or TokenId.New_Table;
                Advance();
                // A TABLE after OLD or NEW makes the entry the table form. A TABLE after OLD_TABLE
                // or NEW_TABLE is consumed as well.
                if (ConsumeToken(TokenId.Table))
                    isTable = true;
                referencing.SetReferencingKind(isOld
                    ? (isTable ? TriggerReferencingKind.OldTable : TriggerReferencingKind.OldRow)
                    : (isTable ? TriggerReferencingKind.NewTable : TriggerReferencingKind.NewRow));
                // AS is optional before the transition name.
                ConsumeToken(TokenId.As);
                if (!ParseIdentifier(out IdentifierExpression alias))
                    return false;
                referencing.Target = alias;
                referencing.EndOffset = Token.EndOffset;
                statement.ExtraClauses.Add(referencing);
            }
        }
        // FOR EACH is optional. When present it must name ROW or STATEMENT; otherwise the
        // granularity stays unset.
        if (ConsumeToken(TokenId.For))
        {
            if (!ConsumeToken(TokenId.Each))
                return false;
            if (ConsumeToken(TokenId.Row))
                statement.SetGranularity(TriggerGranularity.ForEachRow);
            else if (ConsumeToken(TokenId.Statement))
                statement.SetGranularity(TriggerGranularity.ForEachStatement);
            else
                return false;
        }
        // MODE is accepted only as MODE DB2SQL, and it is not recorded.
        if (ConsumeToken(TokenId.Mode) && !ConsumeToken(TokenId.Db2sql))
            return false;
        // The WHEN condition must be in parentheses, and the flag is set before the condition is
        // parsed.
        if (ConsumeToken(TokenId.When))
        {
            statement.SetWhenFlag(true);
            if (!ConsumeToken(TokenId.OpenParen) || !ParseOrExpression(out Expression condition) || !ConsumeToken(TokenId.CloseParen))
                return false;
            statement.WhenCondition = condition;
        }
        // The trigger body is one statement read by ParseStatement.
        if (!ParseStatement(out Statement body))
            return false;
        statement.Body = body;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    // ---------------------------------------------------------------- GRANT / REVOKE / TRANSFER / COMMENT

    /// <summary>
    /// {ALL [PRIVILEGES] | privilege {, privilege}} ON [TABLE | INDEX] name: fills the grant kind,
    /// the privileges, the target kind and the object name of a GRANT or REVOKE.
    /// </summary>
    private bool ParsePrivilegesOn(out GrantType grantType, OwnedList<GrantStatement2> privileges, out GrantTargetType targetType, out QualifiedName2 objectName)
    {
        // The defaults stand for a privilege list on a table. They are also the out values seen
        // when the parse fails early.
        grantType = GrantType.Items;
        targetType = GrantTargetType.Table;
        objectName = null;
        // ALL, with optional PRIVILEGES, sets AllPrivileges and leaves the privileges list empty.
        if (ConsumeToken(TokenId.All))
        {
            ConsumeToken(TokenId.Privileges);
            grantType = GrantType.AllPrivileges;
        }
        else
        {
            do
            {
                var privilege = new GrantStatement2(LookAheadToken.TextRange);
                // Each privilege keyword maps to a GrantItemType. A keyword that is not listed
                // fails before it is consumed.
                GrantItemType kind = CurrentTokenId() switch
                {
                    TokenId.Alter => GrantItemType.Alter,
                    TokenId.Control => GrantItemType.Control,
                    TokenId.Delete => GrantItemType.Delete,
                    TokenId.Index => GrantItemType.Index,
                    TokenId.Insert => GrantItemType.Insert,
                    TokenId.References => GrantItemType.References,
                    TokenId.Select => GrantItemType.Select,
                    TokenId.Update => GrantItemType.Update,
                    _ => GrantItemType.Invalid,
                };
                if (kind == GrantItemType.Invalid)
                    return false;
                // The keyword is skipped only after it has been recognized.
                Advance();
                privilege.SetItemType(kind);
                // UPDATE and REFERENCES may name columns; they are read and not kept.
                if (CurrentTokenId() == TokenId.OpenParen && !ParseIdentifierList(new OwnedList<IdentifierExpression>(privilege)))
                    return false;
                privilege.EndOffset = Token.EndOffset;
                privileges.Add(privilege);
            }
            while (ConsumeToken(TokenId.Comma));
        }
        // ON is required after the privileges.
        if (!ConsumeToken(TokenId.On))
            return false;
        // INDEX sets the Index target. Otherwise TABLE is optional and the default Table target
        // stands.
        if (ConsumeToken(TokenId.Index))
            targetType = GrantTargetType.Index;
        else
            ConsumeToken(TokenId.Table);
        // The result is the name parse; on failure objectName may be null.
        return ParseQualifiedName(out objectName);
    }

    /// <summary>[USER | GROUP | ROLE] name, or PUBLIC, comma-separated</summary>
    private bool ParseGrantees(OwnedList<GrantItem> grantees)
    {
        // At least one grantee is required, and each one is appended in source order.
        do
        {
            var grantee = new GrantItem(LookAheadToken.TextRange);
            // The kind starts Invalid, and a bare name with no USER, GROUP or ROLE before it keeps
            // Invalid.
            GrantAuthorizationItemType kind = GrantAuthorizationItemType.Invalid;
            // PUBLIC takes no name, so Principal stays null for it.
            if (ConsumeToken(TokenId.Public))
                kind = GrantAuthorizationItemType.Public;
            else
            {
                if (ConsumeToken(TokenId.User))
                    kind = GrantAuthorizationItemType.User;
                else if (ConsumeToken(TokenId.Group))
                    kind = GrantAuthorizationItemType.Group;
                else if (ConsumeToken(TokenId.Role))
                    kind = GrantAuthorizationItemType.Role;
                // USER, GROUP and ROLE are each optional before the name, and the name is
                // qualified.
                if (!ParseQualifiedName(out QualifiedName2 principal))
                    return false;
                grantee.Principal = principal;
            }
            grantee.SetAuthorizationType(kind);
            grantee.EndOffset = Token.EndOffset;
            grantees.Add(grantee);
        }
        while (ConsumeToken(TokenId.Comma));
        // Returning here means every grantee parsed. A failure returns false from inside the loop
        // with the earlier grantees already added.
        return true;
    }

    /// <summary>GRANT privileges ON [TABLE | INDEX] name TO grantees [WITH GRANT OPTION]</summary>
    private bool ParseGrantStatement(out GrantStatement statement)
    {
        statement = new GrantStatement(LookAheadToken.TextRange);
        Advance(); // GRANT
        // The privileges go into Permissions, and the kind, target and name come back through the
        // out parameters.
        if (!ParsePrivilegesOn(out GrantType grantType, statement.Permissions, out GrantTargetType targetType, out QualifiedName2 objectName))
            return false;
        statement.SetGrantType(grantType);
        statement.SetTargetType(targetType);
        // The object name is kept in Principal; the grantee list goes into Objects.
        statement.Principal = objectName;
        // TO is required before the grantees.
        if (!ConsumeToken(TokenId.To) || !ParseGrantees(statement.Objects))
            return false;
        // WITH must be followed by GRANT OPTION, which sets the grant-option flag.
        if (ConsumeToken(TokenId.With))
        {
            if (!ConsumeToken(TokenId.Grant) || !ConsumeToken(TokenId.Option))
                return false;
            statement.SetGrantOption(true);
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>REVOKE privileges ON [TABLE | INDEX] name FROM grantees [BY ALL]</summary>
    private bool ParseRevokeStatement(out GrantStatementNode statement)
    {
        statement = new GrantStatementNode(LookAheadToken.TextRange);
        Advance(); // REVOKE
        // REVOKE shares the privilege parsing with GRANT, filling Privileges.
        if (!ParsePrivilegesOn(out GrantType grantType, statement.Privileges, out GrantTargetType targetType, out QualifiedName2 objectName))
            return false;
        statement.SetGrantType(grantType);
        statement.SetTargetType(targetType);
        // The object name is kept in Subject, and the grantees go into Grantees after FROM.
        statement.Subject = objectName;
        if (!ConsumeToken(TokenId.From) || !ParseGrantees(statement.Grantees))
            return false;
        // BY must be followed by ALL; otherwise the statement fails.
        if (ConsumeToken(TokenId.By))
        {
            if (!ConsumeToken(TokenId.All))
                return false;
            statement.SetRevokeBy(RevokeByType.All);
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// TRANSFER OWNERSHIP OF object-kind name TO {USER name | ROLE name | SESSION_USER}
    /// [PRESERVE PRIVILEGES]
    /// </summary>
    private bool ParseTransferStatement(out TransferStatement statement)
    {
        statement = new TransferStatement(LookAheadToken.TextRange);
        Advance(); // TRANSFER
        // OWNERSHIP OF is required before the object kind.
        if (!ConsumeToken(TokenId.Ownership) || !ConsumeToken(TokenId.Of))
            return false;
        // The object-kind keyword maps by name. Enum.TryParse reads the TokenId member name as a
        // TransferTargetType member, case-sensitively, so renaming a member in either enum breaks
        // the mapping. No match, or a match on Invalid, fails.
        if (!Enum.TryParse(CurrentTokenId().ToString(), out TransferTargetType targetType) || targetType == TransferTargetType.Invalid)
            return false;
        // The kind token is consumed only after it has mapped.
        Advance();
        statement.SetTargetType(targetType);
        // The object name is stored as Source.
        if (!ParseQualifiedName(out QualifiedName2 source))
            return false;
        statement.Source = source;
        if (!ConsumeToken(TokenId.To))
            return false;
        // SESSION_USER takes no name and leaves Destination null. USER or ROLE must be followed by
        // a qualified name.
        if (ConsumeToken(TokenId.Session_User))
            statement.SetNewOwnerType(TransferNewOwnerType.SessionUser);
        else
        {
            if (ConsumeToken(TokenId.User))
                statement.SetNewOwnerType(TransferNewOwnerType.User);
            else if (ConsumeToken(TokenId.Role))
                statement.SetNewOwnerType(TransferNewOwnerType.Role);
            else
                return false;
            if (!ParseQualifiedName(out QualifiedName2 owner))
                return false;
            statement.Destination = owner;
        }
        // PRESERVE must be followed by PRIVILEGES, and neither word is recorded.
        if (ConsumeToken(TokenId.Preserve) && !ConsumeToken(TokenId.Privileges))
            return false;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>COMMENT ON object-kind name IS 'text'; the kind is the CommentType of the keyword's name.</summary>
    private bool ParseCommentStatement(out CommentStatement statement)
    {
        statement = new CommentStatement(LookAheadToken.TextRange);
        Advance(); // COMMENT
        // ON is required after COMMENT.
        if (!ConsumeToken(TokenId.On))
            return false;
        // The object kind maps by name in the same way as in ParseTransferStatement, so
        // CommentType members must match TokenId member names exactly.
        if (!Enum.TryParse(CurrentTokenId().ToString(), out CommentType commentType) || commentType == CommentType.Invalid)
            return false;
        Advance();
        statement.SetCommentType(commentType);
        // The object name is stored in Part1.
        if (!ParseQualifiedName(out QualifiedName2 name))
            return false;
        statement.Part1 = name;
        // IS must be followed by a string literal. The text is stored in Alias, and the node ends
        // at the literal.
        if (!ConsumeToken(TokenId.Is) || !ParseStringLiteralNode(out StringLiteralNode text))
            return false;
        statement.Alias = text;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    // ---------------------------------------------------------------- table clauses

    /// <summary>FOREIGN KEY (column, ...) references-clause</summary>
    private bool ParseForeignKey(out ForeignKeyNode foreignKey)
    {
        foreignKey = new ForeignKeyNode(LookAheadToken.TextRange);
        // FOREIGN KEY is required here, so callers that switch on FOREIGN call this without
        // advancing.
        if (!ConsumeToken(TokenId.Foreign) || !ConsumeToken(TokenId.Key))
            return false;
        // The foreign key columns must be parenthesized.
        if (!ParseIdentifierList(foreignKey.Columns))
            return false;
        // ParseReferencesClause starts at the REFERENCES token itself, as the column-option caller
        // also shows. Any other token fails before it is called.
        if (CurrentTokenId() != TokenId.References || !ParseReferencesClause(out ReferenceConstraint references))
            return false;
        foreignKey.ReferencedTable = references;
        foreignKey.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One ALTER TABLE action: ADD [COLUMN] column-definition; ADD [CONSTRAINT name] {PRIMARY KEY
    /// (columns) | UNIQUE (columns) | FOREIGN KEY ... | CHECK (...)}; DROP {COLUMN name | PRIMARY
    /// KEY | CONSTRAINT name | FOREIGN KEY name | UNIQUE name | CHECK name}; VOLATILE | NOT VOLATILE.
    /// </summary>
    private bool ParseAlterTableItem(out AlterTableItemNode item)
    {
        item = new AlterTableItemNode(LookAheadToken.TextRange);
        // ADD, DROP, VOLATILE and NOT are the only lead words; anything else fails.
        if (ConsumeToken(TokenId.Add))
        {
            QualifiedName2? constraintName = null;
            // CONSTRAINT is optional. When present, its qualified name is stored in Fallback for
            // every ADD form.
            if (ConsumeToken(TokenId.Constraint) && !ParseQualifiedName(out constraintName))
                return false;
            item.Fallback = constraintName;
            switch (CurrentTokenId())
            {
                case TokenId.Primary:
                    Advance();
                    // PRIMARY KEY columns go into Columns.
                    if (!ConsumeToken(TokenId.Key) || !ParseIdentifierList(item.Columns))
                        return false;
                    item.SetItemType(AlterTableItemType.AddPrimaryKey);
                    break;
                case TokenId.Unique:
                    Advance();
                    // The UNIQUE column list is stored in Constraints, not Columns.
                    if (!ParseIdentifierList(item.Constraints))
                        return false;
                    item.SetItemType(AlterTableItemType.AddUnique);
                    break;
                case TokenId.Foreign:
                    // FOREIGN is left unconsumed because ParseForeignKey expects FOREIGN KEY
                    // itself.
                    if (!ParseForeignKey(out ForeignKeyNode foreignKey))
                        return false;
                    item.Definition = foreignKey;
                    item.SetItemType(AlterTableItemType.AddForeignKey);
                    break;
                case TokenId.Check:
                    Advance();
                    // CHECK is skipped first, and ParseCheckConstraint starts after it. The result
                    // is stored in Owner.
                    if (!ParseCheckConstraint(out CheckConstraint2 check))
                        return false;
                    item.Owner = check;
                    item.SetItemType(AlterTableItemType.AddCheck);
                    break;
                default:
                    // A constraint name must be followed by a constraint form. "ADD CONSTRAINT c x
                    // INT" fails instead of being read as a column.
                    if (constraintName is not null)
                        return false;
                    // COLUMN is optional on ADD, so "ADD x INT" and "ADD COLUMN x INT" both give
                    // AddColumn with the definition in Index.
                    ConsumeToken(TokenId.Column);
                    if (!ParseNicknameDefinition(out ColumnDefinitionNode8 column))
                        return false;
                    item.Index = column;
                    item.SetItemType(AlterTableItemType.AddColumn);
                    break;
            }
        }
        else if (ConsumeToken(TokenId.Drop))
        {
            // DROP PRIMARY KEY and DROP COLUMN name are handled first. The other drop forms share
            // the path below.
            switch (CurrentTokenId())
            {
                case TokenId.Primary:
                    Advance();
                    if (!ConsumeToken(TokenId.Key))
                        return false;
                    item.SetItemType(AlterTableItemType.DropPrimaryKey);
                    break;
                case TokenId.Column:
                    // Unlike ADD, DROP requires the COLUMN word before the column name.
                    Advance();
                    if (!ParseIdentifier(out IdentifierExpression column))
                        return false;
                    item.Column = column;
                    item.SetItemType(AlterTableItemType.DropColumn);
                    break;
                default:
                    // CONSTRAINT, FOREIGN, UNIQUE and CHECK pick the drop kind. Any other token
                    // fails before anything is consumed.
                    AlterTableItemType kind = CurrentTokenId() switch
                    {
                        TokenId.Constraint => AlterTableItemType.DropConstraint,
                        TokenId.Foreign => AlterTableItemType.DropForeignKey,
                        TokenId.Unique => AlterTableItemType.DropUnique,
                        TokenId.Check => AlterTableItemType.DropCheck,
                        _ => AlterTableItemType.Invalid,
                    };
                    if (kind == AlterTableItemType.Invalid)
                        return false;
                    Advance();
                    // For FOREIGN, KEY is optional, so "DROP FOREIGN fk" and "DROP FOREIGN KEY fk"
                    // are both accepted.
                    if (kind == AlterTableItemType.DropForeignKey)
                        ConsumeToken(TokenId.Key);
                    if (!ParseQualifiedName(out QualifiedName2 name))
                        return false;
                    // The dropped object's name goes into Fallback, the same field that holds an
                    // ADD constraint name.
                    item.Fallback = name;
                    item.SetItemType(kind);
                    break;
            }
        }
        else if (ConsumeToken(TokenId.Volatile))
        {
            // CARDINALITY is optional after VOLATILE and is not recorded.
            ConsumeToken(TokenId.Cardinality);
            item.SetItemType(AlterTableItemType.Volatile);
        }
        else if (ConsumeToken(TokenId.Not))
        {
            // NOT is accepted here only as NOT VOLATILE.
            if (!ConsumeToken(TokenId.Volatile))
                return false;
            ConsumeToken(TokenId.Cardinality);
            item.SetItemType(AlterTableItemType.NotVolatile);
        }
        else
            return false;
        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>ENFORCED | NOT ENFORCED [[NOT] TRUSTED] | {ENABLE | DISABLE} QUERY OPTIMIZATION</summary>
    private bool ParseAlterationItem(out ConstraintAlterationItem item)
    {
        item = new ConstraintAlterationItem(LookAheadToken.TextRange);
        // A bare ENFORCED maps to Enforced.
        if (ConsumeToken(TokenId.Enforced))
            item.SetItemType(ConstraintAlterationItemType.Enforced);
        else if (ConsumeToken(TokenId.Not))
        {
            // NOT must be followed by ENFORCED, and the words after it refine the kind.
            if (!ConsumeToken(TokenId.Enforced))
                return false;
            // "NOT ENFORCED TRUSTED" maps to NotEnforcedTrusted.
            if (ConsumeToken(TokenId.Trusted))
                item.SetItemType(ConstraintAlterationItemType.NotEnforcedTrusted);
            else if (CurrentTokenId() == TokenId.Not && NextTokenIn(new[] { TokenId.Trusted }))
            {
                // The two-token check matters: a NOT not followed by TRUSTED stays unconsumed and
                // is left for the caller. Only a NOT TRUSTED pair is consumed here.
                Advance();
                Advance();
                item.SetItemType(ConstraintAlterationItemType.NotEnforcedNotTrusted);
            }
            else
                item.SetItemType(ConstraintAlterationItemType.NotEnforced);
        }
        else if (ConsumeToken(TokenId.Trusted))
            item.SetItemType(ConstraintAlterationItemType.NotEnforcedTrusted);
        else if (CurrentTokenId() is TokenId.Enable or TokenId.Disable)
        {
            // A bare TRUSTED above is also recorded as NotEnforcedTrusted. For ENABLE or DISABLE,
            // the choice is taken before the keyword is skipped and then decides the kind after
            // QUERY OPTIMIZATION.
            bool enable = CurrentTokenId() == TokenId.Enable;
            Advance();
            if (!ConsumeToken(TokenId.Query) || !ConsumeToken(TokenId.Optimization))
                return false;
            item.SetItemType(enable ? ConstraintAlterationItemType.EnableQueryOptimization : ConstraintAlterationItemType.DisableQueryOptimization);
        }
        else
            return false;
        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One column option: NOT NULL; [CONSTRAINT name] {PRIMARY KEY | UNIQUE | CHECK (condition) |
    /// references-clause}; DEFAULT [value]; INLINE LENGTH n; IMPLICITLY HIDDEN; COMPRESS SYSTEM DEFAULT.
    /// </summary>
    private bool ParseColumnOption(out ColumnConstraintNode2 option)
    {
        option = new ColumnConstraintNode2(LookAheadToken.TextRange);
        // CONSTRAINT name may come before any option, including NOT NULL and DEFAULT, and is
        // stored in ConstraintName.
        if (ConsumeToken(TokenId.Constraint))
        {
            if (!ParseIdentifier(out IdentifierExpression constraintName))
                return false;
            option.ConstraintName = constraintName;
        }
        // The lookahead picks the option. An unlisted token fails, even after a CONSTRAINT name
        // has been read.
        switch (CurrentTokenId())
        {
            case TokenId.Not:
                // NOT is accepted only as NOT NULL, which sets the not-null flag.
                Advance();
                if (!ConsumeToken(TokenId.Null))
                    return false;
                option.SetNotNull(true);
                option.SetOptionType(ColumnOptionType.Nullability);
                break;
            case TokenId.Null:
                // A bare NULL records the Nullability type without the not-null flag.
                Advance();
                option.SetOptionType(ColumnOptionType.Nullability);
                break;
            case TokenId.Primary:
                Advance();
                if (!ConsumeToken(TokenId.Key))
                    return false;
                option.SetOptionType(ColumnOptionType.PrimaryKeyConstraint);
                break;
            case TokenId.Unique:
                Advance();
                option.SetOptionType(ColumnOptionType.UniqueConstraint);
                break;
            case TokenId.Check:
                Advance();
                if (!ParseCheckConstraint(out CheckConstraint2 check))
                    return false;
                option.Check = check;
                option.SetOptionType(ColumnOptionType.CheckConstraint);
                break;
            case TokenId.References:
                // REFERENCES is not skipped because ParseReferencesClause starts at that token.
                if (!ParseReferencesClause(out ReferenceConstraint references))
                    return false;
                option.ReferencesClause = references;
                option.SetOptionType(ColumnOptionType.ReferencesConstraint);
                break;
            case TokenId.With:
            case TokenId.Default:
                // WITH is accepted only directly before DEFAULT, so "WITH DEFAULT 0" and "DEFAULT
                // 0" give the same option.
                if (ConsumeToken(TokenId.With) && CurrentTokenId() != TokenId.Default)
                    return false;
                // The holder's range starts at DEFAULT, after any WITH has been consumed.
                var holder = new ExpressionHolder(LookAheadToken.TextRange);
                Advance(); // DEFAULT
                // The value is optional. When the next token cannot start an expression, Operand
                // stays unset and the holder covers DEFAULT alone.
                if (IsExpressionStart())
                {
                    if (!ParseOrExpression(out Expression value))
                        return false;
                    holder.Operand = value;
                }
                holder.EndOffset = Token.EndOffset;
                option.DefaultValue = holder;
                option.SetOptionType(ColumnOptionType.Default);
                break;
            case TokenId.Inline:
                Advance();
                // INLINE LENGTH takes one primary expression, stored in Expression.
                if (!ConsumeToken(TokenId.Length) || !ParsePrimaryExpression(out Expression length))
                    return false;
                option.Expression = length;
                option.SetOptionType(ColumnOptionType.InlineLength);
                break;
            case TokenId.Implicitly:
                Advance();
                if (!ConsumeToken(TokenId.Hidden))
                    return false;
                option.SetOptionType(ColumnOptionType.ImplicitlyHidden);
                break;
            case TokenId.Compress:
                Advance();
                // COMPRESS must be followed by SYSTEM DEFAULT.
                if (!ConsumeToken(TokenId.System) || !ConsumeToken(TokenId.Default))
                    return false;
                option.SetOptionType(ColumnOptionType.CompressSystemDefault);
                break;
            default:
                return false;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The range partitioning of a table: (partition-key {, partition-key}) (partition-element
    /// {, partition-element}), each element being [PARTITION name] boundary-spec [IN tablespace ...].
    /// </summary>
    private bool ParseChildList(out ChildListNode2 elements)
    {
        elements = new ChildListNode2(LookAheadToken.TextRange);
        // The partitioning keys come first in their own parentheses. Each key is read by
        // ParseSortKey into Elements.
        if (!ConsumeToken(TokenId.OpenParen))
            return false;
        do
        {
            if (!ParseSortKey(out OrderByItem3 key))
                return false;
            elements.Elements.Add(key);
        }
        while (ConsumeToken(TokenId.Comma));
        // The key list must close and the element list must open right after it.
        if (!ConsumeToken(TokenId.CloseParen) || !ConsumeToken(TokenId.OpenParen))
            return false;
        do
        {
            var element = new ComplexExpressionNode(LookAheadToken.TextRange);
            // PARTITION or PART before an element is optional and brings a name, stored in Source.
            if (ConsumeToken(TokenId.Partition) || ConsumeToken(TokenId.Part))
            {
                if (!ParseIdentifier(out IdentifierExpression name))
                    return false;
                element.Source = name;
            }
            // Every element needs a boundary spec, stored in Target.
            if (!ParseBoundarySpec(out PairNode6 spec))
                return false;
            element.Target = spec;
            // An element may end with an IN storage clause, which is kept in Fallback.
            // ParseStorageClause is entered at the IN token.
            if (CurrentTokenId() == TokenId.In)
            {
                if (!ParseStorageClause(out AstFallbackNode storage))
                    return false;
                element.Fallback = storage;
            }
            element.EndOffset = Token.EndOffset;
            elements.Attributes.Add(element);
        }
        while (ConsumeToken(TokenId.Comma));
        // The element list must close with ")". The node then ends there.
        if (!ConsumeToken(TokenId.CloseParen))
            return false;
        elements.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>WITH RESTRICT ON DROP</summary>
    private bool ParseWithRestrictOnDrop(out PlaceholderNode9 clause)
    {
        clause = new PlaceholderNode9(LookAheadToken.TextRange);
        // The four words must appear in order. Tokens consumed before a mismatch are not put back
        // here.
        if (!ConsumeToken(TokenId.With) || !ConsumeToken(TokenId.Restrict) || !ConsumeToken(TokenId.On) || !ConsumeToken(TokenId.Drop))
            return false;
        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>NOT LOGGED INITIALLY</summary>
    private bool ParseLoggedClause(out SimpleNode2 clause)
    {
        clause = new SimpleNode2(LookAheadToken.TextRange);
        // NOT LOGGED INITIALLY must appear in order. The node spans from NOT to INITIALLY.
        if (!ConsumeToken(TokenId.Not) || !ConsumeToken(TokenId.Logged) || !ConsumeToken(TokenId.Initially))
            return false;
        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>name [(column, ...)] AS (fullselect)</summary>
    private bool ParseCommonTableExpression(out CteNode cte)
    {
        cte = new CteNode(LookAheadToken.TextRange);
        // The name is required, followed by an optional column list.
        if (!ParseIdentifier(out IdentifierExpression name))
            return false;
        cte.Name = name;
        // The column list is stored in Columns only when "(" follows the name.
        if (CurrentTokenId() == TokenId.OpenParen && !ParseIdentifierList(cte.Columns))
            return false;
        // AS and a parenthesized fullselect are required. The node ends at the closing
        // parenthesis.
        if (!ConsumeToken(TokenId.As) || !ConsumeToken(TokenId.OpenParen))
            return false;
        if (!ParseFullSelect(out FullSelectNode query))
            return false;
        cte.Query = query;
        if (!ConsumeToken(TokenId.CloseParen))
            return false;
        cte.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>A table name, the operand of a table expression.</summary>
    private bool ParseWrapperNode(out WrapperNode node)
    {
        node = new WrapperNode(LookAheadToken.TextRange);
        // The node holds only the qualified name and spans exactly its tokens.
        if (!ParseQualifiedName(out QualifiedName2 name))
            return false;
        node.Operand = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>[NOT] name</summary>
    private bool ParseNegatableExpression(out NegatableExpression expression)
    {
        expression = new NegatableExpression(LookAheadToken.TextRange);
        // NOT is optional and only sets the negation flag. An identifier is always required after
        // it.
        if (ConsumeToken(TokenId.Not))
            expression.SetNegated(true);
        if (!ParseIdentifier(out IdentifierExpression name))
            return false;
        expression.Expression = name;
        expression.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>A key: a name or a parenthesized list of names.</summary>
    private bool ParseKeyItem(out DualListNode item)
    {
        item = new DualListNode(LookAheadToken.TextRange);
        // Both forms fill FirstList, so a reader never needs to branch on the form. "k" gives [k];
        // "(a, b)" gives [a, b].
        if (CurrentTokenId() == TokenId.OpenParen)
        {
            if (!ParseIdentifierList(item.FirstList))
                return false;
        }
        else
        {
            if (!ParseIdentifier(out IdentifierExpression name))
                return false;
            // A single name goes into the same list as the parenthesized form.
            item.FirstList.Add(name);
        }
        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>table-name [ANALYZE_TABLE (IMPLEMENTATION 'name')]</summary>
    private bool ParseAnalyzeTableClause(out OperandPairNode clause)
    {
        clause = new OperandPairNode(LookAheadToken.TextRange);
        if (!ParseQualifiedName(out QualifiedName2 name))
            return false;
        clause.Left = name;
        // ANALYZE_TABLE is optional. When present, it needs "(IMPLEMENTATION" and a string
        // literal, then ")".
        if (ConsumeToken(TokenId.Analyze_Table))
        {
            if (!ConsumeToken(TokenId.OpenParen) || !ConsumeToken(TokenId.Implementation))
                return false;
            // The wrapper's range starts at the string literal, because IMPLEMENTATION has already
            // been consumed.
            var implementation = new WrappedNode(LookAheadToken.TextRange);
            if (!ParseStringLiteralNode(out StringLiteralNode literal))
                return false;
            implementation.Inner = literal;
            clause.Right = implementation;
            if (!ConsumeToken(TokenId.CloseParen))
                return false;
        }
        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>{FINAL | NEW | OLD} TABLE (insert, update or delete statement)</summary>
    private bool ParseDataChangeTableReference(out StatementWithContextNode reference)
    {
        reference = new StatementWithContextNode(LookAheadToken.TextRange);
        // The caller has checked that the current word is FINAL, NEW or OLD. The word is skipped
        // without being recorded.
        Advance(); // FINAL, NEW or OLD
        if (!ConsumeToken(TokenId.Table) || !ConsumeToken(TokenId.OpenParen))
            return false;
        // TABLE ( must follow. The inner statement is read by ParseStatement, so its kind is not
        // limited here.
        if (!ParseStatement(out Statement statement))
            return false;
        reference.Statement = statement;
        if (!ConsumeToken(TokenId.CloseParen))
            return false;
        reference.EndOffset = Token.EndOffset;
        return true;
    }

    // ---------------------------------------------------------------- index, routine and type clauses

    /// <summary>expression [ASC | DESC | RANDOM] | BUSINESS_TIME WITHOUT OVERLAPS</summary>
    private bool ParseIndexItem(out IndexItem item)
    {
        item = new IndexItem(LookAheadToken.TextRange);
        // BUSINESS_TIME starts the special form only when WITHOUT follows. BUSINESS_TIME on its
        // own is parsed as an ordinary key expression.
        if (CurrentTokenId() == TokenId.Business_Time && NextTokenIn(new[] { TokenId.Without }))
        {
            Advance();
            Advance();
            if (!ConsumeToken(TokenId.Overlaps))
                return false;
            item.SetItemType(IndexItemType.BusinessTimeWithoutOverlaps);
        }
        else
        {
            // Any other key is a full expression, stored in KeyExpression.
            if (!ParseOrExpression(out Expression key))
                return false;
            item.KeyExpression = key;
            item.SetItemType(IndexItemType.Expression);
            // The ordering word is optional. Without ASC, DESC or RANDOM, no ordering is set.
            if (ConsumeToken(TokenId.Asc))
                item.SetOrdering(IndexColumnOrderingType.Ascending);
            else if (ConsumeToken(TokenId.Desc))
                item.SetOrdering(IndexColumnOrderingType.Descending);
            else if (ConsumeToken(TokenId.Random))
                item.SetOrdering(IndexColumnOrderingType.Random);
        }
        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One index option: IN name; SPECIFICATION ONLY; INCLUDE (columns); [NOT] CLUSTER; PCTFREE n;
    /// MINPCTUSED n; {ALLOW | DISALLOW} REVERSE SCANS; PAGE SPLIT {SYMMETRIC | HIGH | LOW};
    /// COLLECT [SAMPLED] [DETAILED] STATISTICS; COMPRESS {YES | NO}. The option is recorded by its
    /// range.
    /// </summary>
    private bool ParseIndexOption(out IndexOptions option)
    {
        option = new IndexOptions(LookAheadToken.TextRange);
        // Each option is checked for its complete keyword sequence. Names, numbers and column
        // lists inside it are parsed and then dropped, so the node does not show which option it
        // was.
        switch (CurrentTokenId())
        {
            case TokenId.In:
                Advance();
                // IN needs a name, which is read and discarded.
                if (!ParseIdentifier(out IdentifierExpression _))
                    return false;
                break;
            case TokenId.Specification:
                Advance();
                if (!ConsumeToken(TokenId.Only))
                    return false;
                break;
            case TokenId.Include:
                Advance();
                // The INCLUDE list is parsed into a list owned by the option node, and that list
                // is not stored in any field.
                if (!ParseIdentifierList(new OwnedList<IdentifierExpression>(option)))
                    return false;
                break;
            case TokenId.Not:
                Advance();
                if (!ConsumeToken(TokenId.Cluster))
                    return false;
                break;
            case TokenId.Cluster:
                Advance();
                break;
            case TokenId.Pctfree:
            case TokenId.Minpctused:
                Advance();
                // PCTFREE and MINPCTUSED each take one primary expression, which is read and
                // discarded.
                if (!ParsePrimaryExpression(out Expression _))
                    return false;
                break;
            case TokenId.Allow:
            case TokenId.Disallow:
                Advance();
                if (!ConsumeToken(TokenId.Reverse) || !ConsumeToken(TokenId.Scans))
                    return false;
                break;
            case TokenId.Page:
                Advance();
                if (!ConsumeToken(TokenId.Split))
                    return false;
                // PAGE SPLIT must end with SYMMETRIC, HIGH or LOW.
                if (!ConsumeToken(TokenId.Symmetric) && !ConsumeToken(TokenId.High) && !ConsumeToken(TokenId.Low))
                    return false;
                break;
            case TokenId.Collect:
                Advance();
                // SAMPLED and DETAILED are each optional, in that order, before the required
                // STATISTICS.
                ConsumeToken(TokenId.Sampled);
                ConsumeToken(TokenId.Detailed);
                if (!ConsumeToken(TokenId.Statistics))
                    return false;
                break;
            case TokenId.Compress:
                Advance();
                if (!ConsumeToken(TokenId.Yes) && !ConsumeToken(TokenId.No))
                    return false;
                break;
            default:
                return false;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>The routine characteristics that are fixed keyword sequences.</summary>
    private static readonly (TokenId[] Words, RoutineCharacteristicType Type)[] RoutineCharacteristicWords =
    [
        ([TokenId.Language, TokenId.Sql], RoutineCharacteristicType.LanguageSql),
        ([TokenId.Language, TokenId.C], RoutineCharacteristicType.LanguageC),
        ([TokenId.Language, TokenId.Java], RoutineCharacteristicType.LanguageJava),
        ([TokenId.Language, TokenId.Ole], RoutineCharacteristicType.LanguageOle),
        ([TokenId.Language, TokenId.Cobol], RoutineCharacteristicType.LanguageCobol),
        ([TokenId.Language, TokenId.Clr], RoutineCharacteristicType.LanguageClr),
        ([TokenId.Parameter, TokenId.Style, TokenId.Sql], RoutineCharacteristicType.ParameterStyleSql),
        ([TokenId.Parameter, TokenId.Style, TokenId.Db2general], RoutineCharacteristicType.ParameterStyleDb2General),
        ([TokenId.Parameter, TokenId.Style, TokenId.Java], RoutineCharacteristicType.ParameterStyleJava),
        ([TokenId.Parameter, TokenId.Style, TokenId.General, TokenId.With, TokenId.Nulls], RoutineCharacteristicType.ParameterStyleGeneralWithNulls),
        ([TokenId.Parameter, TokenId.Style, TokenId.General], RoutineCharacteristicType.ParameterStyleGeneral),
        ([TokenId.Not, TokenId.Deterministic], RoutineCharacteristicType.NotDeterministic),
        ([TokenId.Deterministic], RoutineCharacteristicType.Deterministic),
        ([TokenId.No, TokenId.External, TokenId.Action], RoutineCharacteristicType.NoExternalAction),
        ([TokenId.External, TokenId.Action], RoutineCharacteristicType.ExternalAction),
        ([TokenId.No, TokenId.Sql], RoutineCharacteristicType.NoSql),
        ([TokenId.Contains, TokenId.Sql], RoutineCharacteristicType.ContainsSql),
        ([TokenId.Reads, TokenId.Sql, TokenId.Data], RoutineCharacteristicType.ReadsSqlData),
        ([TokenId.Modifies, TokenId.Sql, TokenId.Data], RoutineCharacteristicType.ModifiesSqlData),
        ([TokenId.Called, TokenId.On, TokenId.Null, TokenId.Input], RoutineCharacteristicType.CalledOnNullInput),
        ([TokenId.Returns, TokenId.Null, TokenId.On, TokenId.Null, TokenId.Input], RoutineCharacteristicType.ReturnsNullOnNullInput),
        ([TokenId.Not, TokenId.Fenced, TokenId.Not, TokenId.Threadsafe], RoutineCharacteristicType.NotFencedNotThreadsafe),
        ([TokenId.Not, TokenId.Fenced, TokenId.Threadsafe], RoutineCharacteristicType.NotFencedThreadsafe),
        ([TokenId.Not, TokenId.Fenced], RoutineCharacteristicType.NotFenced),
        ([TokenId.Fenced, TokenId.Not, TokenId.Threadsafe], RoutineCharacteristicType.FencedNotThreadsafe),
        ([TokenId.Fenced, TokenId.Threadsafe], RoutineCharacteristicType.FencedThreadsafe),
        ([TokenId.Fenced], RoutineCharacteristicType.Fenced),
        ([TokenId.No, TokenId.Final, TokenId.Call], RoutineCharacteristicType.NoFinalCall),
        ([TokenId.Final, TokenId.Call], RoutineCharacteristicType.FinalCall),
        ([TokenId.No, TokenId.Scratchpad], RoutineCharacteristicType.NoScratchpad),
        ([TokenId.Scratchpad], RoutineCharacteristicType.Scratchpad),
        ([TokenId.No, TokenId.Dbinfo], RoutineCharacteristicType.NoDbInfo),
        ([TokenId.Dbinfo], RoutineCharacteristicType.DbInfo),
        ([TokenId.Allow, TokenId.Parallel], RoutineCharacteristicType.AllowParallel),
        ([TokenId.Disallow, TokenId.Parallel], RoutineCharacteristicType.DisallowParallel),
        ([TokenId.Inherit, TokenId.Special, TokenId.Registers], RoutineCharacteristicType.InheritSpecialRegisters),
        ([TokenId.Program, TokenId.Type, TokenId.Sub], RoutineCharacteristicType.ProgramTypeSub),
        ([TokenId.Program, TokenId.Type, TokenId.Main], RoutineCharacteristicType.ProgramTypeMain),
        ([TokenId.Autonomous], RoutineCharacteristicType.Autonomous),
        ([TokenId.Not, TokenId.Secured], RoutineCharacteristicType.NotSecured),
        ([TokenId.Secured], RoutineCharacteristicType.Secured),
        ([TokenId.New, TokenId.Savepoint, TokenId.Level], RoutineCharacteristicType.NewSavepointLevel),
        ([TokenId.Old, TokenId.Savepoint, TokenId.Level], RoutineCharacteristicType.OldSavepointLevel),
    ];

    /// <summary>
    /// One routine characteristic: a keyword sequence of RoutineCharacteristicWords, SPECIFIC name,
    /// EXTERNAL NAME 'name', DYNAMIC RESULT SETS n, or PARAMETER CCSID {ASCII | UNICODE}.
    /// </summary>
    private bool ParseRoutineCharacteristic(out RoutineCharacteristicClause clause)
    {
        clause = new RoutineCharacteristicClause(LookAheadToken.TextRange);
        // RoutineCharacteristicWords is scanned in order and the first match wins, so a longer
        // sequence must come before any shorter one it starts with. "NOT FENCED THREADSAFE" would
        // match NOT FENCED if that entry came first, leaving THREADSAFE unparsed.
        foreach (var (words, type) in RoutineCharacteristicWords)
        {
            // LookAheadSequence tests the upcoming tokens against the whole sequence, so a partial
            // match moves on to the next entry.
            if (!LookAheadSequence(words))
                continue;
            // Exactly as many tokens as the matched sequence holds are consumed, so the clause
            // ends at its last word.
            for (int i = 0; i < words.Length; i++)
                Advance();
            clause.SetCharacteristicType(type);
            clause.EndOffset = Token.EndOffset;
            return true;
        }
        // Characteristics that carry a value are tried only after the table finds no match.
        if (ConsumeToken(TokenId.Specific))
        {
            if (!ParseQualifiedName(out QualifiedName2 name))
                return false;
            clause.Label = name;
            clause.SetCharacteristicType(RoutineCharacteristicType.Specific);
        }
        else if (ConsumeToken(TokenId.External))
        {
            // A bare EXTERNAL reaches here only when EXTERNAL ACTION did not match. The next word
            // must be non-reserved; it is read as an identifier and dropped.
            if (!IsNonReservedWord() || !ParseIdentifier(out IdentifierExpression _))
                return false; // NAME
            if (!ParsePrimaryExpression(out Expression externalName))
                return false;
            clause.Expression = externalName;
            clause.SetCharacteristicType(RoutineCharacteristicType.ExternalName);
        }
        else if (ConsumeToken(TokenId.Dynamic))
        {
            // DYNAMIC must be followed by RESULT SETS and a count, stored in Expression.
            if (!ConsumeToken(TokenId.Result) || !ConsumeToken(TokenId.Sets) || !ParsePrimaryExpression(out Expression count))
                return false;
            clause.Expression = count;
            clause.SetCharacteristicType(RoutineCharacteristicType.DynamicResultSets);
        }
        else if (CurrentTokenId() == TokenId.Parameter && NextTokenIn(new[] { TokenId.Ccsid }))
        {
            // PARAMETER is consumed only when CCSID follows; the PARAMETER STYLE forms were
            // matched by the table. ParseCcsidClause is then entered at CCSID.
            Advance();
            if (!ParseCcsidClause(out CcsidNode ccsid))
                return false;
            clause.Name = ccsid;
            clause.SetCharacteristicType(RoutineCharacteristicType.ParameterCcsid);
        }
        else
            return false;
        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One user-defined type option: [NOT] INSTANTIABLE; [NOT] FINAL; WITHOUT COMPARISONS; INLINE
    /// LENGTH n; MODE DB2SQL; WITH FUNCTION ACCESS; REF USING type; CAST (SOURCE AS REF) WITH name;
    /// CAST (REF AS SOURCE) WITH name.
    /// </summary>
    private bool ParseTypeMember(out TypeMember member)
    {
        member = new TypeMember(LookAheadToken.TextRange);
        // NOT is accepted only before INSTANTIABLE or FINAL.
        if (ConsumeToken(TokenId.Not))
        {
            if (ConsumeToken(TokenId.Instantiable))
                member.SetTypeOption(TypeOption.NotInstantiable);
            else if (ConsumeToken(TokenId.Final))
                member.SetTypeOption(TypeOption.NotFinal);
            else
                return false;
        }
        else if (ConsumeToken(TokenId.Instantiable))
            member.SetTypeOption(TypeOption.Instantiable);
        else if (ConsumeToken(TokenId.Final))
            member.SetTypeOption(TypeOption.Final);
        else if (ConsumeToken(TokenId.Without))
        {
            if (!ConsumeToken(TokenId.Comparisons))
                return false;
            member.SetTypeOption(TypeOption.WithoutComparisons);
        }
        else if (ConsumeToken(TokenId.Inline))
        {
            // INLINE LENGTH takes one primary expression, which is read and discarded.
            if (!ConsumeToken(TokenId.Length) || !ParsePrimaryExpression(out Expression _))
                return false;
            member.SetTypeOption(TypeOption.InlineLength);
        }
        else if (ConsumeToken(TokenId.Mode))
        {
            if (!ConsumeToken(TokenId.Db2sql))
                return false;
            member.SetTypeOption(TypeOption.ModeDb2Sql);
        }
        else if (ConsumeToken(TokenId.With))
        {
            if (!ConsumeToken(TokenId.Function) || !ConsumeToken(TokenId.Access))
                return false;
            member.SetTypeOption(TypeOption.WithFunctionAccess);
        }
        else if (ConsumeToken(TokenId.Ref))
        {
            // REF USING takes a data type, stored in Modifier.
            if (!ConsumeToken(TokenId.Using) || !ParseDataType(out DataTypeNode type))
                return false;
            member.Modifier = type;
            member.SetTypeOption(TypeOption.RefUsing);
        }
        else if (ConsumeToken(TokenId.Cast))
        {
            if (!ConsumeToken(TokenId.OpenParen))
                return false;
            // The first word inside CAST picks the direction, and the second must be the other
            // word. "CAST (REF AS SOURCE) WITH f" reads REF, then needs SOURCE, giving
            // CastRefAsSource with Left set to f.
            bool sourceFirst = ConsumeToken(TokenId.Source);
            if (!sourceFirst && !ConsumeToken(TokenId.Ref))
                return false;
            // AS, the opposite word and ")" must follow in that order.
            if (!ConsumeToken(TokenId.As) || !ConsumeToken(sourceFirst ? TokenId.Ref : TokenId.Source) || !ConsumeToken(TokenId.CloseParen))
                return false;
            // WITH and the cast function's qualified name are required after the parenthesis.
            if (!ConsumeToken(TokenId.With) || !ParseQualifiedName(out QualifiedName2 function))
                return false;
            member.Left = function;
            member.SetTypeOption(sourceFirst ? TypeOption.CastSourceAsRef : TypeOption.CastRefAsSource);
        }
        else
            return false;
        member.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// [OVERRIDING] METHOD name ([parameter type {, parameter type}]) RETURNS type {routine
    /// characteristic}
    /// </summary>
    private bool ParseMethodSpecification(out FlaggedQuery method)
    {
        method = new FlaggedQuery(LookAheadToken.TextRange);
        // OVERRIDING is optional, and SetAll(true) records it.
        if (ConsumeToken(TokenId.Overriding))
            method.SetAll(true);
        // METHOD and the method name are required. The name is stored in Source.
        if (!ConsumeToken(TokenId.Method) || !ParseIdentifier(out IdentifierExpression name))
            return false;
        method.Source = name;
        if (!ConsumeToken(TokenId.OpenParen))
            return false;
        // An immediate ")" gives an empty parameter list. Otherwise each parameter is a name and a
        // data type, stored in order in Columns.
        if (CurrentTokenId() != TokenId.CloseParen)
        {
            do
            {
                var parameter = new ChildPairNode(LookAheadToken.TextRange);
                if (!ParseIdentifier(out IdentifierExpression parameterName) || !ParseDataType(out DataTypeNode parameterType))
                    return false;
                parameter.Left = parameterName;
                parameter.Right = parameterType;
                parameter.EndOffset = Token.EndOffset;
                method.Columns.Add(parameter);
            }
            while (ConsumeToken(TokenId.Comma));
        }
        // ")" RETURNS and the return type are required. The return type is stored in Limit.
        if (!ConsumeToken(TokenId.CloseParen) || !ConsumeToken(TokenId.Returns) || !ParseDataType(out DataTypeNode returnType))
            return false;
        method.Limit = returnType;
        // Characteristics are read while RoutineCharacteristicStartTokens marks the lookahead,
        // with the array indexed by the numeric token id. A marked token that
        // ParseRoutineCharacteristic cannot finish fails the method instead of ending the loop.
        while (RoutineCharacteristicStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseRoutineCharacteristic(out RoutineCharacteristicClause characteristic))
                return false;
            method.Orders.Add(characteristic);
        }
        method.EndOffset = Token.EndOffset;
        return true;
    }

    // ---------------------------------------------------------------- MERGE and query options

    /// <summary>
    /// WHEN [NOT] MATCHED [AND condition] THEN {UPDATE SET column = value, ... | DELETE | INSERT
    /// [(column, ...)] VALUES (value, ...)}
    /// </summary>
    private bool ParseMergeWhenClause(out MergeWhenNode clause)
    {
        clause = new MergeWhenNode(LookAheadToken.TextRange);
        // WHEN is consumed here, so the caller loops while the lookahead is WHEN.
        if (!ConsumeToken(TokenId.When))
            return false;
        ConsumeToken(TokenId.Not);
        if (!ConsumeToken(TokenId.Matched))
            return false;
        // AND adds an extra search condition, stored in Condition.
        if (ConsumeToken(TokenId.And))
        {
            if (!ParseOrExpression(out Expression condition))
                return false;
            clause.Condition = condition;
        }
        if (!ConsumeToken(TokenId.Then))
            return false;
        // THEN must be followed by UPDATE, DELETE or INSERT.
        if (ConsumeToken(TokenId.Update))
        {
            clause.SetActionType(MergeActionType.Update);
            if (!ConsumeToken(TokenId.Set))
                return false;
            // Each assignment is one qualified column, "=", and DEFAULT or an expression, the same
            // as in ParseUpdateStatement.
            do
            {
                var item = new SetClauseNode(LookAheadToken.TextRange);
                if (!ParseQualifiedName(out QualifiedName2 target))
                    return false;
                item.SingleTarget = target;
                if (!ConsumeToken(TokenId.Equality) || !ParseDefaultOrExpression(out Expression value))
                    return false;
                item.SingleExpression = value;
                item.EndOffset = Token.EndOffset;
                clause.UpdateItems.Add(item);
            }
            while (ConsumeToken(TokenId.Comma));
        }
        else if (ConsumeToken(TokenId.Delete))
            clause.SetActionType(MergeActionType.Delete);
        else if (ConsumeToken(TokenId.Insert))
        {
            clause.SetActionType(MergeActionType.Insert);
            // The column list is optional and goes into InsertItems.
            if (CurrentTokenId() == TokenId.OpenParen && !ParseIdentifierList(clause.InsertItems))
                return false;
            // The values node starts at VALUES, and exactly one parenthesized row follows.
            var values = new ValuesClauseNode(LookAheadToken.TextRange);
            if (!ConsumeToken(TokenId.Values) || !ConsumeToken(TokenId.OpenParen))
                return false;
            // The row needs at least one value. Each value may be DEFAULT or an expression.
            var row = new ExpressionListNode4(LookAheadToken.TextRange);
            do
            {
                if (!ParseDefaultOrExpression(out Expression value))
                    return false;
                row.Expressions.Add(value);
            }
            while (ConsumeToken(TokenId.Comma));
            if (!ConsumeToken(TokenId.CloseParen))
                return false;
            row.EndOffset = Token.EndOffset;
            values.Rows.Add(row);
            values.EndOffset = Token.EndOffset;
            clause.Values = values;
        }
        else
            return false;
        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>USE AND KEEP {SHARE | UPDATE | EXCLUSIVE} LOCKS</summary>
    private bool ParseUseAndKeepLocksClause(out LockTableNode clause)
    {
        clause = new LockTableNode(LookAheadToken.TextRange);
        // USE AND KEEP must appear in order before the lock word.
        if (!ConsumeToken(TokenId.Use) || !ConsumeToken(TokenId.And) || !ConsumeToken(TokenId.Keep))
            return false;
        // The lock word must be SHARE, UPDATE or EXCLUSIVE, and LOCKS must follow it.
        if (ConsumeToken(TokenId.Share))
            clause.SetLockType(LocksType.Share);
        else if (ConsumeToken(TokenId.Update))
            clause.SetLockType(LocksType.Update);
        else if (ConsumeToken(TokenId.Exclusive))
            clause.SetLockType(LocksType.Exclusive);
        else
            return false;
        if (!ConsumeToken(TokenId.Locks))
            return false;
        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// RETURN DATA UNTIL FEDERATED SQLSTATE [VALUE] 'state' [SQLCODE code {, code}] {, ...}: each
    /// condition is a list whose Head is the state and whose Items are the codes.
    /// </summary>
    private bool ParseReturnDataOption(out ItemListNode9 option)
    {
        option = new ItemListNode9(LookAheadToken.TextRange);
        // RETURN DATA UNTIL must appear in order before the first condition.
        if (!ConsumeToken(TokenId.Return) || !ConsumeToken(TokenId.Data) || !ConsumeToken(TokenId.Until))
            return false;
        do
        {
            var condition = new ExpressionListNode(LookAheadToken.TextRange);
            // Each condition needs FEDERATED SQLSTATE, an optional VALUE, and a state expression
            // stored in Head.
            if (!ConsumeToken(TokenId.Federated) || !ConsumeToken(TokenId.Sqlstate))
                return false;
            ConsumeToken(TokenId.Value);
            if (!ParsePrimaryExpression(out Expression state))
                return false;
            condition.Head = state;
            // SQLCODE is optional. It takes one or more codes, stored in Items.
            if (ConsumeToken(TokenId.Sqlcode))
            {
                // A comma continues the code list only when FEDERATED does not follow it. In
                // "SQLCODE 100, 200, FEDERATED ...", the codes are [100, 200], and the last comma
                // is left for the outer loop to start the next condition.
                do
                {
                    if (!ParsePrimaryExpression(out Expression code))
                        return false;
                    condition.Items.Add(code);
                }
                while (CurrentTokenId() == TokenId.Comma && !NextTokenIn(new[] { TokenId.Federated }) && ConsumeToken(TokenId.Comma));
            }
            condition.EndOffset = Token.EndOffset;
            // Conditions are kept in source order, and each ends at its last code or its state.
            option.Items.Add(condition);
        }
        while (ConsumeToken(TokenId.Comma));
        option.EndOffset = Token.EndOffset;
        return true;
    }
}
