/*
 * One table hint of WITH ( hint, ... ) for the warehouse parser, written from TableHintClause and
 * its printer (PrintTableHint): INDEX ( value, ... ) or INDEX = value into FirstItems, FORCESEEK
 * [( index ( column, ... ) )] into Source and HintList, any other hint a single keyword. A keyword's
 * hint kind is the TableHintType member whose name is the token's name (ignoring case), as
 * TSqlKeywordTable derives keywords from the TokenId names; the same derivation gives
 * TableHintClauseStartTokens (those keywords, INDEX and the comma that may separate hints).
 */
using System;
using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;

internal partial class AlterStatementParser2
{
    private static readonly byte[] TableHintClauseStartTokens = TokenSet(
        Enum.GetValues<TokenId>()
            .Where(id => Enum.TryParse(id.ToString(), true, out TableHintType type) && type != TableHintType.Invalid)
            .Append(TokenId.Comma)
            .ToArray());

    private bool ParseTableHintOption(out TableHintClause hint)
    {
        hint = new TableHintClause(LookAheadToken.TextRange);
        var kind = GetLookAheadTokenKind();
        if (kind == TokenId.Index)
        {
            Advance();
            hint.SetTableHintType(TableHintType.Index);
            if (TryConsumeToken(TokenId.Equality))
            {
                if (!ParseOrExpression(out SqlExpression index)) return false;
                hint.FirstItems.Add(index);
            }
            else
            {
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                do
                {
                    if (!ParseOrExpression(out SqlExpression index)) return false;
                    hint.FirstItems.Add(index);
                }
                while (TryConsumeToken(TokenId.Comma));

                if (!TryConsumeToken(TokenId.CloseParen)) return false;
            }
        }
        else if (kind == TokenId.Forceseek)
        {
            Advance();
            hint.SetTableHintType(TableHintType.ForceSeek);
            if (TryConsumeToken(TokenId.OpenParen))
            {
                if (!ParseIdentifier(out SimpleName index)) return false;
                hint.Source = index;
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                do
                {
                    if (!ParseIdentifier(out SimpleName column)) return false;
                    hint.HintList.Add(column);
                }
                while (TryConsumeToken(TokenId.Comma));

                if (!TryConsumeToken(TokenId.CloseParen) || !TryConsumeToken(TokenId.CloseParen)) return false;
            }
        }
        else if (Enum.TryParse(kind.ToString(), true, out TableHintType type) && type != TableHintType.Invalid)
        {
            Advance();
            hint.SetTableHintType(type);
        }
        else
        {
            return false;
        }

        hint.EndOffset = Token.EndOffset;
        return true;
    }
}
