/*
 * Members of the Synapse parser that its own files call and that no file, this class's or a
 * sibling's, holds: written from their callers (ParseTableOption, which stores the results in
 * the Third and Fourth slots of TableOptionsNode2) and from the nodes they fill.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed partial class TSqlClauseParser
{
    /// <summary>
    /// Parses PARTITION ( column RANGE [ LEFT | RIGHT ] FOR VALUES ( value [, ...] ) ), the
    /// lookahead being PARTITION. The column (brackets removed) goes to Boundary and each boundary
    /// value, a full expression, to Values in written order. RANGE without LEFT or RIGHT records
    /// Left, the T-SQL default. An empty value list is accepted.
    /// </summary>
    private bool ParsePartitionOption(out PartitionRangeNode2 option)
    {
        option = new PartitionRangeNode2(LookAheadToken.TextRange);
        Advance(); // PARTITION

        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseObjectNameToken(out var column)) return false;
        option.Boundary = column;

        if (!TryConsumeToken(TokenId.Range)) return false;
        option.SetRangeType(PartitionRangeType.Left);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Left:
                Advance();
                break;
            case TokenId.Right:
                Advance();
                option.SetRangeType(PartitionRangeType.Right);
                break;
        }

        if (!TryConsumeToken(TokenId.For)) return false;
        if (!TryConsumeToken(TokenId.Values)) return false;
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (GetLookAheadTokenKind() != TokenId.CloseParen)
        {
            if (!ParseOrExpression(out var value)) return false;
            option.Values.Add(value);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseOrExpression(out var next)) return false;
                option.Values.Add(next);
            }
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses LOCATION = name (such as USER_DB), the lookahead being LOCATION; the name is
    /// returned with any brackets removed.
    /// </summary>
    private bool ParseLocationOption(out SimpleName location)
    {
        location = null;
        Advance(); // LOCATION

        if (!TryConsumeToken(TokenId.Equality)) return false;
        return ParseObjectNameToken(out location);
    }
}
