/*
 * Control statements of a Teradata stored-procedure body, written from ParseStatement's dispatch
 * and the nodes the binder reads: DECLARE ... HANDLER, CASE, WHILE, FOR, LOOP, REPEAT, LEAVE and
 * ITERATE. A loop may carry a begin label ("name:") and repeat it after END; the body is a list
 * of statements, each ended by a semicolon, read by ParseStatement until the closing keyword.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    /// <summary>
    /// DECLARE CONTINUE | EXIT | UNDO HANDLER FOR condition [, ...] statement. The conditions are
    /// SQLSTATE [VALUE] 'xxxxx', SQLEXCEPTION, SQLWARNING, NOT FOUND or a condition name.
    /// </summary>
    private bool ParseHandlerDeclaration(out HandlerStatement handler)
    {
        handler = new HandlerStatement(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Declare)) return false;
        switch (PeekTokenKind())
        {
            case TokenId.Continue: handler.SetKind(HandlerKind.Continue); break;
            case TokenId.Exit: handler.SetKind(HandlerKind.Exit); break;
            case TokenId.Undo: handler.SetKind(HandlerKind.Undo); break;
            default: return false;
        }
        Advance();
        if (!ExpectToken(TokenId.Handler) || !ExpectToken(TokenId.For)) return false;
        do
        {
            if (handler.Conditions.Count > 0)
                Advance(); // the comma
            switch (PeekTokenKind())
            {
                case TokenId.Sqlstate:
                    Advance();
                    if (PeekTokenKind() == TokenId.Value)
                        Advance();
                    if (!ExpectToken(TokenId.StringLiteral)) return false;
                    handler.Conditions.Add(HandlerConditionKind.SqlState);
                    break;
                case TokenId.Sqlexception:
                    Advance();
                    handler.Conditions.Add(HandlerConditionKind.SqlException);
                    break;
                case TokenId.Sqlwarning:
                    Advance();
                    handler.Conditions.Add(HandlerConditionKind.SqlWarning);
                    break;
                case TokenId.Not:
                    Advance();
                    if (!ExpectToken(TokenId.Found)) return false;
                    handler.Conditions.Add(HandlerConditionKind.NotFound);
                    break;
                default:
                    if (!ParseObjectName(out IdentifierNode _)) return false;
                    handler.Conditions.Add(HandlerConditionKind.Named);
                    break;
            }
        }
        while (PeekTokenKind() == TokenId.Comma);
        if (!ParseStatement(out Statement body)) return false;
        handler.Body = body;
        handler.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// CASE [operand] WHEN value-or-condition THEN statements ... [ELSE statements] END CASE: the
    /// operand goes to Condition, each WHEN to Clauses and the ELSE statements to Statements.
    /// </summary>
    private bool ParseStatementBlock(out StatementBlock2 block)
    {
        block = new StatementBlock2(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Case)) return false;
        if (PeekTokenKind() != TokenId.When)
        {
            if (!ParseOrExpression(out Expression operand)) return false;
            block.Condition = operand;
        }
        while (PeekTokenKind() == TokenId.When)
        {
            var clause = new BlockStatementNode(LookAheadToken.TextRange);
            Advance();
            if (!ParseOrExpression(out Expression condition)) return false;
            clause.Condition = condition;
            if (!ExpectToken(TokenId.Then)) return false;
            if (!ParseBodyStatements(clause.Statements, TokenId.When, TokenId.Else, TokenId.End)) return false;
            clause.EndOffset = Token.EndOffset;
            block.Clauses.Add(clause);
        }
        if (block.Clauses.Count == 0) return false;
        if (PeekTokenKind() == TokenId.Else)
        {
            Advance();
            if (!ParseBodyStatements(block.Statements, TokenId.End)) return false;
        }
        if (!ExpectToken(TokenId.End) || !ExpectToken(TokenId.Case)) return false;
        block.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>[label:] WHILE condition DO statements END WHILE [label]</summary>
    private bool ParseWhileStatement(out ConditionalStatement6 loop)
    {
        loop = new ConditionalStatement6(LookAheadToken.TextRange);
        if (!ParseBeginLabel(out IdentifierNode label)) return false;
        loop.Condition = label;
        if (!ExpectToken(TokenId.While)) return false;
        if (!ParseOrExpression(out Expression condition)) return false;
        loop.Expression = condition;
        if (!ExpectToken(TokenId.Do)) return false;
        if (!ParseBodyStatements(loop.Statements, TokenId.End)) return false;
        if (!ExpectToken(TokenId.End) || !ExpectToken(TokenId.While)) return false;
        if (!ParseEndLabel(out IdentifierNode endLabel)) return false;
        loop.ElseBranch = endLabel;
        loop.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// [label:] FOR variable AS [cursor CURSOR FOR] query DO statements END FOR [label]: the
    /// begin label goes to ColumnClause, the loop variable to WhereClause, the cursor to
    /// GroupClause, the query to HavingStatement and the end label to OrderClause.
    /// </summary>
    private bool ParseForStatement(out Parser.Db2.Ast.TeradataBlockStatement loop)
    {
        loop = new Parser.Db2.Ast.TeradataBlockStatement(LookAheadToken.TextRange);
        if (!ParseBeginLabel(out IdentifierNode label)) return false;
        loop.ColumnClause = label;
        if (!ExpectToken(TokenId.For)) return false;
        if (!ParseObjectName(out IdentifierNode variable)) return false;
        loop.WhereClause = variable;
        if (!ExpectToken(TokenId.As)) return false;
        if ((IsCurrentToken(TokenId.Identifier) || IsCurrentToken(TokenId.QuotedIdentifier)) && IsNextToken(TokenId.Cursor))
        {
            if (!ParseObjectName(out IdentifierNode cursor)) return false;
            loop.GroupClause = cursor;
            Advance(); // CURSOR
            if (!ExpectToken(TokenId.For)) return false;
        }
        if (!ParseStatement2(out Statement query)) return false;
        loop.HavingStatement = query;
        if (!ExpectToken(TokenId.Do)) return false;
        if (!ParseBodyStatements(loop.Statements, TokenId.End)) return false;
        if (!ExpectToken(TokenId.End) || !ExpectToken(TokenId.For)) return false;
        if (!ParseEndLabel(out IdentifierNode endLabel)) return false;
        loop.OrderClause = endLabel;
        loop.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>[label:] LOOP statements END LOOP [label]</summary>
    private bool ParseLoopStatement(out TryCatchStatement loop)
    {
        loop = new TryCatchStatement(LookAheadToken.TextRange);
        if (!ParseBeginLabel(out IdentifierNode label)) return false;
        loop.TryBlock = label;
        if (!ExpectToken(TokenId.Loop)) return false;
        if (!ParseBodyStatements(loop.BodyStatements, TokenId.End)) return false;
        if (!ExpectToken(TokenId.End) || !ExpectToken(TokenId.Loop)) return false;
        if (!ParseEndLabel(out IdentifierNode endLabel)) return false;
        loop.CatchBlock = endLabel;
        loop.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>[label:] REPEAT statements UNTIL condition END REPEAT [label]</summary>
    private bool ParseRepeatStatement(out ConditionalStatement loop)
    {
        loop = new ConditionalStatement(LookAheadToken.TextRange);
        if (!ParseBeginLabel(out IdentifierNode label)) return false;
        loop.TrueBranch = label;
        if (!ExpectToken(TokenId.Repeat)) return false;
        if (!ParseBodyStatements(loop.Branches, TokenId.Until)) return false;
        if (!ExpectToken(TokenId.Until)) return false;
        if (!ParseOrExpression(out Expression condition)) return false;
        loop.Condition = condition;
        if (!ExpectToken(TokenId.End) || !ExpectToken(TokenId.Repeat)) return false;
        if (!ParseEndLabel(out IdentifierNode endLabel)) return false;
        loop.FalseBranch = endLabel;
        loop.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>LEAVE label: the label goes to Target.</summary>
    private bool ParseAssignmentList(out AssignmentListStatement statement)
    {
        statement = new AssignmentListStatement(LookAheadToken.TextRange);
        Advance(); // LEAVE
        if (!ParseObjectName(out IdentifierNode label)) return false;
        statement.Target = label;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>ITERATE label: the label goes to WrappedNode.</summary>
    private bool TryParseSingleName(out ResultWrapperStatement statement)
    {
        statement = new ResultWrapperStatement(LookAheadToken.TextRange);
        Advance(); // ITERATE
        if (!ParseObjectName(out IdentifierNode label)) return false;
        statement.WrappedNode = label;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>An optional "label:" before a loop keyword; label stays null without one.</summary>
    private bool ParseBeginLabel(out IdentifierNode label)
    {
        label = null;
        if ((IsCurrentToken(TokenId.Identifier) || IsCurrentToken(TokenId.QuotedIdentifier)) && IsNextToken(TokenId.Colon))
        {
            if (!ParseObjectName(out label)) return false;
            Advance(); // the colon
        }
        return true;
    }

    /// <summary>An optional label after END WHILE, END FOR, END LOOP or END REPEAT.</summary>
    private bool ParseEndLabel(out IdentifierNode label)
    {
        label = null;
        if (IsCurrentToken(TokenId.Identifier) || IsCurrentToken(TokenId.QuotedIdentifier))
            return ParseObjectName(out label);
        return true;
    }

    /// <summary>
    /// Statements, each ended by a semicolon, until one of the closing keywords (or the end of the
    /// script) stands at the look-ahead.
    /// </summary>
    private bool ParseBodyStatements(OwnedList<Statement> statements, params TokenId[] closers)
    {
        while (!IsAtEnd && System.Array.IndexOf(closers, PeekTokenKind()) < 0)
        {
            if (PeekTokenKind() == TokenId.Semicolon)
            {
                Advance();
                continue;
            }
            if (!ParseStatement(out Statement statement)) return false;
            statements.Add(statement);
        }
        return !IsAtEnd;
    }
}
