/*
 * Parses three kinds of clause by recursive descent over a token lookahead. Each method fills one
 * syntax node and returns false as soon as an expected token is missing. Every method builds its
 * node from the lookahead's text range and consumes that leading token. It then reads the
 * remaining parts in a fixed order and finally sets the node's end offset. Start-token sets are
 * lookup tables indexed by token id, and any nonzero entry means the token may begin that
 * construct.
 */
using System.Collections.Immutable;

using Parser.Base;
using Parser.TSQL;
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    private bool ParseTripleClause(out DelimitedStatement node)
    {
        // The node is assigned before any check, so a caller gets a partly filled node even when
        // the method returns false.
        node = new DelimitedStatement(LookAheadToken.TextRange);
        Advance();

        // When the token after the keyword cannot start the triple, the clause counts as empty and
        // succeeds with no parts set.
        if (TripleClauseStartTokens[(int)LookAheadToken.Id] != 0)
        {
            // Open and Close take a signed primary or a local variable. The signed-primary set is
            // tested first, so a token in both sets is parsed that way.
            if (SignedPrimaryStartTokens[(int)LookAheadToken.Id] != 0)
            {
                if (!TryParseSignedPrimary(out SqlExpression _o1))
                {
                    return false;
                }
                node.Open = _o1;
            }
            else if (GetLookAheadTokenKind() == TokenId.LocalVar)
            {
                if (!ParseStringIdentifier(out SimpleName _o2))
                {
                    return false;
                }
                node.Open = _o2;
            }
            else
            {
                return false;
            }

            // A missing comma fails the whole clause, although Open has already been stored on the
            // node.
            if (!TryConsumeToken(TokenId.Comma))
            {
                return false;
            }

            // Body is narrower than Open and Close: it takes only a quoted string literal or a
            // local variable, so a number here fails.
            var _t1 = GetLookAheadTokenKind();
            switch (_t1)
            {
                case TokenId.StringLiteral:
                {
                    if (!ParseStringLiteralOperand(out QuotedStringLiteral _o3))
                    {
                        return false;
                    }

                    node.Body = _o3;
                    break;
                }

                case TokenId.LocalVar:
                {
                    if (!ParseStringIdentifier(out SimpleName _o4))
                    {
                        return false;
                    }

                    node.Body = _o4;
                    break;
                }

                default:
                {
                    return false;
                }
            }

            if (!TryConsumeToken(TokenId.Comma))
            {
                return false;
            }

            if (SignedPrimaryStartTokens[(int)LookAheadToken.Id] != 0)
            {
                if (!TryParseSignedPrimary(out SqlExpression _o5))
                {
                    return false;
                }
                node.Close = _o5;
            }
            else if (GetLookAheadTokenKind() == TokenId.LocalVar)
            {
                if (!ParseStringIdentifier(out SimpleName _o6))
                {
                    return false;
                }
                node.Close = _o6;
            }
            else
            {
                return false;
            }
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Requires a parenthesised expression. A trailing percent token enables the node, so (10)
    /// PERCENT sets the enabled flag, while (10) alone leaves it untouched.
    /// </summary>
    private bool ParsePercentStatement(out ToggleOptionNode node)
    {
        node = new ToggleOptionNode(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseOrExpression(out SqlExpression _o1))
        {
            return false;
        }
        node.Condition = _o1;

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (GetLookAheadTokenKind() == TokenId.Percent)
        {
            Advance();
            node.SetEnabled(true);
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Like ParsePercentStatement, except the value may also be a bare literal and a WITH TIES pair
    /// may follow.
    /// </summary>
    private bool ParseWithOptionStatement(out ToggleOptionNode node)
    {
        node = new ToggleOptionNode(LookAheadToken.TextRange);
        Advance();

        var _t1 = GetLookAheadTokenKind();
        switch (_t1)
        {
            case TokenId.OpenParen:
            {
                Advance();

                if (!ParseOrExpression(out SqlExpression _o1))
                {
                    return false;
                }
                node.Condition = _o1;

                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }

                break;
            }

            default:
            {
                // Without parentheses only a token that can start a literal is accepted, so an
                // unbracketed variable fails here.
                if (LiteralFirstSet[(int)LookAheadToken.Id] == 0)
                {
                    return false;
                }
                if (!ParseLiteral(out NamedNode _o2))
                {
                    return false;
                }
                node.Condition = _o2;

                break;
            }
        }

        // Percent is checked before WITH, so the order is value, then percent, then WITH TIES. For
        // (5) PERCENT WITH TIES both the enabled and forced flags are set.
        if (GetLookAheadTokenKind() == TokenId.Percent)
        {
            Advance();
            node.SetEnabled(true);
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            // Once WITH is consumed, TIES is required. WITH followed by anything else fails
            // instead of being left for a later clause.
            if (!TryConsumeToken(TokenId.Ties))
            {
                return false;
            }
            node.SetForced(true);
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
}
