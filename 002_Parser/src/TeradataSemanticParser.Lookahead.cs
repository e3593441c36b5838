/*
 * Look-ahead predicates inspect the token kind at the current position and a few positions beyond,
 * mostly without consuming anything, so grammar code can choose a branch before it commits. Some
 * members do move the position: MatchTokenSequence on a full match, ReadIdentifier,
 * ReadQualifiedName, ReadPrecisionUnit on a valid unit, the two Skip methods, and
 * TryConsumeConstraintSeparator on a comma. All of them share the base class's position (Offset,
 * LookAheadToken, LookAheadSpan) and the lexer's token array. MatchStatement and MatchExpression
 * are the public entry points, and they hand parsing to ParseStatement2 and ParseOrExpression. The
 * static methods at the end return long arrays reinterpreted as byte spans.
 */
using System;
using System.Runtime.InteropServices;

using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    /// <summary>
    /// Gets the look-ahead token's text as a <see cref="ReadOnlySpan{T}"/> of <see cref="char"/>,
    /// converted to lower case.
    /// </summary>
    internal ReadOnlySpan<char> LowerCaseLookAheadText()
    {
        // Empty look-ahead text is returned as is, so no array is allocated for it.
        var span = LookAheadSpan;
        if (span.Length == 0)
        {
            return span;
        }

        // Otherwise each char goes into a new array in its invariant lower-case form, and the
        // array is returned as a span of the same length. For the look-ahead text SeL, the result
        // is sel. Every non-empty call allocates.
        var lowerCaseSpan = new char[span.Length];
        for (int i = 0; i < span.Length; i++)
        {
            lowerCaseSpan[i] = char.ToLowerInvariant(span[i]);
        }

        return lowerCaseSpan;
    }

    /// <summary>
    /// Check if current token and subsequent tokens equal specific tokens.
    /// </summary>
    /// <param name="tokens">Specific tokens.</param>
    private bool MatchTokenSequence(params ReadOnlySpan<TokenId> tokens)
    {
        // _Lex.TokenCount include the EndOfFileToken token
        if (Offset + tokens.Length >= Lex.TokenCount)
        {
            // The bound keeps every index read below at TokenCount - 1 or less. With TokenCount 10
            // and two tokens requested, Offset 7 passes and reads indices 8 and 9, while Offset 8
            // fails here because 8 + 2 >= 10.
            return false;
        }

        // tokens[0] is compared with the token one past Offset, tokens[1] with the one after that,
        // and so on. Any mismatch returns false before anything is consumed, so a failed match
        // leaves the position unchanged.
        for (int i = 0; i < tokens.Length; i++)
        {
            if (Lex.Tokens[Offset + i + 1].Id != (short)(tokens[i]))
            {
                return false;
            }
        }

        // Only a complete match advances, by exactly the number of tokens matched. An empty
        // sequence advances by zero and still returns true once the bound check passes.
        Advance(tokens.Length);
        return true;
    }

    private bool IsCurrentToken(TokenId tokenId) => PeekTokenKind() == tokenId;

    /// <summary>
    /// Delegates to the base Ahead2 check with the id cast to short; nothing is consumed here.
    /// </summary>
    private bool IsNextToken(TokenId tokenId) => Ahead2((short)tokenId);

    private bool IsCurrentTokenPair(TokenId tokenIdAhead0, TokenId tokenIdAhead1)
    {
        // At the end of input the pair cannot match, so the look-ahead reads below are skipped.
        if (IsAtEnd)
        {
            return false;
        }

        if (tokenIdAhead0 != PeekTokenKind())
        {
            return false;
        }

        // The current kind and the token one position ahead must equal the two given ids, in that
        // order.
        return (short)tokenIdAhead1 == GetLookAheadTokenId(1);
    }

    /// <summary>
    /// Public wrapper that returns MatchRowType's result and out value unchanged.
    /// </summary>
    public bool TryMatchCreateTarget(out OptionsNode2 otherType) =>
        MatchRowType(out otherType);

    /// <summary>
    /// Only the bool result of MatchTableFunctionPrefix is used: OpenParen is passed as the token
    /// id and the out value is discarded.
    /// </summary>
    private bool IsCommaTerminatedName() =>
        MatchTableFunctionPrefix(out _, (short)TokenId.OpenParen);

    private bool IsTableIndexHead()
    {
        // The head must start with an identifier, a quoted identifier or a token that
        // IsPlainColumnName accepts.
        var tokenId = PeekTokenKind();
        if (tokenId != TokenId.Identifier && tokenId != TokenId.QuotedIdentifier && !IsPlainColumnName())
        {
            return false;
        }

        // Skip the first name and any qualified parts that follow it.
        var lookAheadBase = 1;
        // Each pass finds token id 6 at lookAheadBase, steps over it in the body and requires an
        // identifier-like token there; the loop increment then moves past that name. A 6 without a
        // name after it rejects the head. Trace for a, 6, b, (, ON: base 1 holds 6, becomes 2 for
        // b, then 3, where ( ends the loop.
        for (; GetLookAheadTokenId(lookAheadBase) == 6; lookAheadBase++)
        {
            lookAheadBase++;
            if (!IsIdentifierLike(GetLookAheadTokenId(lookAheadBase)))
            {
                return false;
            }
        }

        // The names must be followed directly by an open parenthesis.
        if (GetLookAheadTokenId(lookAheadBase) != (short)TokenId.OpenParen)
        {
            return false;
        }

        // The token just inside the parenthesis decides: only ON or USING makes this match.
        var tokenIdInBraket = (TokenId)GetLookAheadTokenId(lookAheadBase + 1);

        return (tokenIdInBraket == TokenId.On || tokenIdInBraket == TokenId.Using);
    }

    private bool IsParenthesizedNameList()
    {
        // Unlike IsInsertSelectStart, scanning starts at the current token rather than after an
        // open parenthesis, and only plain or quoted identifiers count as names.
        int lookAheadBase = 0;
        TokenId tokenIdInBracket;
        while (true)
        {
            var tokenId = (TokenId)GetLookAheadTokenId(lookAheadBase);
            // A non-name where a name is required, including the very first token, fails the whole
            // check, so an empty list is never accepted.
            if (tokenId != TokenId.Identifier && tokenId != TokenId.QuotedIdentifier)
            {
                return false;
            }

            lookAheadBase++;

            tokenIdInBracket = (TokenId)GetLookAheadTokenId(lookAheadBase);
            // A comma continues the list; any other token ends it and is kept for the final test.
            if (tokenIdInBracket != TokenId.Comma)
            {
                break;
            }

            lookAheadBase++;
        }

        // The list must close with a close parenthesis followed by token id 51. For a , b )
        // followed by id 51, the ) sits at position 3 and id 51 at position 4.
        return tokenIdInBracket == TokenId.CloseParen && GetLookAheadTokenId(lookAheadBase + 1) == 51;
    }

    private bool IsTableOption()
    {
        // Only the current token is inspected. IsTableOptionSeparator accepts a wider set after a
        // comma, which also includes NOT, DEFAULTMERGEBLOCKRATIO and QUEUE.
        switch (PeekTokenKind())
        {
            case TokenId.After:
            case TokenId.Before:
            case TokenId.Checksum:
            case TokenId.Default:
            case TokenId.Dual:
            case TokenId.Fallback:
            case TokenId.Freespace:
            case TokenId.Local:
            case TokenId.Log:
            case TokenId.Maximum:
            case TokenId.Minimum:
            case TokenId.No:
            case TokenId.With:
            case TokenId.Auto:
            case TokenId.Blockcompression:
            case TokenId.Datablocksize:
            case TokenId.External:
            case TokenId.Map:
            case TokenId.Mergeblockratio:
                return true;
        }

        return false;
    }

    /// <summary>
    /// Check if the next token is the RANGE keyword or an identifier starting with "range".
    /// </summary>
    private bool IsRangeKeyword()
    {
        // A dedicated RANGE token matches outright.
        if (PeekTokenKind() == TokenId.Range)
        {
            return true;
        }

        var tokenId = PeekTokenKind();
        if (!(tokenId == TokenId.Identifier || tokenId == TokenId.QuotedIdentifier))
        {
            return false;
        }

        // Otherwise, an identifier or quoted identifier of at least five chars matches when it
        // starts with range in any case. So ranges and RANGE_X qualify, while rang does not.
        var span = LookAheadSpan;
        if (span.Length < 5)
        {
            return false;
        }

        // ORing with 32 sets bit 0x20, which maps an ASCII upper-case letter to its lower-case
        // form: R (82) becomes r (114).
        return (span[0] | 32) == 'r' &&
               (span[1] | 32) == 'a' &&
               (span[2] | 32) == 'n' &&
               (span[3] | 32) == 'g' &&
               (span[4] | 32) == 'e';
    }

    private bool IsSubqueryStart()
    {
        // A subquery start needs an open parenthesis as the current token and SELECT, WITH or SEL
        // right after it; both tokens are only peeked.
        if (!IsCurrentToken(TokenId.OpenParen))
        {
            return false;
        }

        var token = (TokenId)GetLookAheadTokenId(1);
        return token == TokenId.Select || token == TokenId.With || token == TokenId.Sel;
    }

    private bool IsPlainColumnName()
    {
        var currentTokenId = PeekTokenKind();
        // Only token ids strictly between 41 and KeywordEnd can pass, so ids 41 and KeywordEnd are
        // both rejected here.
        if ((short)currentTokenId <= 41 || currentTokenId >= TokenId.KeywordEnd)
        {
            return false;
        }

        bool result;
        // Within that range every kind is accepted except the listed keywords. result marks those
        // excluded kinds and is negated on return.
        switch (currentTokenId)
        {
            case TokenId.Check:
            case TokenId.Foreign:
            case TokenId.Key:
            case TokenId.Normalize:
            case TokenId.Period:
            case TokenId.Primary:
            case TokenId.References:
            case TokenId.Unique:
                result = true;
                break;
            default:
                result = false;
                break;
        }

        return !result;
    }

    /// <summary>
    /// Check if the next token is a column attribute keyword.
    /// </summary>
    private bool IsColumnAttribute()
    {
        // Only the current token is checked; any kind not listed, including an identifier, returns
        // false.
        return PeekTokenKind() switch
        {
            TokenId.Casespecific or
            TokenId.Compress or
            TokenId.Format or
            TokenId.Generated or
            TokenId.Named or
            TokenId.Title or
            TokenId.Uppercase or
            TokenId.Auto or
            TokenId.Collate or
            TokenId.Cs or
            TokenId.Uc => true,

            _ => false,
        };
    }

    /// <summary>
    /// Check if the next token begin with the set ["CHECK", "FOREIGN", "PRIMARY", "UNIQUE", "CONSTRAINT"]
    /// </summary>
    private bool IsTableConstraintStart()
    {
        // A constraint keyword at the current position matches without a CONSTRAINT prefix.
        switch (PeekTokenKind())
        {
            case TokenId.Check:
            case TokenId.Foreign:
            case TokenId.Primary:
            case TokenId.Unique:
                return true;
        }

        if (!IsCurrentToken(TokenId.Constraint))
        {
            return false;
        }

        // After CONSTRAINT, a constraint keyword may follow immediately, and that case is tested
        // before any name is skipped.
        var tokenId = (TokenId)GetLookAheadTokenId(1);

        switch (tokenId)
        {
            case TokenId.Check:
            case TokenId.Foreign:
            case TokenId.Primary:
            case TokenId.Unique:
                return true;
        }

        // An optional constraint name moves the scan one position further, so position points past
        // CONSTRAINT and the name.
        int position = 1;
        if (tokenId == TokenId.Identifier || tokenId == TokenId.QuotedIdentifier)
        {
            position++;
        }

        tokenId = (TokenId)GetLookAheadTokenId(position);
        // Any run of CURRENT, NONSEQUENCED, SEQUENCED, TRANSACTIONTIME or VALIDTIME is skipped.
        // For CONSTRAINT c1 VALIDTIME UNIQUE, position is 2 after the name and 3 after VALIDTIME,
        // where UNIQUE matches.
        while (tokenId == TokenId.Current || tokenId == TokenId.Nonsequenced
            || tokenId == TokenId.Sequenced || tokenId == TokenId.Transactiontime || tokenId == TokenId.Validtime)
        {
            position++;
            tokenId = (TokenId)GetLookAheadTokenId(position);
        }

        // The token after the qualifiers must be one of the four constraint keywords; anything
        // else, including a second name, returns false.
        switch ((TokenId)GetLookAheadTokenId(position))
        {
            case TokenId.Check:
            case TokenId.Foreign:
            case TokenId.Primary:
            case TokenId.Unique:
                return true;
        }

        return false;
    }

    private IdentifierNode ReadIdentifier()
    {
        // The node takes the look-ahead token's text and range before advancing. No token kind is
        // checked, so whatever token is current becomes the identifier.
        var item = new IdentifierNode(Lex.GetText(LookAheadToken), LookAheadToken.TextRange);
        Advance();
        return item;
    }

    private bool TryConsumeConstraintSeparator()
    {
        // A comma is consumed and accepted.
        if (IsCurrentToken(TokenId.Comma))
        {
            Advance();
            return true;
        }
        // Without a comma, a following constraint start is still accepted but nothing is consumed,
        // so consecutive constraints need no separator.
        return IsTableConstraintStart();
    }

    private bool IsNumericLiteralStart()
    {
        // An integer or real literal followed by token id 218 qualifies; neither token is
        // consumed.
        var tokenId = GetLookAheadTokenId(0);
        if (tokenId != (short)TokenId.IntegerLiteral && tokenId != (short)TokenId.RealLiteral)
        {
            return false;
        }

        return GetLookAheadTokenId(1) == 218;
    }

    private bool IsSetTypePrefix()
    {
        // FOREIGN alone is enough; otherwise MULTISET or SET must be followed by token id 108.
        if (IsCurrentToken(TokenId.Foreign))
        {
            return true;
        }

        var tokenId = GetLookAheadTokenId(0);

        return (tokenId == (short)TokenId.Multiset || tokenId == (short)TokenId.Set) &&
            GetLookAheadTokenId(1) == 108;
    }

    private PrecisionUnitType ReadPrecisionUnit()
    {
        var token = GetLookAheadTokenId(0);
        // Only an identifier or quoted identifier of exactly one char can be a unit, so kb yields
        // Invalid.
        if (token != (short)TokenId.Identifier && token != (short)TokenId.QuotedIdentifier)
        {
            return PrecisionUnitType.Invalid;
        }

        var span = LookAheadSpan;
        if (span.Length != 1)
        {
            return PrecisionUnitType.Invalid;
        }

        // ORing with 32 folds an ASCII upper-case letter to lower case, so K (75) becomes k (107)
        // and maps to PrecisionUnitType.K.
        var c = span[0] | 32;
        var unit = (char)c switch
        {
            'g' => PrecisionUnitType.G,
            'k' => PrecisionUnitType.K,
            'm' => PrecisionUnitType.M,
            _ => PrecisionUnitType.Invalid
        };

        // The token is consumed only for G, K or M. On Invalid the position is left as it was for
        // other rules to try.
        if (unit != PrecisionUnitType.Invalid)
        {
            Advance();
        }

        return unit;
    }

    private bool IsCharacterLengthStart()
    {
        // Requires token id 362 as the current token and LENGTH through IsNextToken; nothing is
        // consumed.
        return IsCurrentToken((TokenId)362) && IsNextToken(TokenId.Length);
    }

    /// <summary>
    /// Move the current position forward 2 tokens after calling the method.
    /// </summary>
    private void SkipLengthKeyword()
    {
        // Call only after IsCharacterLengthStart returns true: this advances two tokens without
        // checking their kinds.
        Advance();
        Advance();
    }

    private bool IsFormatClauseStart()
    {
        // Same shape as IsCharacterLengthStart, with token id 364 followed by FORMAT.
        return IsCurrentToken((TokenId)364) && IsNextToken(TokenId.Format);
    }

    private void SkipFormatClause()
    {
        // Call only after IsFormatClauseStart returns true: this advances two tokens without
        // checking their kinds.
        Advance();
        Advance();
    }

    /// <summary>
    /// Check if the next token begin with "(" [Identifier] ("," [Identifier])* ")" "SELECT|VALUES|WITH".
    /// </summary>
    private bool IsInsertSelectStart()
    {
        if (!IsCurrentToken(TokenId.OpenParen))
        {
            return false;
        }

        // Scanning starts one past the open parenthesis.
        int position = 1;
        TokenId tokenIdInBraket;
        while (true)
        {
            var tokenId = (TokenId)GetLookAheadTokenId(position);
            // Each list entry may be an identifier, a quoted identifier, or any token that
            // IsIdentifierLike accepts.
            if (tokenId != TokenId.Identifier && tokenId != TokenId.QuotedIdentifier
                && !IsIdentifierLike((short)tokenId))
            {
                return false;
            }

            // A multiplication token is rejected even when IsIdentifierLike accepts it, so ( * )
            // SELECT does not match.
            if (tokenId == TokenId.Multiplication)
            {
                return false;
            }

            position++;
            // A comma continues the list; the token that ends it is kept for the close check.
            tokenIdInBraket = (TokenId)GetLookAheadTokenId(position);
            if (tokenIdInBraket != TokenId.Comma)
            {
                break;
            }

            position++;
        }

        // For ( a , b ) SELECT, the ) is at position 4 and SELECT at 5, so this returns true. A
        // missing ) or any other keyword after it returns false.
        if (tokenIdInBraket == TokenId.CloseParen)
        {
            var tokenIdInSubquery = (TokenId)GetLookAheadTokenId(position + 1);

            return (tokenIdInSubquery == TokenId.Select || tokenIdInSubquery == TokenId.Values || tokenIdInSubquery == TokenId.With);
        }

        return false;
    }

    private bool IsSelectItemStart()
    {
        // CASE_N and RANGE_N start a select item without further checks.
        var tokenId = PeekTokenKind();
        if (tokenId == TokenId.Case_N || tokenId == TokenId.Range_N)
        {
            return true;
        }

        // A candidate function call is a plain column name followed directly by an open
        // parenthesis.
        bool isFunctionCall = IsPlainColumnName() && GetLookAheadTokenId(1) == (short)TokenId.OpenParen;
        if (isFunctionCall)
        {
            // These keywords clear the flag even before a parenthesis, so they fall back to the
            // IsCommaTerminatedName test.
            switch (PeekTokenKind())
            {
                case TokenId.All:
                case TokenId.Any:
                case TokenId.Begin:
                case TokenId.Cast:
                case TokenId.Default:
                case TokenId.End:
                case TokenId.Period:
                case TokenId.Some:
                case TokenId.Extract:
                case TokenId.Substring:
                case TokenId.Position:
                case TokenId.Exists:
                case TokenId.New:
                    isFunctionCall = false;
                    break;
            }
        }

        // If the token is neither a function call nor a name that IsCommaTerminatedName accepts,
        // no select item starts here.
        if (!isFunctionCall && !IsCommaTerminatedName())
        {
            return false;
        }

        // The return value and out value are discarded. The scan below reads look-ahead from
        // wherever the position stands after this call.
        MatchTableFunctionPrefix(out _, (short)TokenId.OpenParen);

        // The first open parenthesis within look-ahead positions 0 to 7 decides the result. If AS,
        // FORMAT, NAMED or TITLE follows it, the check fails; otherwise it succeeds.
        for (int position = 0; position < 8; position++)
        {
            if (GetLookAheadTokenId(position) == (short)TokenId.OpenParen)
            {
                switch ((TokenId)GetLookAheadTokenId(position + 1))
                {
                    case TokenId.As:
                    case TokenId.Format:
                    case TokenId.Named:
                    case TokenId.Title:
                        return false;
                }

                return true;
            }
        }

        // With no open parenthesis in that window, a function call still fails when the token at
        // position 2 is AS, FORMAT, NAMED or TITLE. Every other case returns true.
        if (isFunctionCall)
        {
            switch ((TokenId)GetLookAheadTokenId(2))
            {
                case TokenId.As:
                case TokenId.Format:
                case TokenId.Named:
                case TokenId.Title:
                    return false;
            }
        }

        return true;
    }

    /// <summary>
    /// Check if the next tokens are a comma followed by a table option keyword.
    /// </summary>
    private bool IsTableOptionSeparator()
    {
        // Needs a comma at the current position and a table option keyword one token later;
        // neither is consumed.
        if (!IsCurrentToken(TokenId.Comma))
        {
            return false;
        }

        return (TokenId)GetLookAheadTokenId(1) switch
        {
            TokenId.After or
            TokenId.Before or
            TokenId.Checksum or
            TokenId.Default or
            TokenId.Dual or
            TokenId.Fallback or
            TokenId.Freespace or
            TokenId.Local or
            TokenId.Log or
            TokenId.Maximum or
            TokenId.Minimum or
            TokenId.No or
            TokenId.Not or
            TokenId.With or
            TokenId.Auto or
            TokenId.Blockcompression or
            TokenId.Datablocksize or
            TokenId.Defaultmergeblockratio or
            TokenId.External or
            TokenId.Map or
            TokenId.Mergeblockratio or
            TokenId.Queue => true,
            _ => false,
        };
    }

    /// <summary>
    /// Check if the next token begin with ("CONSTRAINT")? ("FOREIGN KEY" | "FOREIGN" | "PRIMARY KEY" | "PRIMARY" | "UNIQUE") "("
    /// </summary>
    private bool IsConstraintDefinitionStart()
    {
        // position holds the offset of the constraint keyword and stays 0 when there is no
        // CONSTRAINT prefix.
        var tokenId = PeekTokenKind();
        int position = 0;
        if (tokenId == TokenId.Constraint)
        {
            // After CONSTRAINT, an optional identifier or quoted identifier name is skipped, and
            // the kind at the resulting position is reloaded.
            position = 1;
            tokenId = (TokenId)GetLookAheadTokenId(position);
            if (tokenId == TokenId.Identifier || tokenId == TokenId.QuotedIdentifier)
            {
                position++;
            }

            tokenId = (TokenId)GetLookAheadTokenId(position);
        }
        else if (tokenId != TokenId.Foreign && tokenId != TokenId.Primary && tokenId != TokenId.Unique)
        {
            // Without CONSTRAINT, the current token must itself be FOREIGN, PRIMARY or UNIQUE.
            return false;
        }

        if (tokenId == TokenId.Primary)
        {
            // KEY is optional after PRIMARY, and an open parenthesis must come next. For
            // CONSTRAINT pk PRIMARY KEY (, PRIMARY is at 2, KEY at 3 and ( at 4, so the check
            // passes.
            position++;
            if (GetLookAheadTokenId(position) == (short)TokenId.Key)
            {
                position++;
            }

            return GetLookAheadTokenId(position) == (short)TokenId.OpenParen;
        }

        if (tokenId == TokenId.Foreign)
        {
            // FOREIGN follows the same rule as PRIMARY, with KEY optional before the parenthesis.
            position++;
            if (GetLookAheadTokenId(position) == (short)TokenId.Key)
            {
                position++;
            }

            return GetLookAheadTokenId(position) == (short)TokenId.OpenParen;
        }

        if (tokenId == TokenId.Unique)
        {
            // UNIQUE takes no KEY; the parenthesis must come right after it.
            position++;
            return GetLookAheadTokenId(position) == (short)TokenId.OpenParen;
        }

        // Reached when CONSTRAINT and its optional name are followed by any token other than the
        // three keywords, such as CHECK.
        return false;
    }

    private bool IsTokenOrAssignedToken(TokenId tokenId)
    {
        // The given token at the current position matches on its own.
        if (IsCurrentToken(tokenId))
        {
            return true;
        }

        // An identifier or quoted identifier followed by token id 4 and then the given token also
        // matches, so the wanted token may sit two positions ahead. Nothing is consumed.
        bool isIdentifier = IsCurrentToken(TokenId.Identifier) || IsCurrentToken(TokenId.QuotedIdentifier);
        return isIdentifier && GetLookAheadTokenId(1) == 4 && GetLookAheadTokenId(2) == (short)tokenId;
    }

    private bool IsAssignmentStart()
    {
        // True for an identifier or quoted identifier followed by token id 4, the same prefix that
        // IsTokenOrAssignedToken accepts.
        var tokenId = GetLookAheadTokenId(0);
        return (tokenId == (short)TokenId.Identifier || tokenId == (short)TokenId.QuotedIdentifier) &&
            GetLookAheadTokenId(1) == 4;
    }

    private bool IsDeclareStatementStart()
    {
        // Needs DECLARE at the current position and token id 497 two positions ahead; the token
        // between them is not examined.
        return IsCurrentToken(TokenId.Declare) && GetLookAheadTokenId(2) == 497;
    }

    private bool IsDeclareCursorStart()
    {
        if (!IsCurrentToken(TokenId.Declare))
        {
            return false;
        }

        // Position 1 is not examined. From position 2, ids 165 and then 507 are each optional, in
        // that order, and skipped when present. For DECLARE x 165 480, the scan reaches id 480 at
        // position 3.
        int position = 2;
        if (GetLookAheadTokenId(position) == 165)
        {
            position++;
        }

        if (GetLookAheadTokenId(position) == 507)
        {
            position++;
        }

        return GetLookAheadTokenId(position) == 480;
    }

    private bool IsConditionalKeyword()
    {
        // Matches token ids 97 or 98, or ELSEIF, at the current position.
        var tokenId = (short)PeekTokenKind();
        return tokenId == 97 || tokenId == 98 || tokenId == (short)TokenId.Elseif;
    }

    /// <summary>
    /// Check if the next token is a routine characteristic keyword.
    /// </summary>
    private bool IsRoutineCharacteristic()
    {

        // Both case groups return true, so the split between them has no effect on the result.
        switch (PeekTokenKind())
        {
            case TokenId.No:
            case TokenId.Not:
            case TokenId.External:
            case TokenId.Language:
            case TokenId.Contains:
            case TokenId.Reads:
            case TokenId.Modifies:
            case TokenId.Parameter:
            case TokenId.Sql:
            case TokenId.Specific:
                return true;
            case TokenId.Collation:
            case TokenId.Deterministic:
            case TokenId.Inline:
            case TokenId.Dynamic:
                return true;
        }

        return false;
    }

    /// <summary>
    /// Check if the next token is "(" and an "AS" appears directly inside that parenthesis.
    /// </summary>
    private bool IsParenthesizedAsClause()
    {
        if (!IsCurrentToken(TokenId.OpenParen))
        {
            return false;
        }

        // position counts parenthesis depth from the current token, so the leading ( brings it to
        // 1.
        int position = 0;
        // The loop stops at the token count, so an unclosed parenthesis returns false once the
        // tokens run out.
        for (int i = 0; Offset + i < Lex.TokenCount; ++i)
        {
            var tokenId = (TokenId)GetLookAheadTokenId(i);

            if (tokenId == TokenId.OpenParen)
            {
                position++;
            }
            else if (tokenId == TokenId.CloseParen)
            {
                // Returning to depth 0 means the outer parenthesis closed without an AS at depth
                // 1.
                position--;
                if (position == 0)
                {
                    return false;
                }
            }
            else if (tokenId == TokenId.As && position == 1)
            {
                // Only an AS directly inside the outer parenthesis counts. ( a AS b ) returns
                // true, while in ( f ( x AS y ) ) the AS is at depth 2 and the final ) returns
                // false.
                return true;
            }
        }

        return false;
    }

    /// <summary>
    /// Check if the 2nd subsequent token is column attribute keyword.
    /// </summary>
    private bool IsParenthesizedTypeStart()
    {
        // Needs an open parenthesis at the current position and, right after it, AS, FORMAT,
        // NAMED, TITLE or one of the listed data type keywords. Nothing is consumed.
        if (!IsCurrentToken(TokenId.OpenParen))
        {
            return false;
        }

        return GetLookAheadTokenId(1) switch
        {
            (int)TokenId.As or
            (int)TokenId.Bigint or
            (int)TokenId.Blob or
            (int)TokenId.Byte or
            (int)TokenId.Byteint or
            (int)TokenId.Char or
            (int)TokenId.Character or
            (int)TokenId.Clob or
            (int)TokenId.Date or
            (int)TokenId.Dec or
            (int)TokenId.Decimal or
            (int)TokenId.Double or
            (int)TokenId.Float or
            (int)TokenId.Format or
            (int)TokenId.Graphic or
            (int)TokenId.Integer or
            (int)TokenId.Named or
            (int)TokenId.Number or
            (int)TokenId.Numeric or
            (int)TokenId.Period or
            (int)TokenId.Real or
            (int)TokenId.Smallint or
            (int)TokenId.Time or
            (int)TokenId.Timestamp or
            (int)TokenId.Title or
            (int)TokenId.Varbyte or
            (int)TokenId.Varchar or
            (int)TokenId.Vargraphic or
            (int)TokenId.Int => true,
            _ => false,
        };
    }

    /// <summary>
    /// Consume two tokens and return the second one, prefixed, as <see cref="IdentifierNode"/>
    /// </summary>
    /// <returns><see cref="IdentifierNode"/> object instance</returns>
    private IdentifierNode ReadQualifiedName()
    {
        // Only the first token's start offset is kept; its text is never read.
        var currentToken = LookAheadToken;

        var range = currentToken.TextRange;

        // Consume Token
        Advance();

        // The second token supplies the name text and the end of the range.
        var result = Lex.GetText(LookAheadToken);

        currentToken = LookAheadToken;

        var textRange = currentToken.TextRange;

        Advance();

        var endOffset = textRange.EndOffset;

        var offset = range.Offset;
        // The node spans both tokens and carries the second token's text after a leading dot. For
        // example, a first token starting at 10 and a second ending at 14 give TextRange(10, 14)
        // with text such as .col.
        var textRangeNew = new TextRange(offset, endOffset);

        return new IdentifierNode("." + result, textRangeNew);
    }

    private bool IsTemporalAsClause()
    {
        // AS counts only when TRANSACTIONTIME or VALIDTIME follows it; neither token is consumed.
        if (!IsCurrentToken(TokenId.As))
        {
            return false;
        }

        var tokenId = (TokenId)GetLookAheadTokenId(1);

        return tokenId == TokenId.Transactiontime || tokenId == TokenId.Validtime;
    }

    private bool IsTemporalModifier()
    {
        var tokenId = PeekTokenKind();
        switch (tokenId)
        {
            // NONSEQUENCED, SEQUENCED, TRANSACTIONTIME and VALIDTIME qualify on their own.
            case TokenId.Nonsequenced:
            case TokenId.Sequenced:
            case TokenId.Transactiontime:
            case TokenId.Validtime:
                return true;

            case TokenId.Current:
                // CURRENT qualifies only when TRANSACTIONTIME or VALIDTIME follows it, so a bare
                // CURRENT returns false.
                var nextTokenId = (TokenId)GetLookAheadTokenId(1);
                if (nextTokenId == TokenId.Transactiontime || nextTokenId == TokenId.Validtime)
                {
                    return true;
                }

                break;
        }

        return false;
    }

    private bool IsTableKeywordPair()
    {
        // Token id 108 followed by token id 404, checked with the end-of-input guard of
        // IsCurrentTokenPair.
        return IsCurrentTokenPair((TokenId)108, (TokenId)404);
    }

    private bool IsPredicateOperator()
    {
        var tokenId = PeekTokenKind();

        switch (tokenId)
        {
            // BETWEEN, IN and LIKE match directly.
            case TokenId.Between:
            case TokenId.In:
            case TokenId.Like:
                return true;

            case TokenId.Not:

                // NOT counts only when BETWEEN, IN or LIKE follows it; any other next token
                // returns false.
                var nextToken = (TokenId)GetLookAheadTokenId(1);
                switch (nextToken)
                {
                    case TokenId.Between:
                    case TokenId.In:
                    case TokenId.Like:
                        return true;
                }

                break;
        }

        return false;
    }

    public override bool MatchStatement(out IStatement? item)
    {
        // The concrete Statement from ParseStatement2 is assigned to the interface out value
        // whether or not parsing succeeded, and the result is returned unchanged.
        var result = ParseStatement2(out Statement matchedItem);
        item = matchedItem;
        return result;
    }

    public override bool MatchExpression(out IExpression? item)
    {
        // The Expression from ParseOrExpression is passed through the same way as in
        // MatchStatement.
        var result = ParseOrExpression(out Expression matchedItem);
        item = matchedItem;
        return result;
    }

    /// <summary>
    /// The comparison is ordinal and ignores case, so SEL and sel are equal. ExpectToken with token
    /// id 7 runs only when the text matches, because &amp;&amp; stops at the first false.
    /// </summary>
    private bool IsWordMatch(string value) =>
        LookAheadSpan.Equals(value.AsSpan(), StringComparison.OrdinalIgnoreCase) && ExpectToken((TokenId)7);

    private static ReadOnlySpan<byte> GetKeywordBitmaskA()
    {
        // The 71 longs are reinterpreted in place as a 568-byte span without copying; the last six
        // (zero) cover the token ids above 519, so every TokenId value can index the span. The byte
        // order within each long follows the platform's endianness.
        ReadOnlySpan<long> values = new long[]
        {
            0L, 16777216L, 0L, 0L, 0L, 281474976776192L, 281474976710656L, 281474976710656L,
            281474976710656L, 4311744768L, 65537L, 281474976710912L, 281474976776192L, 65536L, 1099528404992L, 65536L,
            65537L, 0L, 281479271677952L, 16777216L, 1L, 0L, 0L, 0L,
            1103823372288L, 72340168526266369L, 0L, 0L, 4294967552L, 281474976710656L, 0L, 0L,
            0L, 0L, 1099511627776L, 4311744512L, 72057594037927936L, 0L, 0L, 0L,
            0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
            1L, 65536L, 256L, 0L, 0L, 0L, 0L, 0L,
            0L, 0L, 0L, 65536L, 0L, 0L, 0L, 0L,
            0L,
            0L, 0L, 0L, 0L, 0L, 0L,
        };
        return MemoryMarshal.Cast<long, byte>(values);
    }

    private static ReadOnlySpan<byte> GetKeywordBitmaskB()
    {
        // Built like GetKeywordBitmaskA: 71 longs read as 568 bytes.
        ReadOnlySpan<long> values = new long[]
        {
            0L, 0L, 0L, 0L, 0L, 65536L, 0L, 0L,
            281474976710656L, 4311744512L, 65536L, 0L, 0L, 65536L, 1099528404992L, 0L,
            0L, 0L, 281479271677952L, 0L, 0L, 0L, 0L, 0L,
            1099528404992L, 1L, 0L, 0L, 4294967296L, 0L, 0L, 0L,
            0L, 0L, 0L, 4311744512L, 0L, 0L, 0L, 0L,
            0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
            1L, 65536L, 0L, 0L, 0L, 0L, 0L, 0L,
            0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
            0L,
            0L, 0L, 0L, 0L, 0L, 0L,
        };
        return MemoryMarshal.Cast<long, byte>(values);
    }

    private static ReadOnlySpan<byte> GetKeywordBitmaskC()
    {
        // Built like GetKeywordBitmaskA: 71 longs read as 568 bytes.
        ReadOnlySpan<long> values = new long[]
        {
            72340168526266368L, 4294967296L, 0L, 0L, 1099511627776L, 4294967296L, 1099511627776L, 0L,
            0L, 72057594037927936L, 0L, 72339069014638593L, 0L, 1L, 0L, 0L,
            0L, 0L, 65536L, 0L, 1099511627776L, 1L, 0L, 16777216L,
            0L, 0L, 72058693549555712L, 0L, 0L, 0L, 4294967296L, 0L,
            72057594037927936L, 0L, 256L, 0L, 281474976710656L, 0L, 0L, 0L,
            0L, 0L, 0L, 0L, 0L, 0L, 0L, 72339073309605888L,
            65536L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
            4311744512L, 0L, 281474976710656L, 0L, 0L, 0L, 0L, 0L,
            0L,
            0L, 0L, 0L, 0L, 0L, 0L,
        };
        return MemoryMarshal.Cast<long, byte>(values);
    }

    private static ReadOnlySpan<byte> GetKeywordBitmaskD()
    {
        // Built like GetKeywordBitmaskA: 71 longs read as 568 bytes.
        ReadOnlySpan<long> values = new long[]
        {
            1099511627776L, 0L, 0L, 0L, 0L, 4311744512L, 1099511627776L, 0L,
            72057594037927936L, 0L, 0L, 72339069014638593L, 0L, 72339069014638593L, 0L, 0L,
            0L, 65536L, 1099511693312L, 4295032832L, 1099511627777L, 1L, 0L, 0L,
            16777216L, 281474976710656L, 0L, 65536L, 256L, 281474976710656L, 0L, 1099511627776L,
            1L, 0L, 16777217L, 0L, 1L, 0L, 4294967296L, 0L,
            72057594037927936L, 4311810304L, 0L, 0L, 0L, 281474976710656L, 0L, 65536L,
            1099528404992L, 281474976710656L, 0L, 65536L, 0L, 0L, 0L, 0L,
            0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
            0L,
            0L, 0L, 0L, 0L, 0L, 0L,
        };
        return MemoryMarshal.Cast<long, byte>(values);
    }

    private static ReadOnlySpan<byte> GetKeywordBitmaskE()
    {
        // Built like GetKeywordBitmaskA: 71 longs read as 568 bytes.
        ReadOnlySpan<long> values = new long[]
        {
            0L, 0L, 0L, 0L, 0L, 4311744512L, 1099511627776L, 0L,
            72057594037927936L, 0L, 0L, 72339069014638593L, 0L, 72339069014638593L, 0L, 0L,
            0L, 65536L, 1099511693312L, 4295032832L, 1099511627777L, 1L, 0L, 0L,
            16777216L, 281474976710656L, 0L, 65536L, 256L, 281474976710656L, 0L, 1099511627776L,
            1L, 0L, 16777217L, 0L, 1L, 0L, 4294967296L, 0L,
            72057594037927936L, 4311810304L, 0L, 0L, 0L, 281474976710656L, 0L, 65536L,
            1099528404992L, 281474976710656L, 0L, 65536L, 0L, 0L, 0L, 0L,
            0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
            0L,
            0L, 0L, 0L, 0L, 0L, 0L,
        };
        return MemoryMarshal.Cast<long, byte>(values);
    }

    private static ReadOnlySpan<byte> GetKeywordBitmaskF()
    {
        // Built like GetKeywordBitmaskA: 71 longs read as 568 bytes.
        ReadOnlySpan<long> values = new long[]
        {
            72339069014638592L, 72057598349672448L, 16777216L, 0L, 72340168526266624L, 1099511627776L, 281474976710656L, 72057594037927936L,
            0L, 0L, 16777216L, 16777217L, 65536L, 0L, 0L, 0L,
            1099511627776L, 0L, 0L, 0L, 0L, 16777217L, 1099511627776L, 256L,
            0L, 0L, 72057594037927936L, 1L, 0L, 0L, 0L, 0L,
            0L, 0L, 0L, 1099511627776L, 256L, 0L, 0L, 0L,
            0L, 0L, 0L, 0L, 0L, 0L, 16777216L, 0L,
            0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
            0L, 0L, 0L, 0L, 0L, 0L, 0L, 0L,
            0L,
            0L, 0L, 0L, 0L, 0L, 0L,
        };
        return MemoryMarshal.Cast<long, byte>(values);
    }
}
