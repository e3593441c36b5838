/*
 * The partitioning rule of TeradataSemanticParser and a name look-ahead, written from their
 * callers. MatchRowType reads "PARTITION BY" and the partitioning expressions after it (a RANGE_N
 * or CASE_N group, a function call or an expression, alone or as a parenthesized list) into an
 * OptionsNode2: the first expression goes to First and the second to Second, which is what
 * Analyzer.Partitions reads. MatchTableFunctionPrefix tells, without consuming anything, whether
 * a possibly qualified name stands at the look-ahead and is followed by a given token.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    private bool MatchRowType(out OptionsNode2 result)
    {
        result = new OptionsNode2(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Partition) || !ExpectToken(TokenId.By))
            return false;

        if (IsCurrentToken(TokenId.OpenParen) && !IsSubqueryStart())
        {
            Advance();
            var count = 0;
            do
            {
                if (count > 0)
                    Advance(); // the comma
                if (!ParsePartitioningExpression(out Expression expression)) return false;
                if (count == 0)
                    result.First = expression;
                else if (count == 1)
                    result.Second = expression;
                count++;
            }
            while (PeekTokenKind() == TokenId.Comma);
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }
        else
        {
            if (!ParsePartitioningExpression(out Expression expression)) return false;
            result.First = expression;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// RANGE_N and CASE_N groups and function calls go through ParseFromItem; anything else is an
    /// expression.
    /// </summary>
    private bool ParsePartitioningExpression(out Expression expression)
    {
        if (PeekTokenKind() is TokenId.Range_N or TokenId.Case_N
            || ((IsCurrentToken(TokenId.Identifier) || IsPlainColumnName()) && IsNextToken(TokenId.OpenParen)))
        {
            var parsed = ParseFromItem(out TeradataExpressionBase item);
            expression = item;
            return parsed;
        }
        return ParseOrExpression(out expression);
    }

    /// <summary>
    /// True when a name (dotted parts included) starts at the look-ahead and the token after it
    /// is tokenId; nameLength is the number of tokens the name takes. Nothing is consumed.
    /// </summary>
    private bool MatchTableFunctionPrefix(out int nameLength, short tokenId)
    {
        nameLength = 0;
        // EXTRACT (, SUBSTRING (, POSITION ( and EXISTS ( are no function names: ParsePrimaryExpression
        // reads each with its own arm.
        if (!IsNamePart((TokenId)GetLookAheadTokenId(0)) || PeekTokenKind() is TokenId.Extract or TokenId.Substring or TokenId.Position or TokenId.Exists)
            return false;
        var position = 1;
        while (GetLookAheadTokenId(position) == (short)TokenId.Dot && IsNamePart((TokenId)GetLookAheadTokenId(position + 1)))
            position += 2;
        nameLength = position;
        return GetLookAheadTokenId(position) == tokenId;
    }

    private static bool IsNamePart(TokenId kind)
        => kind is TokenId.Identifier or TokenId.QuotedIdentifier
            || ((short)kind > 41 && kind < TokenId.KeywordEnd);
}

internal sealed partial class TeradataSemanticParser
{
    /// <summary>
    /// One index or partitioning clause of CREATE TABLE: [UNIQUE] PRIMARY [AMP] INDEX [name]
    /// (columns), NO PRIMARY INDEX, [UNIQUE] INDEX [name] [ALL] (columns) [ORDER BY VALUES|HASH
    /// (column)], or PARTITION BY ... (read by MatchRowType into Table).
    /// </summary>
    private bool ParseIndexOptions(out TableIndexOptions options)
    {
        options = new TableIndexOptions(LookAheadToken.TextRange);
        if (IsCurrentToken(TokenId.Partition))
        {
            if (!MatchRowType(out OptionsNode2 partitioning)) return false;
            options.Table = partitioning;
            options.SetOptionType(TableIndexOptionType.PartitionBy);
            options.EndOffset = Token.EndOffset;
            return true;
        }
        if (IsCurrentToken(TokenId.No))
        {
            Advance();
            if (!ExpectToken(TokenId.Primary) || !ExpectToken(TokenId.Index)) return false;
            options.SetOptionType(TableIndexOptionType.NoPrimaryIndex);
            options.EndOffset = Token.EndOffset;
            return true;
        }

        var unique = false;
        if (IsCurrentToken(TokenId.Unique))
        {
            Advance();
            unique = true;
        }
        if (IsCurrentToken(TokenId.Primary))
        {
            Advance();
            if (IsCurrentToken(TokenId.Amp))
            {
                Advance();
                options.SetOptionType(TableIndexOptionType.PrimaryAmpIndex);
            }
            else
            {
                options.SetOptionType(unique ? TableIndexOptionType.UniqueIndex : TableIndexOptionType.PrimaryIndex);
            }
            if (!ExpectToken(TokenId.Index)) return false;
        }
        else
        {
            if (!ExpectToken(TokenId.Index)) return false;
            options.SetOptionType(unique ? TableIndexOptionType.UniqueIndex : TableIndexOptionType.Index);
        }

        if (!IsCurrentToken(TokenId.OpenParen))
        {
            if (!ParseObjectName(out IdentifierNode name)) return false;
            options.Column = name;
        }
        if (IsCurrentToken(TokenId.All))
            Advance();
        if (!ExpectToken(TokenId.OpenParen)) return false;
        do
        {
            if (options.Columns.Count > 0)
                Advance(); // the comma
            if (!ParseObjectName(out IdentifierNode column)) return false;
            options.Columns.Add(column);
        }
        while (PeekTokenKind() == TokenId.Comma);
        if (!ExpectToken(TokenId.CloseParen)) return false;

        if (IsCurrentTokenPair(TokenId.Order, TokenId.By))
        {
            Advance();
            Advance();
            if (IsCurrentToken(TokenId.Values))
            {
                Advance();
                options.SetOrdering(IndexOptionOrderingType.Values);
            }
            else if (IsCurrentToken(TokenId.Hash))
            {
                Advance();
                options.SetOrdering(IndexOptionOrderingType.Hash);
            }
            else
            {
                options.SetOrdering(IndexOptionOrderingType.Default);
            }
            if (!ExpectToken(TokenId.OpenParen)) return false;
            if (!ParseObjectName(out IdentifierNode orderColumn)) return false;
            options.OtherColumn = orderColumn;
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }

        options.EndOffset = Token.EndOffset;
        return true;
    }
}
