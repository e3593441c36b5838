/*
 * Parses two clause shapes from the token stream into nodes. Each method takes its start range
 * from the lookahead token, advances past that introducing token, and on success sets EndOffset
 * from the last consumed token. The triple-argument method fills Open, Body and Close in order,
 * requiring AS between each. The TOP methods store the count expression as Condition and set flags
 * for a trailing PERCENT and, in the general form, WITH TIES. Any unexpected token makes a method
 * return false at once, leaving a partly filled node in the out parameter.
 */
using System.Collections.Immutable;
using Parser.TSQL.Base;
internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    private bool ParseTripleArgumentClause(out DelimitedStatement node)
    {
        node = new DelimitedStatement(LookAheadToken.TextRange);
        Advance();

        // If the token after the introducer is outside this first set, no arguments are read and
        // the method still returns true with no parts set.
        if (TripleArgumentFirstSet[(int)LookAheadToken.Id] != 0)
        {
            if (SignedScalarFirstSet[(int)LookAheadToken.Id] != 0)
            {
                if (!ParseSignedScalar(out var optional))
                    return false;
                node.Open = optional;
            }
            else if (GetLookAheadTokenKind() == TokenId.LocalVar)
            {
                if (!ParseStringIdentifier(out var var))
                    return false;
                node.Open = var;
            }
            else
                return false;

            if (!TryConsumeToken(TokenId.As))
                return false;

            // Body accepts a local variable or a string literal, but not a signed scalar as Open
            // does.
            var typeToken = GetLookAheadTokenKind();
            if (typeToken == TokenId.LocalVar)
            {
                if (!ParseStringIdentifier(out var lvar))
                    return false;
                node.Body = lvar;
            }
            else if (typeToken == TokenId.StringLiteral)
            {
                if (!ParseStringOperand(out var str))
                    return false;
                node.Body = str;
            }
            else
                return false;

            if (!TryConsumeToken(TokenId.As))
                return false;

            // Close accepts the same two forms as Open.
            if (SignedScalarFirstSet[(int)LookAheadToken.Id] != 0)
            {
                if (!ParseSignedScalar(out var fileOpt))
                    return false;
                node.Close = fileOpt;
            }
            else if (GetLookAheadTokenKind() == TokenId.LocalVar)
            {
                if (!ParseStringIdentifier(out var fvar))
                    return false;
                node.Close = fvar;
            }
            else
                return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// In this form the count must be bracketed, and only PERCENT is looked for after the closing
    /// bracket.
    /// </summary>
    private bool ParseParenthesizedTopClause(out ToggleOptionNode node)
    {
        node = new ToggleOptionNode(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        if (!ParseOrExpression(out var identityTable))
            return false;
        node.Condition = identityTable;

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        // PERCENT is optional; for TOP (10) PERCENT, SetEnabled(true) records it.
        if (GetLookAheadTokenKind() == TokenId.Percent)
        {
            Advance();
            node.SetEnabled(true);
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseTopClause(out ToggleOptionNode node)
    {
        node = new ToggleOptionNode(LookAheadToken.TextRange);
        Advance();

        // A bracketed count may be any expression, but an unbracketed count must be a literal, so
        // TOP @n without brackets returns false.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            if (!ParseOrExpression(out var target))
                return false;
            node.Condition = target;
            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
        }
        else if (LiteralFirstSet[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseLiteral(out var fulltext))
                return false;
            node.Condition = fulltext;
        }
        else
            return false;

        if (GetLookAheadTokenKind() == TokenId.Percent)
        {
            Advance();
            node.SetEnabled(true);
        }

        // Once WITH is consumed, a following token other than TIES makes the whole clause fail.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Ties))
                return false;
            node.SetForced(true);
        }

        // EndOffset therefore covers PERCENT or TIES when either is present.
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
