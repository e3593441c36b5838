/*
 * Parses Db2 SQL by recursive descent over the tokens from the BaseLexer. Each Parse method starts
 * at the first token of its construct and moves forward with Advance and ConsumeToken. It returns
 * false as soon as a required token or sub-rule is missing, and none of these methods rewinds the
 * position. A node is created from the look-ahead token's text range, so it starts at the
 * construct's first token, and its EndOffset is set from Token.EndOffset just before a successful
 * return, which is the end of the last token consumed. The frozen name sets let callers test the
 * current token's text without allocating a string.
 */
using System;
using System.Collections.Frozen;

using Parser.Base;
using Parser.Base.Interfaces.Ast;

using Parser.Db2;
using Parser.Db2.Ast;

internal sealed partial class Db2SemanticParser : BaseSemantic
{
    /// <summary>
    /// Only forwards the lexer to BaseSemantic, so the token stream and position live in the base
    /// class.
    /// </summary>
    internal Db2SemanticParser(BaseLexer lexer) : base(lexer)
    {
    }

    /// <summary>
    /// The ordinal ignore-case comparer makes lookups case-insensitive. The alternate lookup takes
    /// a ReadOnlySpan&lt;char&gt;, so a token's text can be tested without building a string. Some
    /// ids also appear in the smaller sets below, so one word can belong to more than one set.
    /// </summary>
    private static readonly FrozenSet<string>.AlternateLookup<ReadOnlySpan<char>> KeywordLookup = FrozenSet.ToFrozenSet([
        StringResolver.GetString(-322517738), StringResolver.GetString(-322517748), StringResolver.GetString(-322517759), StringResolver.GetString(-322517708),
        StringResolver.GetString(-322517721), StringResolver.GetString(-322517673), StringResolver.GetString(-322517691), StringResolver.GetString(-322517646),
        StringResolver.GetString(-322517664), StringResolver.GetString(-322517872), StringResolver.GetString(-322517882), StringResolver.GetString(-322517828),
        StringResolver.GetString(-322517844), StringResolver.GetString(-322517797), StringResolver.GetString(-322517815), StringResolver.GetString(-322517770),
        StringResolver.GetString(-322517785), StringResolver.GetString(-322517995), StringResolver.GetString(-322518007), StringResolver.GetString(-322517956),
        StringResolver.GetString(-322517965), StringResolver.GetString(-322517977), StringResolver.GetString(-322517925), StringResolver.GetString(-322517935),
        StringResolver.GetString(-322517890), StringResolver.GetString(-322517901), StringResolver.GetString(-322506652), StringResolver.GetString(-322517916),
        StringResolver.GetString(-322517095), StringResolver.GetString(-322517116), StringResolver.GetString(-322517064), StringResolver.GetString(-322517082),
        StringResolver.GetString(-322517027), StringResolver.GetString(-322512235), StringResolver.GetString(-322517041), StringResolver.GetString(-322517002),
        StringResolver.GetString(-322517012), StringResolver.GetString(-322517021), StringResolver.GetString(-322517230), StringResolver.GetString(-322517190),
        StringResolver.GetString(-322517210), StringResolver.GetString(-322517167), StringResolver.GetString(-322517182), StringResolver.GetString(-322517136),
        StringResolver.GetString(-322517146), StringResolver.GetString(-322517347), StringResolver.GetString(-322517357), StringResolver.GetString(-322517373),
        StringResolver.GetString(-322517321), StringResolver.GetString(-322517343), StringResolver.GetString(-322517298), StringResolver.GetString(-322517250),
        StringResolver.GetString(-322517272), StringResolver.GetString(-322517485), StringResolver.GetString(-322517501), StringResolver.GetString(-322517456),
        StringResolver.GetString(-322517465), StringResolver.GetString(-322517418), StringResolver.GetString(-322517428), StringResolver.GetString(-322517378),
        StringResolver.GetString(-322517393), StringResolver.GetString(-322520677), StringResolver.GetString(-322520693), StringResolver.GetString(-322520645),
        StringResolver.GetString(-322520666), StringResolver.GetString(-322520627), StringResolver.GetString(-322520640), StringResolver.GetString(-322520587),
        StringResolver.GetString(-322520802), StringResolver.GetString(-322520812), StringResolver.GetString(-322520770), StringResolver.GetString(-322520783),
        StringResolver.GetString(-322520797), StringResolver.GetString(-322520748), StringResolver.GetString(-322520762), StringResolver.GetString(-322520710),
        StringResolver.GetString(-322520725), StringResolver.GetString(-322520932), StringResolver.GetString(-322520953), StringResolver.GetString(-322520904),
        StringResolver.GetString(-322520918), StringResolver.GetString(-322520876), StringResolver.GetString(-322520886), StringResolver.GetString(-322520836),
        StringResolver.GetString(-322520852), StringResolver.GetString(-322520864), StringResolver.GetString(-322521067), StringResolver.GetString(-322521082),
        StringResolver.GetString(-322521030), StringResolver.GetString(-322521053), StringResolver.GetString(-322521011), StringResolver.GetString(-322520961),
        StringResolver.GetString(-322520975), StringResolver.GetString(-322520992), StringResolver.GetString(-322520173), StringResolver.GetString(-322520186),
        StringResolver.GetString(-322520134), StringResolver.GetString(-322520146), StringResolver.GetString(-322520100), StringResolver.GetString(-322520110),
        StringResolver.GetString(-322520119), StringResolver.GetString(-322520075), StringResolver.GetString(-322520294), StringResolver.GetString(-322520308),
        StringResolver.GetString(-322520319), StringResolver.GetString(-322520267), StringResolver.GetString(-322520282), StringResolver.GetString(-322520228),
        StringResolver.GetString(-322520237), StringResolver.GetString(-322520250), StringResolver.GetString(-322520195), StringResolver.GetString(-322520209),
        StringResolver.GetString(-322520418), StringResolver.GetString(-322520433), StringResolver.GetString(-322520387), StringResolver.GetString(-322520406),
        StringResolver.GetString(-322520357), StringResolver.GetString(-322520378), StringResolver.GetString(-322520329), StringResolver.GetString(-322520348),
        StringResolver.GetString(-322520553), StringResolver.GetString(-322520565), StringResolver.GetString(-322520513), StringResolver.GetString(-322520526),
        StringResolver.GetString(-322520540), StringResolver.GetString(-322520483), StringResolver.GetString(-322520508), StringResolver.GetString(-322520455),
        StringResolver.GetString(-322520467), StringResolver.GetString(-322520479), StringResolver.GetString(-322519660), StringResolver.GetString(-322519672),
        StringResolver.GetString(-322519630), StringResolver.GetString(-322519640), StringResolver.GetString(-322519587), StringResolver.GetString(-322519605),
        StringResolver.GetString(-322519566), StringResolver.GetString(-322519576), StringResolver.GetString(-322519779), StringResolver.GetString(-322519801),
        StringResolver.GetString(-322519747), StringResolver.GetString(-322519759), StringResolver.GetString(-322519775), StringResolver.GetString(-322519734),
        StringResolver.GetString(-322519687), StringResolver.GetString(-322519699), StringResolver.GetString(-322519711), StringResolver.GetString(-322519920),
        StringResolver.GetString(-322519935), StringResolver.GetString(-322519892), StringResolver.GetString(-322519844), StringResolver.GetString(-322519860),
        StringResolver.GetString(-322519819), StringResolver.GetString(-322519829), StringResolver.GetString(-322520036), StringResolver.GetString(-322520050),
        StringResolver.GetString(-322520063), StringResolver.GetString(-322520009), StringResolver.GetString(-322520030), StringResolver.GetString(-322519980),
        StringResolver.GetString(-322519996), StringResolver.GetString(-322519949), StringResolver.GetString(-322519139), StringResolver.GetString(-322519161),
        StringResolver.GetString(-322519114), StringResolver.GetString(-322519125), StringResolver.GetString(-322519135), StringResolver.GetString(-322519083),
        StringResolver.GetString(-322519100), StringResolver.GetString(-322519050), StringResolver.GetString(-322519068), StringResolver.GetString(-322519280),
        StringResolver.GetString(-322519294), StringResolver.GetString(-322519248), StringResolver.GetString(-322519257), StringResolver.GetString(-322519208),
        StringResolver.GetString(-322519221), StringResolver.GetString(-322519170), StringResolver.GetString(-322519184), StringResolver.GetString(-322519393),
        StringResolver.GetString(-322519416), StringResolver.GetString(-322519369), StringResolver.GetString(-322519387), StringResolver.GetString(-322519350),
        StringResolver.GetString(-322519305), StringResolver.GetString(-322519325), StringResolver.GetString(-322519532), StringResolver.GetString(-322519546),
        StringResolver.GetString(-322519494), StringResolver.GetString(-322519516), StringResolver.GetString(-322519464), StringResolver.GetString(-322519473),
        StringResolver.GetString(-322519485), StringResolver.GetString(-322519446), StringResolver.GetString(-322522731), StringResolver.GetString(-322522748),
        StringResolver.GetString(-322522695), StringResolver.GetString(-322522717), StringResolver.GetString(-322522666), StringResolver.GetString(-322522676),
        StringResolver.GetString(-322522685), StringResolver.GetString(-322522638), StringResolver.GetString(-322522652), StringResolver.GetString(-322522856),
        StringResolver.GetString(-322522865), StringResolver.GetString(-322522819), StringResolver.GetString(-322522834), StringResolver.GetString(-322522846),
        StringResolver.GetString(-322522796), StringResolver.GetString(-322522807), StringResolver.GetString(-322522760), StringResolver.GetString(-322522771),
        StringResolver.GetString(-322522977), StringResolver.GetString(-322522993), StringResolver.GetString(-322523003), StringResolver.GetString(-322522958),
        StringResolver.GetString(-322522975), StringResolver.GetString(-322522921), StringResolver.GetString(-322522934), StringResolver.GetString(-322522885),
        StringResolver.GetString(-322522906), StringResolver.GetString(-322523114), StringResolver.GetString(-322523130), StringResolver.GetString(-322523075),
        StringResolver.GetString(-322523100), StringResolver.GetString(-322523056), StringResolver.GetString(-322523072), StringResolver.GetString(-322523028),
        StringResolver.GetString(-322522209), StringResolver.GetString(-322522223), StringResolver.GetString(-322522237), StringResolver.GetString(-322522187),
        StringResolver.GetString(-322522202), StringResolver.GetString(-322522151), StringResolver.GetString(-322522168), StringResolver.GetString(-322522120),
        StringResolver.GetString(-322522139), StringResolver.GetString(-322522352), StringResolver.GetString(-322522309), StringResolver.GetString(-322522328),
        StringResolver.GetString(-322522280), StringResolver.GetString(-322522295), StringResolver.GetString(-322522244), StringResolver.GetString(-322522266),
        StringResolver.GetString(-322522470), StringResolver.GetString(-322522483), StringResolver.GetString(-322522433), StringResolver.GetString(-322522449),
        StringResolver.GetString(-322522403), StringResolver.GetString(-322522415), StringResolver.GetString(-322522430), StringResolver.GetString(-322506442),
        StringResolver.GetString(-322522378), StringResolver.GetString(-322522394), StringResolver.GetString(-322522605), StringResolver.GetString(-322522619),
        StringResolver.GetString(-322522574), StringResolver.GetString(-322522530), StringResolver.GetString(-322522543), StringResolver.GetString(-322522507),
        StringResolver.GetString(-322521704), StringResolver.GetString(-322521681), StringResolver.GetString(-322521634), StringResolver.GetString(-322521643),
        StringResolver.GetString(-322521663), StringResolver.GetString(-322521620), StringResolver.GetString(-322521631), StringResolver.GetString(-322521843),
        StringResolver.GetString(-322521798), StringResolver.GetString(-322521814), StringResolver.GetString(-322521768), StringResolver.GetString(-322521783),
        StringResolver.GetString(-322521735), StringResolver.GetString(-322521752), StringResolver.GetString(-322521957), StringResolver.GetString(-322521969),
        StringResolver.GetString(-322521922), StringResolver.GetString(-322521933), StringResolver.GetString(-322521890), StringResolver.GetString(-322521903),
        StringResolver.GetString(-322521917), StringResolver.GetString(-322521871), StringResolver.GetString(-322522086), StringResolver.GetString(-322522103),
        StringResolver.GetString(-322522052), StringResolver.GetString(-322522072)], StringComparer.OrdinalIgnoreCase).GetAlternateLookup<ReadOnlySpan<char>>();

    /// <summary>
    /// Built the same way as KeywordLookup: case-insensitive, with span lookup. It shares several
    /// ids with KeywordLookup and CommonWordNames.
    /// </summary>
    private static readonly FrozenSet<string>.AlternateLookup<ReadOnlySpan<char>> ReservedNames = FrozenSet.ToFrozenSet([
        StringResolver.GetString(-322517456), StringResolver.GetString(-322522026), StringResolver.GetString(-322522037), StringResolver.GetString(-322521988),
        StringResolver.GetString(-322521997), StringResolver.GetString(-322522012), StringResolver.GetString(-322523130), StringResolver.GetString(-322523056),
        StringResolver.GetString(-322523028), StringResolver.GetString(-322521191)], StringComparer.OrdinalIgnoreCase).GetAlternateLookup<ReadOnlySpan<char>>();

    /// <summary>
    /// A three-entry set with the same comparer and span lookup. One of its ids also appears in
    /// ReservedNames.
    /// </summary>
    private static readonly FrozenSet<string>.AlternateLookup<ReadOnlySpan<char>> ClauseStartNames = FrozenSet.ToFrozenSet([
        StringResolver.GetString(-322521204), StringResolver.GetString(-322521157), StringResolver.GetString(-322521191)], StringComparer.OrdinalIgnoreCase).GetAlternateLookup<ReadOnlySpan<char>>();

    /// <summary>
    /// Uses the same comparer and span lookup as the other sets. Many of its ids also appear in
    /// KeywordLookup.
    /// </summary>
    private static readonly FrozenSet<string>.AlternateLookup<ReadOnlySpan<char>> CommonWordNames = FrozenSet.ToFrozenSet([
        StringResolver.GetString(-322517890), StringResolver.GetString(-322517901), StringResolver.GetString(-322506652), StringResolver.GetString(-322521175),
        StringResolver.GetString(-322512235), StringResolver.GetString(-322521125), StringResolver.GetString(-322517456), StringResolver.GetString(-322520802),
        StringResolver.GetString(-322520783), StringResolver.GetString(-322520953), StringResolver.GetString(-322520852), StringResolver.GetString(-322520961),
        StringResolver.GetString(-322520282), StringResolver.GetString(-322520195), StringResolver.GetString(-322521141), StringResolver.GetString(-322519687),
        StringResolver.GetString(-322520036), StringResolver.GetString(-322519221), StringResolver.GetString(-322522685), StringResolver.GetString(-322523130),
        StringResolver.GetString(-322523056), StringResolver.GetString(-322522605)], StringComparer.OrdinalIgnoreCase).GetAlternateLookup<ReadOnlySpan<char>>();

    /// <summary>
    /// Exactly one entry is true and all the others are false. The field is neither readonly nor
    /// frozen, so any code in the assembly can replace or change entries. An index past the last
    /// entry throws IndexOutOfRangeException.
    /// </summary>
    internal static bool[] TokenFlags = [
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, true, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false];

    public override bool MatchStatement(out IStatement statement)
    {
        // Adapts the Db2 Statement result to the IStatement interface the base class declares. The
        // out value is assigned even when matching fails, so callers must check the return value
        // first.
        bool matched = ParseStatement(out Statement parsed);
        statement = parsed;
        return matched;
    }

    public override bool MatchExpression(out IExpression expression)
    {
        // Expressions enter at the OR level, the loosest precedence parsed here, so a full boolean
        // condition is accepted.
        bool matched = ParseOrExpression(out Expression parsed);
        expression = parsed;
        return matched;
    }

    private bool MatchKeyword(string keyword)
    {
        // The text comparison runs first and short-circuits, so a different word leaves the
        // position untouched. The word is consumed only through ConsumeToken with the identifier
        // id, so the keyword must arrive as an identifier token to match.
        return MemoryExtensions.Equals(LookAheadSpan, keyword.AsSpan(), StringComparison.OrdinalIgnoreCase) && ConsumeToken(TokenId.Identifier);
    }

    private bool ParseInClause(out MatchReplaceNode result)
    {
        result = new MatchReplaceNode(LookAheadToken.TextRange);

        // The leading name is optional and is attempted only when the bit table marks the
        // look-ahead token id as a possible name start.
        if (NameStartTokenBits[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseName(out IdentifierExpression source))
                return false;
            result.Source = source;
        }

        // The boundary spec is the only required part. The IN, INDEX IN and LONG IN suffixes below
        // are checked once each, in this fixed order. A suffix written out of this order is not
        // consumed and is left for the caller.
        if (!ParseBoundarySpec(out PairNode6 target))
            return false;
        result.Target = target;

        if (CurrentTokenId() == TokenId.In)
        {
            // A plain IN followed by a name fills Match.
            Advance();
            if (!ParseName(out IdentifierExpression match))
                return false;
            result.Match = match;
        }

        if (CurrentTokenId() == TokenId.Index)
        {
            Advance();
            // INDEX must be followed by IN before the name. If IN is missing after INDEX has
            // already been consumed, the method fails.
            if (!ConsumeToken(TokenId.In))
                return false;
            if (!ParseName(out IdentifierExpression replacement))
                return false;
            result.Replacement = replacement;
        }

        if (CurrentTokenId() == TokenId.Long)
        {
            Advance();
            // LONG likewise requires IN before its name, which is stored as Fallback.
            if (!ConsumeToken(TokenId.In))
                return false;
            if (!ParseName(out IdentifierExpression fallback))
                return false;
            result.Fallback = fallback;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseAliasStatement(out AliasNode alias)
    {
        alias = new AliasNode(LookAheadToken.TextRange);

        // A leading PUBLIC is consumed and recorded through SetHidden(true). Without it the hidden
        // flag keeps the node's default.
        if (CurrentTokenId() == TokenId.Public)
        {
            Advance();
            alias.SetHidden(true);
        }

        // The ALIAS keyword is mandatory, even when PUBLIC came first.
        if (!ConsumeToken(TokenId.Alias))
            return false;

        if (!ParseName(out IdentifierExpression target))
            return false;
        alias.Target = target;

        // The FOR clause is optional, and without it the alias-for type keeps its default. Once
        // FOR is consumed, it must be followed by MODULE, SEQUENCE or TABLE, or the method fails.
        if (CurrentTokenId() == TokenId.For)
        {
            Advance();
            switch (CurrentTokenId())
            {
                case TokenId.Module:
                    Advance();
                    alias.SetAliasForType(AliasForType.Module);
                    break;
                case TokenId.Sequence:
                    Advance();
                    alias.SetAliasForType(AliasForType.Sequence);
                    break;
                case TokenId.Table:
                    Advance();
                    alias.SetAliasForType(AliasForType.Table);
                    break;
                default:
                    return false;
            }
        }

        alias.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateTableStatement(out Statement statement)
    {
        // Null stays in the out value on failure, so callers get no partial node from this path.
        statement = null;
        // Skips one token here, and ParseTableDefinition skips one more, so two leading tokens are
        // passed before the table name is read.
        Advance();
        if (!ParseTableDefinition(out AlterTableStatement2 table))
            return false;
        statement = table;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseTableDefinition(out AlterTableStatement2 statement)
    {
        statement = new AlterTableStatement2(LookAheadToken.TextRange);
        // Skips the token the node's range started on; the qualified table name must come next.
        Advance();

        if (!ParseQualifiedName(out QualifiedName2 tableName))
            return false;
        statement.TableName = tableName;

        // At least one item is required, so a table name with nothing after it fails.
        if (!ParseAlterTableItem(out AlterTableItemNode firstItem))
            return false;
        statement.Items.Add(firstItem);

        // Because && binds tighter than ||, items keep coming while not at end and either the
        // look-ahead is neither ALTER nor GO, or it is ALTER followed by COLUMN, CHECK or FOREIGN.
        // For example, ALTER COLUMN continues this statement, while ALTER TABLE or GO ends it and
        // is left for the caller.
        while (!IsAtEnd && (!LookAheadIn([TokenId.Alter, TokenId.Go]) || LookAheadIs2(TokenId.Alter) && NextTokenIn([TokenId.Column, TokenId.Check, TokenId.Foreign])))
        {
            if (!ParseAlterTableItem(out AlterTableItemNode item))
                return false;
            statement.Items.Add(item);
        }

        statement.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseQualifiedName(out QualifiedName2 name)
    {
        name = new QualifiedName2(LookAheadToken.TextRange);
        IdentifierExpression first = null;
        IdentifierExpression second = null;
        IdentifierExpression third = null;
        IdentifierExpression fourth = null;

        if (IsAtEnd)
            return false;
        // Each part must pass IsNonReservedWord before IdentifierExpression.ParseNext consumes it.
        if (!IsNonReservedWord())
            return false;
        first = IdentifierExpression.ParseNext(this);

        // Parts after the first are optional. After a DOT, a second part is required.
        if (CurrentTokenId() == TokenId.Dot)
        {
            Advance();
            if (!IsNonReservedWord())
                return false;
            second = IdentifierExpression.ParseNext(this);

            // A third part is read only if the second is not a named keyword and IsLiteralToken
            // holds for the current token, which is consumed as the separator.
            if (!second.IsNamedKeyword() && IsLiteralToken())
            {
                Advance();
                if (!IsNonReservedWord())
                    return false;
                third = IdentifierExpression.ParseNext(this);
            }

            // A fourth part follows the same test, and it is blocked when either the second or
            // third part is a named keyword. If no third part was read, the position has not
            // moved, so IsLiteralToken is still false and no fourth part is read. A fourth part
            // therefore never exists without a third.
            if (!second.IsNamedKeyword())
            {
                if (third == null || !third.IsNamedKeyword())
                {
                    if (IsLiteralToken())
                    {
                        Advance();
                        if (!IsNonReservedWord())
                            return false;
                        fourth = IdentifierExpression.ParseNext(this);
                    }
                }
            }
        }

        IdentifierExpression server = null;
        IdentifierExpression database = null;
        IdentifierExpression schema = null;
        IdentifierExpression objectName;
        // Parts fill from the right. For example, a.b gives schema a and object b; a.b.c gives
        // database a, schema b, object c; and four parts give server, database, schema and object.
        if (second == null && third == null && fourth == null)
        {
            objectName = first;
        }
        else if (third == null && fourth == null)
        {
            schema = first;
            objectName = second;
        }
        else if (third != null && fourth != null)
        {
            server = first;
            database = second;
            schema = third;
            objectName = fourth;
        }
        else
        {
            database = first;
            schema = second;
            objectName = third;
        }

        // A name is rejected when its server or database part starts with either of two resolved
        // prefixes. The schema and object parts are never checked.
        if (server != null && (server.Name.StartsWith(StringResolver.GetString(-322505900)) || server.Name.StartsWith(StringResolver.GetString(-322521094)))
            || database != null && (database.Name.StartsWith(StringResolver.GetString(-322505900)) || database.Name.StartsWith(StringResolver.GetString(-322521094))))
            return false;

        name.Server = server;
        name.Database = database;
        name.Schema = schema;
        name.Object = objectName;
        name.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseInValueList(out InPredicate3 predicate)
    {
        predicate = new InPredicate3(LookAheadToken.TextRange);
        // Skips the leading token and requires an opening parenthesis right after it.
        Advance();

        if (!ConsumeToken(TokenId.OpenParen))
            return false;

        // A SELECT inside the parentheses is parsed as a single query specification and wrapped in
        // a FullSelectNode, with the pattern type marked as Query.
        if (CurrentTokenId() == TokenId.Select)
        {
            if (!ParseQuerySpecification(out SelectBlockNode query))
                return false;
            FullSelectNode fullSelect = new FullSelectNode(query.TextRange);
            fullSelect.QueryBlock = query;
            predicate.Pattern = fullSelect;
            predicate.SetPatternType(InPatternType.Query);
        }
        else if (FirstTokenBitsD[(int)LookAheadToken.Id] != 0 || LookAheadSequence([TokenId.Exists, TokenId.OpenParen]) || IsNonReservedWord() || IsTypeStart())
        {
            // Values are parsed at the additive level, not the OR level, so each list item stops
            // at comparison or logical operators. At least one value is required in this branch.
            if (!ParseAdditiveExpression(out Expression firstValue))
                return false;
            predicate.Values.Add(firstValue);
            predicate.SetPatternType(InPatternType.ExpressionList);

            while (CurrentTokenId() == TokenId.Comma)
            {
                Advance();
                if (!ParseAdditiveExpression(out Expression value))
                    return false;
                predicate.Values.Add(value);
            }
        }
        else
        {
            return false;
        }

        // Both the query form and the list form must end with a closing parenthesis.
        if (!ConsumeToken(TokenId.CloseParen))
            return false;

        predicate.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseIdentifier(out IdentifierExpression identifier)
    {
        identifier = new IdentifierExpression(LookAheadToken.TextRange);
        // Reads whatever identifier is at the position. This method never returns false.
        identifier = IdentifierExpression.ParseNext(this);
        identifier.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseColumnConstraint(out FilteredSourceNode node)
    {
        node = new FilteredSourceNode(LookAheadToken.TextRange);

        // Expects a name followed by a data type. Both are required, and they become Target and
        // Source.
        if (!ParseName(out IdentifierExpression target))
            return false;
        node.Target = target;

        if (!ParseDataType(out DataTypeNode source))
            return false;
        node.Source = source;

        // The LOB storage option is optional and is tried only when the bit table marks the
        // look-ahead token id as its start.
        if (LobOptionStartTokenBits[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseLobCompactOption(out LobStorageOptionsNode filter))
                return false;
            node.Filter = filter;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseBetweenPredicate(out BetweenExpression2 between)
    {
        between = new BetweenExpression2(LookAheadToken.TextRange);
        // The start offset is captured before any token is consumed, so the result's range runs
        // from the tested expression through the upper bound.
        int start = LookAheadToken.StartOffset;
        bool negated = false;

        // All three operands are parsed at the additive level, so AND is never swallowed as a
        // logical operator. In x BETWEEN 1 AND 5, the first bound stops at AND, which is then
        // consumed as the separator.
        if (!ParseAdditiveExpression(out Expression expression))
            return false;

        // An optional NOT between the operand and BETWEEN sets the negated flag, which applies to
        // the whole predicate.
        if (CurrentTokenId() == TokenId.Not)
        {
            Advance();
            negated = true;
        }

        if (!ConsumeToken(TokenId.Between))
            return false;
        if (!ParseAdditiveExpression(out Expression left))
            return false;
        if (!ConsumeToken(TokenId.And))
            return false;
        if (!ParseAdditiveExpression(out Expression right))
            return false;

        // A new node replaces the one created at entry. On any earlier failure, the caller
        // receives the initial, empty node.
        BetweenExpression2 result = new BetweenExpression2(RangeFrom(start)) { Expression4 = expression, LeftExpression = left, RightExpression = right };
        result.SetIsNegated(negated);
        between = result;
        between.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseBoundarySpec(out PairNode6 spec)
    {
        spec = new PairNode6(LookAheadToken.TextRange);

        // A STARTING range is optional and is stored as Right. The range clause that follows is
        // required and is stored as Left.
        if (CurrentTokenId() == TokenId.Starting)
        {
            if (!ParseRangeSpec(out FlaggedListNode3 range))
                return false;
            spec.Right = range;
        }

        if (!ParseRangeClause(out OptionsNode options))
            return false;
        spec.Left = options;

        spec.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseBoundaryValueSpec(out BoundarySpecItemNode item)
    {
        item = new BoundarySpecItemNode(LookAheadToken.TextRange);

        // MAXVALUE and MINVALUE become item types with no expression. Anything else must start an
        // expression, which is parsed at the OR level and marked as a constant expression.
        switch (CurrentTokenId())
        {
            case TokenId.Maxvalue:
                Advance();
                item.SetItemType(BoundarySpecItemType.MaxValue);
                break;
            case TokenId.Minvalue:
                Advance();
                item.SetItemType(BoundarySpecItemType.MinValue);
                break;
            default:
                if (FirstTokenBitsC[(int)LookAheadToken.Id] != 0 || LookAheadSequence([TokenId.Exists, TokenId.OpenParen]) || IsNonReservedWord() || IsTypeStart())
                {
                    if (!ParseOrExpression(out Expression expression))
                        return false;
                    item.Expression = expression;
                    item.SetItemType(BoundarySpecItemType.ConstantExpression);
                }
                else
                {
                    return false;
                }
                break;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseSpecifiedNameList(out ProcedureCallStatement call)
    {
        call = new ProcedureCallStatement(LookAheadToken.TextRange);
        // Skips the leading token, then reads the procedure name as a one- to four-part qualified
        // name.
        Advance();

        if (!ParseQualifiedName(out QualifiedName2 procedureName))
            return false;
        call.ProcedureName = procedureName;

        // The argument list is optional. Once the opening parenthesis is consumed, the arguments
        // inside are also optional, so empty parentheses are accepted. The closing parenthesis is
        // always required.
        if (LookAheadIs2(TokenId.OpenParen))
        {
            Advance();
            if (FirstTokenBitsC[(int)LookAheadToken.Id] != 0 || LookAheadSequence([TokenId.Exists, TokenId.OpenParen]) || IsNonReservedWord() || IsTypeStart())
            {
                // Each argument is a full OR-level expression. Commas separate them, and a
                // trailing comma fails because another expression is then required.
                if (!ParseOrExpression(out Expression firstArgument))
                    return false;
                call.Arguments.Add(firstArgument);

                while (CurrentTokenId() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseOrExpression(out Expression argument))
                        return false;
                    call.Arguments.Add(argument);
                }
            }

            if (!ConsumeToken(TokenId.CloseParen))
                return false;
        }

        call.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCaseExpression(out ExpressionBase result)
    {
        result = null;
        // The start is taken before the CASE token is consumed, so either node's range begins at
        // CASE.
        int start = LookAheadToken.StartOffset;
        Advance();

        // WHEN right after CASE selects the searched form. Otherwise an expression must follow as
        // the selector of the simple form.
        if (CurrentTokenId() == TokenId.When)
        {
            Advance();
            SearchedCaseNode searched = new SearchedCaseNode(RangeFrom(start));
            result = searched;

            if (!ParseOrExpression(out Expression firstCondition))
                return false;
            // Conditions and Results grow in step, so index i pairs each WHEN with its THEN. For
            // example, CASE WHEN a THEN 1 WHEN b THEN 2 ELSE 3 END gives Conditions [a, b],
            // Results [1, 2] and ElseResult 3.
            searched.Conditions.Add(firstCondition);
            if (!ConsumeToken(TokenId.Then))
                return false;
            if (!ParseOrExpression(out Expression firstResult))
                return false;
            searched.Results.Add(firstResult);

            while (CurrentTokenId() == TokenId.When)
            {
                Advance();
                if (!ParseOrExpression(out Expression condition))
                    return false;
                searched.Conditions.Add(condition);
                if (!ConsumeToken(TokenId.Then))
                    return false;
                if (!ParseOrExpression(out Expression value))
                    return false;
                searched.Results.Add(value);
            }

            if (CurrentTokenId() == TokenId.Else)
            {
                Advance();
                if (!ParseOrExpression(out Expression elseResult))
                    return false;
                searched.ElseResult = elseResult;
            }

            // END is required. Without ELSE, ElseResult keeps its default.
            if (!ConsumeToken(TokenId.End))
                return false;
        }
        else if (FirstTokenBitsC[(int)LookAheadToken.Id] != 0 || LookAheadSequence([TokenId.Exists, TokenId.OpenParen]) || IsNonReservedWord() || IsTypeStart())
        {
            if (!ParseOrExpression(out Expression selector))
                return false;
            // The node is built only after the selector parses, so a failed selector leaves the
            // result null.
            DbSimpleCaseExpression simple = new DbSimpleCaseExpression(RangeFrom(start));
            simple.Selector = selector;
            result = simple;

            // The simple form needs at least one WHEN ... THEN pair. Its conditions are compared
            // values rather than boolean tests, but they are parsed the same way.
            if (!ConsumeToken(TokenId.When))
                return false;
            if (!ParseOrExpression(out Expression firstCondition))
                return false;
            simple.Conditions.Add(firstCondition);
            if (!ConsumeToken(TokenId.Then))
                return false;
            if (!ParseOrExpression(out Expression firstResult))
                return false;
            simple.Results.Add(firstResult);

            while (CurrentTokenId() == TokenId.When)
            {
                Advance();
                if (!ParseOrExpression(out Expression condition))
                    return false;
                simple.Conditions.Add(condition);
                if (!ConsumeToken(TokenId.Then))
                    return false;
                if (!ParseOrExpression(out Expression value))
                    return false;
                simple.Results.Add(value);
            }

            if (CurrentTokenId() == TokenId.Else)
            {
                Advance();
                if (!ParseOrExpression(out Expression elseResult))
                    return false;
                simple.ElseResult = elseResult;
            }

            if (!ConsumeToken(TokenId.End))
                return false;
        }
        else
        {
            // Neither WHEN nor an expression start followed CASE. The CASE token has already been
            // consumed and the result stays null.
            return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseWhenClause(out ConditionalBlockStatement block)
    {
        block = new ConditionalBlockStatement(LookAheadToken.TextRange);
        // Skips the leading token, then reads one OR-level condition, which must be followed by
        // THEN.
        Advance();

        if (!ParseOrExpression(out Expression condition))
            return false;
        block.Condition = condition;

        if (!ConsumeToken(TokenId.Then))
            return false;

        // Statements are collected until WHEN, ELSE or END appears, and none of these is consumed
        // here. The caller must consume the closing token, and a block with no statements is
        // accepted.
        while (!LookAheadIn([TokenId.When, TokenId.Else, TokenId.End]))
        {
            if (!ParseStatement(out Statement statement))
                return false;
            block.Statements.Add(statement);
        }

        block.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCcsidClause(out CcsidNode ccsid)
    {
        ccsid = new CcsidNode(LookAheadToken.TextRange);
        // Skips the leading token. The next token must be ASCII or UNICODE, and any other token
        // fails after that first token has been consumed.
        Advance();

        switch (CurrentTokenId())
        {
            case TokenId.Ascii:
                Advance();
                ccsid.SetCcsidType(CcsidType.Ascii);
                break;
            case TokenId.Unicode:
                Advance();
                ccsid.SetCcsidType(CcsidType.Unicode);
                break;
            default:
                return false;
        }

        ccsid.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCheckConstraint(out CheckConstraint2 constraint)
    {
        constraint = new CheckConstraint2(LookAheadToken.TextRange);
        // Skips the leading token, then reads one or more comma-separated OR-level expressions,
        // which must end with a closing parenthesis.
        Advance();

        if (!ParseOrExpression(out Expression firstValue))
            return false;
        constraint.Values.Add(firstValue);

        while (CurrentTokenId() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrExpression(out Expression value))
                return false;
            constraint.Values.Add(value);
        }

        if (!ConsumeToken(TokenId.CloseParen))
            return false;

        // DETERMINED BY is optional. When it is present, it marks the constraint as a functional
        // dependency and requires a parenthesized, non-empty, comma-separated column list. Without
        // it, the condition type keeps its default.
        if (CurrentTokenId() == TokenId.Determined)
        {
            Advance();
            if (!ConsumeToken(TokenId.By))
                return false;
            constraint.SetConditionType(CheckConditionType.FunctionalDependency);

            if (!ConsumeToken(TokenId.OpenParen))
                return false;
            if (!ParseOrExpression(out Expression firstColumn))
                return false;
            constraint.Columns.Add(firstColumn);

            while (CurrentTokenId() == TokenId.Comma)
            {
                Advance();
                if (!ParseOrExpression(out Expression column))
                    return false;
                constraint.Columns.Add(column);
            }

            if (!ConsumeToken(TokenId.CloseParen))
                return false;
        }

        constraint.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseDropTarget(out CloseCursorStatement statement)
    {
        statement = new CloseCursorStatement(LookAheadToken.TextRange);
        // Skips the leading token and stores the qualified name that follows as the cursor name.
        // Nothing is read after the name.
        Advance();

        if (!ParseQualifiedName(out QualifiedName2 cursorName))
            return false;
        statement.CursorNameNode = cursorName;

        statement.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseRelationTarget(out OptionalPairNode node)
    {
        node = new OptionalPairNode(LookAheadToken.TextRange);
        Advance();

        if (!ParseQualifiedName(out QualifiedName2 primary))
            return false;
        node.Primary = primary;

        // WITH must be followed by ORDINALITY, which sets the optional flag. A WITH followed by
        // anything else fails after WITH has been consumed.
        if (CurrentTokenId() == TokenId.With)
        {
            Advance();
            if (!ConsumeToken(TokenId.Ordinality))
                return false;
            node.SetOptional(true);
        }

        // An alias is tried only when AS or a non-reserved word follows, so a reserved word after
        // the name ends the target without an alias.
        if (CurrentTokenId() == TokenId.As || IsNonReservedWord())
        {
            if (!ParseAliasWithColumns(out ArgumentListNode2 secondary))
                return false;
            node.Secondary = secondary;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }
}
