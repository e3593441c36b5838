/*
 * The statement-level query readers of the Sybase parser that no sibling holds under the shape
 * its callers use: a SELECT statement (query expression with its clauses, then an optional
 * OPTION clause), a common table expression of a WITH list, a WITH-led statement, the name
 * operands and calls of expressions, a VALUES row, and the IStatement/IExpression adapters.
 */
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser3
{
    /// <summary>
    /// Adapts the concrete Statement from ParseStmt to the IStatement interface; the out value is
    /// whatever ParseStmt produced, assigned even when the result is false.
    /// </summary>
    public override bool MatchStatement(out IStatement statement)
    {
        bool result = ParseStmt(out Statement parsedStatement);
        statement = parsedStatement;
        return result;
    }

    /// <summary>
    /// Same adaptation for expressions: ParseBooleanExpression's SqlExpression is handed back as
    /// IExpression, whether or not parsing succeeded.
    /// </summary>
    public override bool MatchExpression(out IExpression expression)
    {
        bool result = ParseBooleanExpression(out SqlExpression parsedExpression);
        expression = parsedExpression;
        return result;
    }

    /// <summary>
    /// A SELECT statement: the query with ORDER BY, set operators and FOR (ParseQueryExpressionClauses)
    /// in SelectClause, then an OPTION clause in QueryOption when OPTION follows.
    /// </summary>
    private bool ParseQueryExpressionWithOption(out SelectStatement statement)
    {
        statement = new SelectStatement(LookAheadToken.TextRange);
        if (!ParseQueryExpressionClauses(out QueryExpressionNode query)) return false;
        statement.SelectClause = query;
        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            if (!ParseOptionClause(out OptionClause option)) return false;
            statement.QueryOption = option;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One common table expression of a WITH list: name [ ( column [ , ... ] ) ] AS ( query ),
    /// the name in Key, the columns in Extras and the query in Value.
    /// </summary>
    private bool ParseKeyValue(out KeyValueNode item)
    {
        item = new KeyValueNode(LookAheadToken.TextRange);
        if (!ParseIdentifier2(out SimpleName name)) return false;
        item.Key = name;
        if (TryConsumeToken(TokenId.OpenParen))
        {
            do
            {
                if (!ParseIdentifier2(out SimpleName column)) return false;
                item.Extras.Add(column);
            } while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        if (!TryConsumeToken(TokenId.As)) return false;
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseQueryExpressionClauses(out QueryExpressionNode query)) return false;
        item.Value = query;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// WITH common_table_expression [ , ... ] and the statement it leads (WITH ahead). The list is
    /// kept on a SELECT (its WithClause); INSERT, UPDATE, DELETE and MERGE have no slot for it, so
    /// only their own node is kept.
    /// </summary>
    private bool ParseWithCteStmt(out Statement statement)
    {
        statement = null;
        if (!ParseWithXmlNamespacesClause(out ListNode with)) return false;
        if (AheadIsTokenSequence(TokenId.Select) || AheadIsTokenSequence(TokenId.OpenParen, TokenId.Select))
        {
            if (!ParseQueryExpressionWithOption(out SelectStatement select)) return false;
            select.WithClause = with;
            statement = select;
            return true;
        }
        if (!ParseStmt(out Statement inner) || inner == null) return false;
        statement = inner;
        return true;
    }

    /// <summary>
    /// A function call: name ( [ * | argument [ , ... ] ] ), the name in Name and the arguments in
    /// Options (ParseCallArguments).
    /// </summary>
    private bool ParseQueryOptions(out QueryOptionsNode function)
    {
        function = new QueryOptionsNode(LookAheadToken.TextRange);
        if (!ParseMultipartName(out FullyQualifiedNameNode name)) return false;
        function.Name = name;
        return ParseCallArguments(function);
    }

    /// <summary>
    /// A name in an expression: a column reference (the multi-part name itself), the "*" of a
    /// select list (a name whose one part is "*"), or, when "(" follows, a call (QueryOptionsNode)
    /// whose arguments ParseCallArguments reads; COALESCE or NULLIF is the name of such a call.
    /// </summary>
    private bool ParseNameOperand(out SqlExpression operand)
    {
        operand = null;
        var start = LookAheadToken.StartOffset;
        if (GetLookAheadTokenKind() == TokenId.Multiplication)
        {
            Advance();
            operand = new FullyQualifiedNameNode(Token.TextRange) { ObjectIdentifier = new SimpleName(TokenText, Token.TextRange) };
            return true;
        }
        FullyQualifiedNameNode name;
        // COALESCE and NULLIF are reserved words called as plain functions by name.
        if (GetLookAheadTokenKind() is TokenId.Coalesce or TokenId.Nullif)
        {
            Advance();
            name = new FullyQualifiedNameNode(Token.TextRange) { ObjectIdentifier = new SimpleName(TokenText, Token.TextRange) };
        }
        else if (!ParseMultipartName(out name)) return false;
        if (GetLookAheadTokenKind() != TokenId.OpenParen)
        {
            operand = name;
            return true;
        }
        var call = new QueryOptionsNode(RangeFrom(start)) { Name = name };
        if (!ParseCallArguments(call)) return false;
        operand = call;
        return true;
    }

    /// <summary>
    /// A call's ( [ * | argument [ , ... ] ] ): each argument (ALL or DISTINCT, then DEFAULT or an
    /// expression, read by ParseAggregateArgument) in Options; the "*" of COUNT(*) becomes a
    /// SimpleNode operand.
    /// </summary>
    private bool ParseCallArguments(QueryOptionsNode function)
    {
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (GetLookAheadTokenKind() == TokenId.Multiplication && AheadTwoIs(TokenId.CloseParen))
        {
            Advance();
            function.Options.Add(new WrappedNode6(Token.TextRange) { Operand = new SimpleNode(Token.TextRange) });
        }
        else if (GetLookAheadTokenKind() != TokenId.CloseParen)
        {
            do
            {
                if (!ParseAggregateArgument(out WrappedNode6 argument)) return false;
                function.Options.Add(argument);
            }
            while (TryConsumeToken(TokenId.Comma));
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A parenthesized row of expressions: ( expression [ , ... ] ), each in Entries (a VALUES row).
    /// </summary>
    private bool ParseParenthesizedExpressionList(out OwnedEntriesNode row)
    {
        row = new OwnedEntriesNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            if (!ParseDefaultOrExpression(out SqlExpression value)) return false;
            row.Entries.Add(value);
        }
        while (TryConsumeToken(TokenId.Comma));
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        row.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The statements of a BEGIN ... END block, BEGIN already consumed by the statement dispatch:
    /// the statements up to END (ParseStmtBlock) in Statements, then END.
    /// </summary>
    private bool ParseBeginEndStmt(out StatementBlock3 block)
    {
        block = new StatementBlock3(Token.TextRange);
        if (!ParseStmtBlock(out var statements)) return false;
        block.Statements.AddRange(statements);
        if (!TryConsumeToken(TokenId.End)) return false;
        block.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// BEGIN TRAN | TRANSACTION [ name ], BEGIN already consumed: the optional transaction name (a
    /// name or variable not followed by a colon) in Expression.
    /// </summary>
    private bool ParseBeginTransaction(out PrintStatement statement)
    {
        statement = new PrintStatement(Token.TextRange);
        if (TransactionKeywordTokens[(int)LookAheadToken.Id] == 0) return false;
        Advance();
        if (TransactionNameStartTokens[(int)LookAheadToken.Id] != 0 && !AheadIsNameAndColon())
        {
            if (!ParseVariableReference(out SimpleName name)) return false;
            statement.Expression = name;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }
}
