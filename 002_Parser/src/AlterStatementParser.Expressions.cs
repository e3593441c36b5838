/*
 * The operand of the SQL Server expression parser (ParseExpression(int) in AlterStatementParser.ExpressionPrecedence.cs)
 * for what its literal-and-name primary (ParsePrimaryExpression) does not read: column references
 * (a, t.a, s.t.a, t.*), calls (f(x), dbo.f(x), COUNT(*), COALESCE(a, b), with an OVER clause), the built-in calls
 * this class parses by keyword (ParseFunctionCall(out TypedNodeBase): CAST, CONVERT, LEFT, RIGHT,
 * the ranking and offset functions, EXISTS, NEXT VALUE FOR, ...), CASE, and parenthesized
 * subqueries and expressions. The node shapes are the ones the sibling parsers build and
 * AstConverter and the printers read: a FullyQualifiedNameNode for a column, a QueryOptionsNode for
 * a call, an ExtendedStatement for a windowed call of at most one argument.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser
{
    /// <summary>
    /// One operand: a built-in call, CASE, a name or call, a parenthesized subquery or expression,
    /// and otherwise what ParsePrimaryExpression reads (literals, variables, NULL, DEFAULT, ...).
    /// </summary>
    private bool ParseOperand(out SqlExpression operand)
    {
        operand = null;
        var start = LookAheadToken.StartOffset;
        var kind = GetLookAheadTokenKind();

        if (BuiltInCallTokens[(int) LookAheadToken.Id] != 0 && (kind == TokenId.Exists || AheadTwoIs(TokenId.OpenParen)))
        {
            if (!ParseFunctionCall(out TypedNodeBase call)) return false;
            operand = call;
        }
        else if (AheadIsTokenSequence(TokenId.Next, TokenId.Value, TokenId.For))
        {
            if (!ParseFunctionCall(out TypedNodeBase sequenceValue)) return false;
            operand = sequenceValue;
        }
        else if (kind is TokenId.Coalesce or TokenId.Nullif && AheadTwoIs(TokenId.OpenParen))
        {
            // Reserved words that name ordinary functions: a call by that name.
            Advance();
            var name = new FullyQualifiedNameNode(Token.TextRange) { ObjectIdentifier = new SimpleName(TokenText, Token.TextRange) };
            var call = new QueryOptionsNode(RangeFrom(start)) { Name = name };
            if (!ParseFunctionArguments(call)) return false;
            operand = call;
        }
        else if (kind == TokenId.Case)
        {
            if (AheadTwoIs(TokenId.When))
            {
                if (!ParseCaseExpression(out ClauseListNode4 searchedCase)) return false;
                operand = searchedCase;
            }
            else
            {
                if (!ParseSearchedCase(out CaseExpression2 simpleCase)) return false;
                operand = simpleCase;
            }
        }
        else if (kind == TokenId.OpenParen)
        {
            Advance();
            if (GetLookAheadTokenKind() is TokenId.Select or TokenId.With)
            {
                if (!ParseQueryTail(out QueryExpressionNode subquery)) return false;
                operand = subquery;
            }
            else
            {
                if (!ParseOrExpression(out SqlExpression inner)) return false;
                operand = inner;
            }
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
            operand = new DelegatingExpression(new TextRange(start, Token.EndOffset)) { Inner6 = operand };
        }
        else if (kind == TokenId.Multiplication || kind == TokenId.Dot || AheadIsIdentifier())
        {
            if (!ParseNameOperand(out operand)) return false;
        }
        else
        {
            return ParsePrimaryExpression(out operand);
        }

        operand.EndOffset = Token.EndOffset;
        return true;
    }

    // from TSqlClauseParser (TSqlClauseParser.Clauses.cs): the name is read by ParseMultiPartIdentifier
    // and the window by ParseOverClause
    /// <summary>
    /// A name operand: a column reference (a, t.a, s.t.a, t.*) kept as a FullyQualifiedNameNode, or,
    /// when "(" follows the name, a call. A call with an OVER clause and at most one argument is an
    /// ExtendedStatement (name, argument, DISTINCT flag, window); any other call is a
    /// QueryOptionsNode (name and arguments).
    /// </summary>
    private bool ParseNameOperand(out SqlExpression operand)
    {
        operand = null;
        var start = LookAheadToken.StartOffset;
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode name))
            return false;

        if (GetLookAheadTokenKind() != TokenId.OpenParen)
        {
            operand = name;
            return true;
        }

        var call = new QueryOptionsNode(RangeFrom(start)) { Name = name };
        if (!ParseFunctionArguments(call)) return false;
        operand = call;
        if (GetLookAheadTokenKind() == TokenId.Over && call.Options.Count <= 1 && name.SchemaIdentifier == null)
        {
            if (!ParseOverClause(out FourPartNode window)) return false;
            var windowed = new ExtendedStatement(RangeFrom(start)) { Left = name.ObjectIdentifier, Modifier = window };
            if (call.Options.Count == 1)
            {
                windowed.Right = call.Options[0].Operand;
                windowed.SetIsAll(call.Options[0].IsNegated());
            }
            operand = windowed;
        }

        operand.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>A call read on its own: name ( arguments ) into a QueryOptionsNode.</summary>
    private bool ParseQueryOptions(out QueryOptionsNode function)
    {
        function = new QueryOptionsNode(LookAheadToken.TextRange);
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode name)) return false;
        function.Name = name;
        return ParseFunctionArguments(function);
    }

    /// <summary>
    /// A call's "(" [ * | argument [, ...] ] ")": each argument read by ParseSetQuantifier (ALL or
    /// DISTINCT, then DEFAULT or an expression) into Options; the "*" of COUNT(*) as a SimpleNode.
    /// </summary>
    private bool ParseFunctionArguments(QueryOptionsNode function)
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
                if (!ParseSetQuantifier(out WrappedNode6 argument)) return false;
                function.Options.Add(argument);
            }
            while (TryConsumeToken(TokenId.Comma));
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        function.EndOffset = Token.EndOffset;
        return true;
    }
}
