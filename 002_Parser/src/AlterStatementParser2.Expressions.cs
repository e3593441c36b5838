/*
 * OR, the loosest operator, which the warehouse parser's precedence climbing (ParseExpression in
 * AlterStatementParser2.8.cs) leaves out: a chain of AND-level operands joined by OR, grouped to
 * the left, as the sibling parsers build it. "a = 1 AND b = 2 OR c = 3" gives
 * ((a = 1 AND b = 2) OR c = 3). ParseDefaultableExpression is a value that may also be the
 * keyword DEFAULT (INSERT ... VALUES, UPDATE ... SET, EXECUTE arguments), which the tree keeps as a
 * SimpleNode, the node AstConverter turns into Omni's DefaultExpression. ParseValuesClause reads
 * a table value constructor, VALUES (row), (row), ..., each row as ParseExpressionList reads the
 * rows of INSERT ... VALUES. The ranking functions ROW_NUMBER, RANK, DENSE_RANK, CUME_DIST and
 * PERCENT_RANK are NAME ( ) OVER ( ... ), each kept in the node AstConverter reads its OVER clause
 * from (AliasedNode, AstLeafNode, PlaceholderNode7 Body; SingleChildNode4 Child; ParenthesizedNode2
 * Inner3). RANK here hides the shared statement-text fallback, which would read to the end of the
 * statement.
 */
using Parser.TSQL.Base;

internal partial class AlterStatementParser2
{
    private bool ParseOrExpression(out SqlExpression result)
    {
        result = null;
        int start = LookAheadToken.StartOffset;
        if (!ParseExpressionPrecedence1(out SqlExpression left))
        {
            return false;
        }

        result = left;
        while (GetLookAheadTokenKind() == TokenId.Or)
        {
            var node = new BinaryExpression2(RangeFrom(start));
            node.SetOperatorType(OperatorType.Or);
            node.Left = result;
            Advance();
            if (!ParseExpressionPrecedence1(out SqlExpression right))
            {
                return false;
            }

            node.Right = right;
            result = node;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseDefaultableExpression(out SqlExpression result)
    {
        if (GetLookAheadTokenKind() == TokenId.Default)
        {
            Advance();
            result = new SimpleNode(Token.TextRange);
            return true;
        }

        return ParseOrExpression(out result);
    }

    private bool ParseValuesClause(out EntryListNode3 values)
    {
        values = new EntryListNode3(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Values))
        {
            return false;
        }

        do
        {
            if (GetLookAheadTokenKind() != TokenId.OpenParen || !ParseExpressionList(out OwnedEntriesNode row))
            {
                return false;
            }

            values.Entries.Add(row);
        }
        while (TryConsumeToken(TokenId.Comma));

        values.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The function name is the look-ahead; after the empty argument list, OVER is required.
    /// </summary>
    private bool ParseEmptyCallOver(out FourPartNode over)
    {
        over = null;
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen) || !TryConsumeToken(TokenId.CloseParen) || GetLookAheadTokenKind() != TokenId.Over)
        {
            return false;
        }

        return ParseOverClause(out over);
    }

    private bool ParseRowNumberFunction(out AliasedNode node)
    {
        node = new AliasedNode(LookAheadToken.TextRange);
        if (!ParseEmptyCallOver(out FourPartNode over)) return false;
        node.Body = over;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private new bool ParseRankCall(out AstLeafNode node)
    {
        node = new AstLeafNode(LookAheadToken.TextRange);
        if (!ParseEmptyCallOver(out FourPartNode over)) return false;
        node.Body = over;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseDenseRankFunction(out PlaceholderNode7 node)
    {
        node = new PlaceholderNode7(LookAheadToken.TextRange);
        if (!ParseEmptyCallOver(out FourPartNode over)) return false;
        node.Body = over;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCumeDistFunction(out SingleChildNode4 node)
    {
        node = new SingleChildNode4(LookAheadToken.TextRange);
        if (!ParseEmptyCallOver(out FourPartNode over)) return false;
        node.Child = over;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParsePercentRankFunction(out ParenthesizedNode2 node)
    {
        node = new ParenthesizedNode2(LookAheadToken.TextRange);
        if (!ParseEmptyCallOver(out FourPartNode over)) return false;
        node.Inner3 = over;
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
