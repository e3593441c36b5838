/*
 * Answers yes-or-no questions about the upcoming tokens of a T-SQL parser built on BaseSemantic,
 * and maps type and date-order text to enum values. Most predicates read the lookahead token and
 * tokens at fixed offsets after it without moving the parser; only the TryConsume methods call
 * Advance. GetQualifiedNameLength measures a dotted name once, and TryGetTokenAfterQualifiedName
 * and AheadIsTableWithHints carry on from the offset it returns. Static frozen sets, shared by
 * every instance, hold the function, hint and keyword names the predicates test against. Type-spec
 * checks first gather ids up to an opening parenthesis, then compare them with TypeSpecPatterns.
 */
using System.Collections.Frozen;
using System.Runtime.CompilerServices;
// ReSharper disable InconsistentNaming
using Parser.Base;
using Parser.TSQL.Base;
using static Parser.Base.BaseSemantic;
using static Parser.TSQL.Base.DataTypeSizeFormat;
using static Parser.TSQL.Base.TokenId;
using static Util.ExtensionsMethods;

internal abstract partial class TSqlSemanticLookahead(BaseLexer lexer) : BaseSemantic(lexer)
{
    /// <summary>
    /// The span-keyed sets are FrozenSet alternate lookups, so callers can test a
    /// ReadOnlySpan&lt;char&gt; slice of the source, such as the one from Lex.GetSpan, without
    /// first allocating a string.
    /// </summary>
    private static readonly FrozenSet<string>.AlternateLookup<ReadOnlySpan<char>> ScalarFunctionNames;

    private static readonly FrozenSet<string>.AlternateLookup<ReadOnlySpan<char>> TableFunctionNames;

    private static readonly FrozenSet<string>.AlternateLookup<ReadOnlySpan<char>> RankingFunctionNames;

    private static readonly FrozenSet<string>.AlternateLookup<ReadOnlySpan<char>> TableHintNames;

    private static readonly FrozenSet<string>.AlternateLookup<ReadOnlySpan<char>> StatementKeywordNames;

    private static readonly FrozenSet<string>.AlternateLookup<ReadOnlySpan<char>> ExpressionFunctionNames;

    private static readonly FrozenSet<string>.AlternateLookup<ReadOnlySpan<char>> ExpressionStartNames;

    /// <summary>
    /// Unlike the sets above, this one is queried with a string, the one produced by Lex.GetText in
    /// IsReservedOrValueFunction.
    /// </summary>
    private static readonly FrozenSet<string> ValueFunctionNames;

    /// <summary>
    /// Token kinds read by IsReservedTokenAhead and IsReservedOrValueFunction; membership is by
    /// TokenId, not by text.
    /// </summary>
    private static readonly FrozenSet<TokenId> ReservedTokenIds = new[]
        {
            Asc, Begin, Cascade, Cast, Collate, Column, Commit, Parser.TSQL.Base.TokenId.Convert, Desc, End,
            Escape, Except, Exec, External, Extract, First, Format, Fulltext, Function,
            Key, Left, Literal, Max, Output, Parser.TSQL.Base.TokenId.Path, Partition,
            Patindex, Percent, Position, Parser.TSQL.Base.TokenId.Precision, Primary, Replace, Revert, Right, Rollback,
            Schema, Search, Service, Solid, Spatial, Start, Target, Parser.TSQL.Base.TokenId.Timeout, To, Trumpet,
            Unpivot, Use, View, With, Within, Parser.TSQL.Base.TokenId.Index
        }
        .ToFrozenSet();

    /// <summary>
    /// Queried by AheadIsDataTypeName with lowercased text; a HashSet built this way uses the
    /// default case-sensitive comparer, and the duplicated entries simply collapse into one.
    /// </summary>
    private static readonly HashSet<string> DataTypeNames =
    [
        Keyword.Identity, Keyword.Old, Keyword.Statistics, Keyword.Combine, Keyword.Datetime, Keyword.Spatial,
        Keyword.Mod,
        Keyword.Rowguid,
        Keyword.Outer, Keyword.File, Keyword.Container, Keyword.Tablock, Keyword.Readuncommitted,
        Keyword.Readcommitted,
        Keyword.Repeatableread, Keyword.Serializable, Keyword.Snapshot, Keyword.Noexpand, Keyword.Holdlock,
        Keyword.Nolock,
        Keyword.Paglock, Keyword.Readpast, Keyword.Rowlock, Keyword.Updlock, Keyword.Xlock, Keyword.Keep,
        Keyword.Keepidentity,
        Keyword.Keepdefaults, Keyword.Check, Keyword.Names, Keyword.Nocheck, Keyword.Checks, Keyword.Enforce,
        Keyword.Ignore,
        Keyword.Reserveseed, Keyword.Noseed, Keyword.Nocache, Keyword.Cache, Keyword.Norewrite, Keyword.Rewrite,
        Keyword.Noumulti, Keyword.Multi, Keyword.Output, Keyword.Headers, Keyword.Noheaders, Keyword.Firstrow,
        Keyword.Codepage,
        Keyword.Datafiletype, Keyword.Fieldterminator, Keyword.Fieldquote, Keyword.Formatfile, Keyword.Formatfilesrc,
        Keyword.Errorfile, Keyword.Maxerrors, Keyword.Rowterminator, Keyword.Tablock, Keyword.Holdlock, Keyword.Newid,
        Keyword.Metadata,
        Keyword.Custom, Keyword.Include, Keyword.XMLNamespaces, Keyword.Unknown_Type
    ];

    /// <summary>
    /// Each pattern is zero to five Addition ids followed by Left, and a collected id list must equal
    /// one of them exactly in length and order.
    /// </summary>
    private static readonly TokenId[][] TypeSpecPatterns =
    [
        [Left],
        [Addition, Left],
        [Addition, Addition, Left],
        [Addition, Addition, Addition, Left],
        [Addition, Addition, Addition, Addition, Left],
        [Addition, Addition, Addition, Addition, Addition, Left]
    ];

    #region Enriched lookahead matchers

    /// <summary>
    /// Precedes the case where a function is called (not just value accessing)
    /// </summary>
    internal bool AheadIsScalarFunctionCall()
        => AheadAnyOf(ScalarFunctionNames) && AheadTwoIs(OpenParen);

    /// <summary>
    /// Same test as the scalar case but against TableFunctionNames: the name must be the lookahead
    /// token and an OpenParen the token after it.
    /// </summary>
    internal bool AheadIsTableFunctionCall()
        => AheadAnyOf(TableFunctionNames) && AheadTwoIs(OpenParen);

    /// <summary>
    /// Because &amp;&amp; binds tighter than ||, this is true for a ranking name followed by
    /// OpenParen, for a lone Bitwise_Not lookahead, or for the three-token run IsNull, Is,
    /// TableOrViewName.
    /// </summary>
    internal bool AheadIsRankingFunctionCall()
        => AheadAnyOf(RankingFunctionNames) && AheadTwoIs(OpenParen)
                            || AheadIsTokenSequence(BitwiseNot)
                            || AheadIsTokenSequence(IsNull, Is, Parser.TSQL.Base.TokenId.TableOrViewName);

    /// <summary>
    /// A name part is a bracketed identifier, local or temp variable, a Multiplication token, or
    /// any id that IsIdentifierToken accepts.
    /// </summary>
    private static bool IsNamePart(Token token)
        => ((TokenId) token.Id is BracketedIdentifier or LocalVar or TempVar or Multiplication)
           || IsIdentifierToken((TokenId) token.Id);

    /// <summary>
    /// Determines whether the current token sequence forms a qualified star operator.
    /// </summary>
    protected bool AheadIsQualifiedName()
        => TryGetTokenAfterQualifiedName(out _, Multiplication); // qualified star

    /// <summary>
    /// The empty expected list makes the final check accept whatever token follows the name.
    /// </summary>
    private bool TryGetTokenAfterQualifiedName(out Token token)
        => TryGetTokenAfterQualifiedName(out token, []);

    /// <summary>
    /// Wraps one expected id in an array so the shared overload can test membership.
    /// </summary>
    private bool TryGetTokenAfterQualifiedName(out Token token, TokenId expected)
        => TryGetTokenAfterQualifiedName(out token, [expected]);

    /// <summary>
    /// Returns how many lookahead tokens a dotted name covers, or 0 when none starts here. Parts
    /// are tokens accepted by IsNamePart, and an empty part between two dots is allowed. Examples:
    /// a gives 1, a.b gives 3, a.b.c gives 5, a.b.c.d gives 7, a..b gives 4 and a.b..c gives 6.
    /// </summary>
    private int GetQualifiedNameLength()
    {
        // Cheap test on the lookahead kind alone, before any span of tokens is fetched.
        if (!ContainsId(GetLookAheadTokenKind(), [BracketedIdentifier, LocalVar, TempVar, Multiplication]) && !AheadIsIdentifier())
        {
            return 0;
        }

        // Eight tokens are enough for the longest form, four parts and three dots, plus the token
        // that follows it.
        var span = GetLookAheadSpan(8);

        if (span.Length == 0 || !IsNamePart(span[0]))
        {
            return 0;
        }

        // Without a dot right after the first part the name is that single token.
        if (TokenAt(span, 1).Id != (short) Dot)
        {
            return 1;
        }

        // A name part here means a.b so far; anything else must be a second dot, giving the a..b
        // form handled in the else branch.
        if (IsNamePart(TokenAt(span, 2)))
        {
            if (TokenAt(span, 3).Id != (short) Dot)
            {
                return 3;
            }

            // Past a.b. the next token is either a third part or, in a.b..c, another dot.
            if (IsNamePart(TokenAt(span, 4)))
            {
                if (TokenAt(span, 5).Id != (short) Dot)
                {
                    return 5;
                }

                // A four-part name ends at its fourth part; a dot after it is not examined, so the
                // result stays 7.
                if (!IsNamePart(TokenAt(span, 6)))
                {
                    return 0;
                }

                return 7;
            }
            else
            {
                // a.b. followed by something that is neither a part nor a dot is not a name.
                if (TokenAt(span, 4).Id != (short) Dot)
                {
                    return 0;
                }

                if (!IsNamePart(TokenAt(span, 5)))
                {
                    return 0;
                }

                return 6;
            }
        }
        else
        {
            // After a. a token that is neither a part nor a dot makes the whole name invalid, so 0
            // is returned rather than 1.
            if (TokenAt(span, 2).Id != (short) Dot)
            {
                return 0;
            }

            if (!IsNamePart(TokenAt(span, 3)))
            {
                return 0;
            }

            return 4;
        }
    }

    /// <summary>
    /// Measures the name, then fetches the token at offset length, the first token past the name.
    /// Token.NullValue and false come back when no name starts here.
    /// </summary>
    private bool TryGetTokenAfterQualifiedName(out Token token, TokenId[] expected)
    {
        var length = GetQualifiedNameLength();

        if (length == 0)
        {
            token = Token.NullValue;
            return false;
        }

        // Offset 0 is the lookahead token itself, so offset length lands just after the last token
        // of the name.
        token = GetLookAheadToken(length);

        // Example: for t.* with Multiplication expected, length is 3 and the result depends on
        // what follows the star.
        return expected.Length == 0 || ContainsId((TokenId) token.Id, expected);
    }

    /// <summary>
    /// Reading past the end of a short span yields Token.NullValue instead of throwing, so the
    /// checks in GetQualifiedNameLength simply fail near the end of input.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private static Token TokenAt(ReadOnlySpan<Token> tokens, int index)
        => index < tokens.Length ? tokens[index] : Token.NullValue;

    private static bool IsToken(Token token, TokenId id)
        => TokenIs(token, (short) id);

    /// <summary>
    /// Walks a table reference as qualified name, optional alias, optional WITH, then a
    /// parenthesised hint list. For dbo.t AS x WITH (NOLOCK) the offsets run name 0 to 2, AS 3, x
    /// 4, WITH 5, parenthesis 6, so the NOLOCK token at 7 is looked up in TableHintNames.
    /// </summary>
    protected bool AheadIsTableWithHints()
    {
        var endpoint = GetQualifiedNameLength();

        if (endpoint == 0)
        {
            return false;
        }

        var token = GetLookAheadToken(endpoint);

        // After AS the alias may be a table/view/function name token, any identifier kind or a
        // string literal; any other kind ends the test.
        if (IsToken(token, As))
        {
            endpoint++;

            token = GetLookAheadToken(endpoint);

            if (token.Id is not (short) TableOrViewNameOrRpcProcedureOrFunction && !IsIdentifierToken((TokenId) token.Id) &&
                token.Id != (short) StringLiteral)
            {
                return false;
            }

            endpoint++;

            token = GetLookAheadToken(endpoint);
        }
        else if (IsIdentifierToken((TokenId) token.Id))
        {
            // Without AS, an identifier right after the name is taken as a bare alias and skipped.
            endpoint++;

            token = GetLookAheadToken(endpoint);
        }

        // A name with no WITH and no parenthesis after it falls through to the final true.
        if (ContainsId((TokenId) token.Id, [With, OpenParen]))
        {
            // WITH after the name (and alias) is a table's: its WITH ( hints ) or a clause after
            // the table (a view's WITH CHECK OPTION); only a bare ( needs its first word looked at.
            if (IsToken(token, With))
            {
                return true;
            }

            // Skips the token taken as the opening parenthesis; depth starts at 1 to count it.
            endpoint++;

            var depth = 1;

            // Only parentheses are skipped; the first other token decides the answer, so nesting
            // just delays that decision.
            while (depth > 0)
            {
                token = GetLookAheadToken(endpoint);

                // Running out of tokens before the parenthesis closes makes the answer false.
                if (!token.IsValid)
                {
                    return false;
                }

                if (IsToken(token, OpenParen))
                {
                    depth++;
                }
                else if (IsToken(token, CloseParen))
                {
                    depth--;
                }
                else
                {
                    // An INDEX hint is accepted without consulting the name set.
                    if (IsToken(token, Parser.TSQL.Base.TokenId.Index))
                    {
                        return true;
                    }

                    // The hint text is compared as a span from the source, so no string is
                    // allocated for the lookup.
                    return TableHintNames.Contains(Lex.GetSpan(token.TextRange));
                }

                endpoint++;
            }

            // Reached only when the parentheses close with no other token inside, as in ().
            return false;
        }

        // A qualified name with or without an alias and no hint list still counts as a table
        // reference.
        return true;
    }

    /// <summary>
    /// True when the lookahead token is an opening parenthesis (a column list follows, as in
    /// INSERT INTO t (a, b); the callers tell it from a query with AheadIsPairStart).
    /// </summary>
    protected bool AheadIsIdentifierAlias()
        => AheadIsTokenSequence(OpenParen);

    /// <summary>
    /// An opening parenthesis with SELECT right behind it: a parenthesized query (the callers read
    /// a subquery here, INSERT ... (SELECT ...) or IN ((SELECT ...))).
    /// </summary>
    protected bool AheadIsPairStart()
        => AheadIsTokenSequence(OpenParen, Select);

    protected bool AheadIsStatementKeyword()
        => AheadAnyOf(StatementKeywordNames);

    /// <summary>
    /// Tries cheap fixed-shape tests first and the qualified-name scan later; the first test that
    /// matches decides, so the order sets which rule wins when several would apply.
    /// </summary>
    protected bool AheadIsExpressionStart()
    {
        if (AheadIsTokenSequence(Null, Null, Identifier))
        {
            return true;
        }

        // An identifier followed by two colons, or Point followed by Null, starts an expression.
        if (AheadIsIdentifier() && AheadTwoIs(Colon) && AheadThreeIs(Colon)
            || AheadIsTokenSequence(Point, Null))
        {
            return true;
        }

        if (AheadAnyOf(ExpressionStartNames))
        {
            return true;
        }

        // TryMatchQualifiedCall produces the token it matched; an Invalid id, or one that
        // IsReservedOrValueFunction rejects, keeps this an expression start.
        if (TryGetTokenAfterQualifiedName(out var token, [LocalVar, OpenParen]))
        {
            return token.Id == (short) Parser.TSQL.Base.TokenId.Invalid || !IsReservedOrValueFunction(token);
        }

        // Reached only when the qualified-call test fails; a qualified name followed by
        // Multiplication counts here.
        if (AheadIsQualifiedName())
        {
            return true;
        }

        // Last resort: a name from ExpressionFunctionNames directly followed by OpenParen.
        return AheadAnyOf(ExpressionFunctionNames) && AheadTwoIs(OpenParen);
    }

    /// <summary>
    /// True when the id checked is in ReservedTokenIds, or when it is Identifier and the token's
    /// text is in ValueFunctionNames.
    /// </summary>
    private bool IsReservedOrValueFunction(Token token)
        => ReservedTokenIds.Contains((TokenId) token.Id)
           || token.Id == (short) Identifier && ValueFunctionNames.Contains(Lex.GetText(token.TextRange));

    /// <summary>
    /// Accepts name = value where the name is an Identifier, StringLiteral or BracketedIdentifier;
    /// only the token at offset 1 must be Assign.
    /// </summary>
    protected bool AheadIsNamedArgument()
    {
        if (!IsToken(LookAheadToken, Identifier)
            && !IsToken(LookAheadToken, StringLiteral)
            && !IsToken(LookAheadToken, BracketedIdentifier))
        {
            return false;
        }

        return GetLookAheadTokenId(1) == (short) Equality;
    }

    /// <summary>
    /// A local variable immediately followed by Equality (=); compound operators are left to
    /// AheadIsCompoundAssignment.
    /// </summary>
    protected bool AheadIsLocalVariableAssign()
        => IsToken(LookAheadToken, LocalVar) && GetLookAheadTokenId(1) == (short) Equality;

    /// <summary>
    /// A local variable followed by one of the listed operator ids; Equality is in the list along
    /// with the compound assignment tokens.
    /// </summary>
    protected bool AheadIsCompoundAssignment()
    {
        if (!IsToken(LookAheadToken, LocalVar))
        {
            return false;
        }

        return GetLookAheadTokenId(1) is
            (short) AdditionAssignment or
            (short) AndAssignment or
            (short) DivisionAssignment or
            (short) Equality or
            (short) ModuloAssignment or
            (short) MultiplicationAssignment or
            (short) OrAssignment or
            (short) SubtractionAssignment or
            (short) XorAssignment;
    }

    /// <summary>
    /// Matches DEFAULT FOR, or CONSTRAINT then a plain or bracketed name then FOR. The offset of
    /// FOR is 1 in the first case and 2 in the second.
    /// </summary>
    protected bool AheadIsDefaultOrConstraint()
    {
        if (!IsToken(LookAheadToken, Constraint) && !IsToken(LookAheadToken, Default))
        {
            return false;
        }

        var offset = 1;

        if (IsToken(LookAheadToken, Constraint))
        {
            var nameId = GetLookAheadTokenId(1);

            if (nameId is not (short) Identifier and not (short) BracketedIdentifier)
            {
                return false;
            }

            offset = 2;
        }

        return GetLookAheadTokenId(offset) == (short) For;
    }

    /// <summary>
    /// Both forms start with True then Identifier; the second form has Off with no On before it.
    /// </summary>
    protected bool AheadIsSpecialKeywordSequence()
        => AheadIsTokenSequence(True, Identifier, On, Off)
           || AheadIsTokenSequence(True, Identifier, Off);

    /// <summary>
    /// On followed directly by TableOrViewName.
    /// </summary>
    protected bool AheadIsSequenceStart()
        => AheadIsTokenSequence(On, Parser.TSQL.Base.TokenId.TableOrViewName);

    protected bool AheadIsNameAndColon()
        => AheadIsIdentifier() && AheadTwoIs(Colon);

    /// <summary>
    /// Besides the four named kinds, every non-reserved keyword (strictly between
    /// NonReservedKeywordStart and NonReservedKeywordEnd) counts as an identifier, except GO, the
    /// batch separator (taken as a name it became the alias of the statement before it).
    /// </summary>
    private static bool IsIdentifierToken(TokenId identifier)
        => identifier is BracketedIdentifier or DollarIdentifier or Identifier or TempVar
           || identifier is > NonReservedKeywordStart and < NonReservedKeywordEnd and not Go;

    protected bool AheadIsIdentifier()
        => IsIdentifierToken((TokenId) LookAheadToken.Id);

    /// <summary>
    /// Determines possible object aliases
    /// </summary>
    protected bool AheadIsAliasName()
        => (AheadIsAnyOf([As, Identifier, BracketedIdentifier, TempVar]) || AheadIsIdentifier()) && !AheadIsNameAndColon();

    /// <summary>
    /// Compares the lookahead kind only; the token text is not consulted.
    /// </summary>
    internal bool IsReservedTokenAhead()
        => ReservedTokenIds.Contains(GetLookAheadTokenKind());

    /// <summary>
    /// Operator kinds only; punctuation is added by AheadIsOperatorOrPunctuation.
    /// </summary>
    private bool AheadIsOperator()
        => AheadIsAnyOf(
        [
            Addition, Concatenation, Division, Equality, Exponential, GreaterThan, GreaterThanOrEqual, Inequality, LessThan,
            LessThanOrEqual, Modulo, Multiplication, Subtraction
        ]);

    protected bool AheadIsOperatorOrPunctuation()
        => AheadIsOperator()
           || AheadIsAnyOf(
           [
               CloseParen, Colon, Comma, Dot, OpenParen,
               Semicolon
           ]);

    /// <summary>
    /// A bracketed identifier loses its first and last characters before lowercasing, so [Int] is
    /// looked up as int, the same as Int.
    /// </summary>
    internal bool AheadIsDataTypeName()
        => GetLookAheadTokenKind() != BracketedIdentifier
            ? DataTypeNames.Contains(LookAheadTokenText.ToLowerInvariant())
            : DataTypeNames.Contains(LookAheadTokenText[1..^1].ToLowerInvariant());

    /// <summary>
    /// Requires an Identifier lookahead, text equal to xml ignoring case at position 2, ColumnSet
    /// at position 3 and TableOrViewName at position 4.
    /// </summary>
    internal bool AheadIsSpecialSuffix()
        => AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Identifier)
           && TextAheadN(2).EqInsensitive("xml")
           && IsAheadN((short) ColumnSet, 3)
           && IsAheadN((short) Parser.TSQL.Base.TokenId.TableOrViewName, 4);

    #endregion

    #region Utility methods

    /// <summary>
    /// Types that take one size number, such as varchar(50) or datetime2(7), map to Precision;
    /// Decimal and Numeric take two, as in decimal(10,2), and map to PrecisionScale. Every other
    /// type, Int for example, is Standalone.
    /// </summary>
    internal static DataTypeSizeFormat GetDataTypeSizeFormat(DataType dataType)
        => dataType switch
        {
            DataType.Binary     => DataTypeSizeFormat.Precision,
            DataType.Char       => DataTypeSizeFormat.Precision,
            DataType.Date       => DataTypeSizeFormat.Precision,
            DataType.DateTime   => DataTypeSizeFormat.Precision,
            DataType.DateTime2  => DataTypeSizeFormat.Precision,
            DataType.DateTimeOffset => DataTypeSizeFormat.Precision,
            DataType.Float      => DataTypeSizeFormat.Precision,
            DataType.NChar      => DataTypeSizeFormat.Precision,
            DataType.NVarchar   => DataTypeSizeFormat.Precision,
            DataType.SmallDateTime => DataTypeSizeFormat.Precision,
            DataType.Time       => DataTypeSizeFormat.Precision,
            DataType.VarBinary  => DataTypeSizeFormat.Precision,
            DataType.Varchar    => DataTypeSizeFormat.Precision,
            DataType.Decimal    => PrecisionScale,
            DataType.Numeric    => PrecisionScale,
            _                   => Standalone
        };

    /// <summary>
    /// Gathers ids at offsets 0 to maxOffset until the terminator and returns those before it, or
    /// null if it never appears. Terminator at offset 0 gives an empty array; Addition Addition Left
    /// OpenParen gives [Addition, Addition, Left].
    /// </summary>
    private TokenId[]? CollectTokenIdsUntil(TokenId terminator, int maxOffset)
    {
        var ids = new List<TokenId>();

        for (var i = 0; i <= maxOffset; i++)
        {
            var id = GetLookAheadTokenId(i);

            if (TokenIs(id, (short) terminator))
            {
                return ids.ToArray();
            }

            ids.Add((TokenId) id);
        }

        return null;
    }

    /// <summary>
    /// With maxOffset 5 at most five ids come back; an empty list matches no pattern, so a
    /// parenthesis right at the lookahead is rejected.
    /// </summary>
    internal bool AheadIsParenthesizedTypeSpec()
    {
        var ids = CollectTokenIdsUntil(OpenParen, 5);

        if (ids == null)
        {
            return false;
        }

        return MatchesTypeSpecPattern(ids);
    }

    /// <summary>
    /// Patterns of a different length are skipped at once, so only one can be compared element by
    /// element; the loop stops at the first mismatch.
    /// </summary>
    private static bool MatchesTypeSpecPattern(IReadOnlyList<TokenId> ids)
    {
        foreach (var pattern in TypeSpecPatterns)
        {
            if (pattern.Length != ids.Count)
            {
                continue;
            }

            var passed = true;

            for (int i = 0, len = pattern.Length; i < len; i++)
            {
                passed &= ids[i] == pattern[i];

                if (!passed)
                {
                    break;
                }
            }

            if (passed)
            {
                return true;
            }
        }

        return false;
    }

    /// <summary>
    /// The first collected id must equal first; the rest, once that id is skipped, must match a
    /// pattern, so first Addition Left ( passes.
    /// </summary>
    internal bool AheadIsTypeSpecOf(TokenId first)
    {
        var ids = CollectTokenIdsUntil(OpenParen, 6);

        if (ids == null || ids.Length == 0 || ids[0] != first)
        {
            return false;
        }

        return MatchesTypeSpecPattern(ids.Skip(1).ToArray());
    }

    /// <summary>
    /// Lowercases with the invariant culture, then maps names, aliases included: integer to Int, dec
    /// to Decimal, double to Float and timestamp to TimeStampRowId. Unknown names return
    /// DataType.Invalid; a null name throws.
    /// </summary>
    internal static DataType ParseDataType(string name)
    {
        name = name.ToLowerInvariant();

        switch (name)
        {
            case "bigint":           return DataType.BigInt;
            case "int":              return DataType.Int;
            case "integer":          return DataType.Int;
            case "decimal":          return DataType.Decimal;
            case "dec":              return DataType.Decimal;
            case "numeric":          return DataType.Numeric;
            case "smallint":         return DataType.SmallInt;
            case "money":            return DataType.Money;
            case "tinyint":          return DataType.TinyInt;
            case "smallmoney":       return DataType.SmallMoney;
            case "bit":              return DataType.Bit;
            case "float":            return DataType.Float;
            case "double":           return DataType.Float;
            case "real":             return DataType.Real;
            case "datetime":         return DataType.DateTime;
            case "smalldatetime":    return DataType.SmallDateTime;
            case "datetime2":        return DataType.DateTime2;
            case "date":             return DataType.Date;
            case "time":             return DataType.Time;
            case "datetimeoffset":   return DataType.DateTimeOffset;
            case "hierarchyid":      return DataType.HierarchyId;
            case "geometry":         return DataType.Geometry;
            case "geography":        return DataType.Geography;
            case "char":             return DataType.Char;
            case "varchar":          return DataType.Varchar;
            case "text":             return DataType.Text;
            case "nchar":            return DataType.NChar;
            case "nvarchar":         return DataType.NVarchar;
            case "ntext":            return DataType.NText;
            case "binary":           return DataType.Binary;
            case "varbinary":        return DataType.VarBinary;
            case "image":            return DataType.Image;
            case "cursor":           return DataType.Cursor;
            case "timestamp":        return DataType.TimeStampRowId;
            case "sql_variant":      return DataType.SqlVariant;
            case "uniqueidentifier": return DataType.UniqueIdentifier;
            case "table":            return DataType.Table;
            case "xml":              return DataType.Xml;
            case "sysname":          return DataType.SysName;
            case "rowversion":       return DataType.RowVersion;
            default:                 return DataType.Invalid;
        }
    }

    /// <summary>
    /// Exactly the three types that ToMaxLengthType converts.
    /// </summary>
    internal static bool IsVariableLengthType(DataType dataType)
        => dataType is DataType.NVarchar or DataType.VarBinary or DataType.Varchar;

    /// <summary>
    /// Maps NVarchar, VarBinary and Varchar to their Max forms and returns every other type
    /// unchanged.
    /// </summary>
    internal static DataType ToMaxLengthType(DataType dataType)
        => dataType switch
        {
            DataType.NVarchar => DataType.NVarcharMax,
            DataType.VarBinary => DataType.VarBinaryMax,
            DataType.Varchar  => DataType.VarcharMax,
            _                 => dataType
        };

    /// <summary>
    /// True for an empty statement list or when the last statement is a PassThroughStatement.
    /// </summary>
    internal bool HasNoTrailingStatement()
        => CompilationUnit.Statements.Count == 0 || CompilationUnit.Statements.Last() is PassThroughStatement;

    /// <summary>
    /// Fills ids with the kinds of the next count tokens and fails on the first invalid one,
    /// leaving later slots at default. A count of 1 skips the array allocation and reads
    /// LookAheadToken directly; a count of 0 succeeds with an empty array.
    /// </summary>
    private bool TryPeekTokenIds(int count, out TokenId[] ids)
    {
        if (count == 1)
        {
            if (!LookAheadToken.IsValid)
            {
                ids = [];

                return false;
            }

            ids = [(TokenId) LookAheadToken.Id];

            return true;
        }

        ids = new TokenId[count];

        for (var i = 0; i < count; i++)
        {
            var lkToken = GetLookAheadToken(i);

            if (!lkToken.IsValid)
            {
                return false;
            }

            ids[i] = (TokenId) lkToken.Id;
        }

        return true;
    }

    internal TokenId GetLookAheadTokenKind()
        => (TokenId) LookAheadToken.Id;

    /// <summary>
    /// Linear membership test, suited to the short inline arrays used here.
    /// </summary>
    private static bool ContainsId(TokenId id, TokenId[] ids)
        => System.Array.IndexOf(ids, id) >= 0;

    /// <summary>
    /// This single-token overload does not check IsAtEnd and compares only the lookahead kind.
    /// </summary>
    protected bool AheadIsTokenSequence(TokenId first)
        => GetLookAheadTokenKind() == first;

    /// <summary>
    /// IsAtEnd is checked before any offset is read; the later ids are compared as shorts against
    /// GetLookAheadTokenId.
    /// </summary>
    protected bool AheadIsTokenSequence(TokenId first, TokenId second)
    {
        if (IsAtEnd)
        {
            return false;
        }

        if (first != GetLookAheadTokenKind())
        {
            return false;
        }

        return (short) second == GetLookAheadTokenId(1);
    }

    /// <summary>
    /// Same early exits as the two-token form, checking offsets 1 and 2 in turn.
    /// </summary>
    protected bool AheadIsTokenSequence(TokenId first, TokenId second, TokenId third)
    {
        if (IsAtEnd)
        {
            return false;
        }

        if (first != GetLookAheadTokenKind())
        {
            return false;
        }

        if ((short) second != GetLookAheadTokenId(1))
        {
            return false;
        }

        return (short) third == GetLookAheadTokenId(2);
    }

    /// <summary>
    /// Stops at the first mismatch, so later offsets are read only once earlier ones match.
    /// </summary>
    protected bool AheadIsTokenSequence(TokenId first, TokenId second, TokenId third, TokenId fourth)
    {
        if (IsAtEnd)
        {
            return false;
        }

        if (first != GetLookAheadTokenKind())
        {
            return false;
        }

        if ((short) second != GetLookAheadTokenId(1))
        {
            return false;
        }

        if ((short) third != GetLookAheadTokenId(2))
        {
            return false;
        }

        return (short) fourth == GetLookAheadTokenId(3);
    }

    protected bool AheadTwoIs(TokenId id)
        => Ahead2((short) id);

    protected bool AheadThreeIs(TokenId id)
        => Ahead3((short) id);

    /// <summary>
    /// Only the lookahead token's id is tested.
    /// </summary>
    protected bool AheadIsAnyOf(TokenId[] ids)
        => System.Array.IndexOf(ids, (TokenId) LookAheadToken.Id) >= 0;

    /// <summary>
    /// Needs both of the first two tokens valid before the second one's kind is compared.
    /// </summary>
    protected bool AheadSecondIsAnyOf(TokenId[] ids)
    {
        var found = TryPeekTokenIds(2, out var ahead);

        return found && ids.Any(id => id == ahead[1]);
    }

    /// <summary>
    /// Needs the first three tokens valid; only the third one's kind is compared.
    /// </summary>
    protected bool AheadThirdIsAnyOf(TokenId[] ids)
    {
        var found = TryPeekTokenIds(3, out var ahead);

        return found && ids.Any(id => id == ahead[2]);
    }

    /// <summary>
    /// Checks to see if the next token matches the provided <see cref="TokenId"/>. If it does, advances to that token and returns true.
    /// </summary>
    /// <remarks>
    /// Do NOT use this method until you verify this is a pattern you need. It can have catastrophically
    /// hard to track down issues with misinterpreted calls, which create infinite loops.
    /// </remarks>
    /// <param name="id">the token ID to look for</param>
    protected bool TryConsumeToken(TokenId id)
    {
        // A mismatch leaves the parser where it was.
        if (LookAheadToken.Id != (short) id)
        {
            return false;
        }

        // One Advance moves the matched lookahead token into the consumed position.
        Advance();

        return true;
    }

    /// <summary>
    /// Checks if the next set of tokens strictly match the specified tokens, in order, without interruption. If it matches, advances
    /// the parser state
    /// </summary>
    /// <param name="ids">the sequence of tokens to check</param>
    protected bool TryConsumeTokenSequence(params ReadOnlySpan<TokenId> ids)
    {
        // Tokens are read from Offset + 1 onward. With Offset 10 and two ids, tokens 11 and 12 are
        // compared, so 12 must be below TokenCount or false is returned.
        if (Offset + ids.Length >= Lex.TokenCount)
        {
            return false;
        }

        for (var i = 0; i < ids.Length; i++)
        {
            // Every id must match in order; a mismatch returns before Advance, so nothing is
            // consumed on failure.
            if (Lex.Tokens[Offset + i + 1].Id != (short) ids[i])
            {
                return false;
            }
        }

        // Moves past the whole matched run in one call; an empty sequence reaches here and calls
        // Advance with zero.
        Advance(ids.Length);

        return true;
    }

    /// <summary>
    /// Accepts the six day, month and year orders, ignoring case under the invariant culture; any
    /// other text gives null.
    /// </summary>
    protected static DateFormatType? ParseDateFormatType(string text)
        => text.ToLowerInvariant() switch
        {
            "mdy"   => DateFormatType.Mdy,
            "dmy"   => DateFormatType.Dmy,
            "ymd"   => DateFormatType.Ymd,
            "ydm"   => DateFormatType.Ydm,
            "myd"   => DateFormatType.Myd,
            "dym"   => DateFormatType.Dym,
            _ => null
        };

    /// <summary>
    /// Checks to see if the current token matches the provided string. If it does, advances to that token and returns true.
    /// </summary>
    /// <remarks>
    /// Do NOT use this method until you verify this is a pattern you need. It can have catastrophically
    /// hard to track down issues with misinterpreted calls, which create infinite loops.
    /// </remarks>
    /// <param name="text">the text to look for</param>
    protected bool TryConsumeToken(string text)
        => LookAheadIs(text) && TryConsumeToken(Parser.TSQL.Base.TokenId.Identifier);

    #endregion
}
