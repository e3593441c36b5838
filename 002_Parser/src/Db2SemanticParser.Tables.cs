/*
 * Token-set tables of Db2SemanticParser that the grammar routines index by token id: a nonzero
 * entry means the lookahead can start the construct the caller is about to parse. Each set is
 * written from its caller and the rule it guards (the keywords that rule's switch takes, or the
 * forms its comments name). Every table has an entry for each TokenId value, so any token the
 * lexer produces can index it. The Db2 keyword words themselves are hidden, so until the
 * lexer can spell them only the punctuation and identifier entries are met.
 */
using System;
using Parser.Base;
using Parser.Db2;

internal sealed partial class Db2SemanticParser : BaseSemantic
{
    /// <summary>
    /// The table length is the last keyword id plus one, so every id up to KeywordEnd can index a
    /// table directly. An id above KeywordEnd would throw IndexOutOfRangeException, both here while
    /// a table is built and in any caller that indexes one.
    /// </summary>
    private const int TokenTableSize = (int)TokenId.KeywordEnd + 1;

    /// <summary>
    /// Builds a lookup of TokenTableSize bytes in which the listed ids read 1 and all others 0. A
    /// caller then tests a lookahead with a single array read instead of a switch or a search.
    /// </summary>
    private static byte[] TokenTable(TokenId[] ids, bool nonReservedKeywords = false)
    {
        // A new byte array starts all zero, so only ids that are named or fall in the non-reserved
        // range are marked. Each call returns its own array; two tables never share storage unless
        // a span property below points at the same field.
        var table = new byte[TokenTableSize];
        // Listing an id twice just writes 1 again, so duplicates and overlaps with the
        // non-reserved range do no harm.
        foreach (var id in ids)
            table[(int)id] = 1;
        if (nonReservedKeywords)
        {
            // Both bounds are excluded, so the start and end markers themselves stay 0. For
            // example, if NonReservedKeywordStart were 100 and NonReservedKeywordEnd 104, ids 101,
            // 102 and 103 would be set.
            for (var id = (int)TokenId.NonReservedKeywordStart + 1; id < (int)TokenId.NonReservedKeywordEnd; id++)
                table[id] = 1;
        }
        return table;
    }

    /// <summary>
    /// Identifier starts include the non-reserved keyword range, so such a keyword can still be
    /// used as a name. Colon is also accepted here.
    /// </summary>
    private static readonly byte[] theIdentifierTokens =
        TokenTable([TokenId.Identifier, TokenId.QuotedIdentifier, TokenId.Colon], nonReservedKeywords: true);

    /// <summary>
    /// The same set as the identifier table plus Multiplication, so an asterisk is accepted where a
    /// name part may stand.
    /// </summary>
    private static readonly byte[] theNamePartTokens =
        TokenTable([TokenId.Identifier, TokenId.QuotedIdentifier, TokenId.Colon, TokenId.Multiplication], nonReservedKeywords: true);

    /// <summary>
    /// Kept as an id list rather than a table because two tables are built from it. Static fields
    /// initialize in textual order, so this field and DataTypeKeywords must stay above the tables
    /// that spread them. Moved below, they would still be null when those tables are built, and
    /// type initialization would fail.
    /// </summary>
    private static readonly TokenId[] StatementStartKeywords =
    [
        TokenId.Alter, TokenId.Begin, TokenId.Call, TokenId.Case, TokenId.Close, TokenId.Comment, TokenId.Commit,
        TokenId.Connect, TokenId.Create, TokenId.Declare, TokenId.Delete, TokenId.Describe, TokenId.Disconnect,
        TokenId.Drop, TokenId.Execute, TokenId.Fetch, TokenId.For, TokenId.Get, TokenId.Go, TokenId.Goto,
        TokenId.Grant, TokenId.If, TokenId.Insert, TokenId.Iterate, TokenId.Leave, TokenId.Lock, TokenId.Loop,
        TokenId.Merge, TokenId.Open, TokenId.Prepare, TokenId.Release, TokenId.Rename, TokenId.Repeat,
        TokenId.Resignal, TokenId.Return, TokenId.Revoke, TokenId.Rollback, TokenId.Savepoint, TokenId.Set,
        TokenId.Signal, TokenId.Terminate, TokenId.Transfer, TokenId.Truncate, TokenId.Update, TokenId.While,
        TokenId.With, TokenId.Select, TokenId.Values, TokenId.OpenParen,
    ];

    /// <summary>
    /// OpenParen is in the list, so a statement may begin with a parenthesised query.
    /// </summary>
    private static readonly byte[] theStatementStartTokens = TokenTable(StatementStartKeywords);

    private static readonly TokenId[] DataTypeKeywords =
    [
        TokenId.Smallint, TokenId.Integer, TokenId.Int, TokenId.Bigint, TokenId.Real, TokenId.Boolean,
        TokenId.Date, TokenId.Xml, TokenId.Double, TokenId.Float, TokenId.Dec, TokenId.Decimal, TokenId.Numeric,
        TokenId.Time, TokenId.Timestamp, TokenId.Char, TokenId.Character, TokenId.Varchar, TokenId.Long,
        TokenId.Graphic, TokenId.Vargraphic, TokenId.Binary, TokenId.Varbinary, TokenId.Blob, TokenId.Clob,
        TokenId.Dbclob,
    ];

    /// <summary>
    /// Data types may start with a built-in type keyword or a plain or quoted identifier.
    /// Non-reserved keywords are not added here, unlike in the name tables.
    /// </summary>
    private static readonly byte[] theDataTypeStartTokens =
        TokenTable([.. DataTypeKeywords, TokenId.Identifier, TokenId.QuotedIdentifier]);

    /// <summary>
    /// A parameter may open with its mode keyword or go straight to its name, which may be a
    /// non-reserved keyword.
    /// </summary>
    private static readonly byte[] theParameterStartTokens = TokenTable(
        [TokenId.In, TokenId.Out, TokenId.Inout, TokenId.Identifier, TokenId.QuotedIdentifier], nonReservedKeywords: true);

    /// <summary>
    /// Not is included, so a characteristic written with a leading NOT is recognised by its first
    /// token.
    /// </summary>
    private static readonly byte[] theRoutineCharacteristicStartTokens = TokenTable(
    [
        TokenId.Language, TokenId.Specific, TokenId.Deterministic, TokenId.Not, TokenId.Parameter,
        TokenId.External, TokenId.No, TokenId.Reads, TokenId.Modifies, TokenId.Contains, TokenId.Called,
        TokenId.Returns, TokenId.Dynamic, TokenId.Fenced, TokenId.Inherit, TokenId.Threadsafe, TokenId.Result,
    ]);

    /// <summary>
    /// Each duration unit is listed in both singular and plural form, so either spelling matches.
    /// </summary>
    private static readonly byte[] theDurationUnitTokens = TokenTable(
    [
        TokenId.Year, TokenId.Years, TokenId.Month, TokenId.Months, TokenId.Day, TokenId.Days, TokenId.Hour,
        TokenId.Hours, TokenId.Minute, TokenId.Minutes, TokenId.Second, TokenId.Seconds, TokenId.Microsecond,
        TokenId.Microseconds,
    ]);

    /// <summary>
    /// This array also backs ConstraintOptionTokenBits below, so a change here changes both uses.
    /// </summary>
    private static readonly byte[] theAlterationItemStartTokens = TokenTable(
        [TokenId.Not, TokenId.Enforced, TokenId.Trusted, TokenId.Enable, TokenId.Disable]);

    /// <summary>
    /// Comma is included, so a member list can continue from a separator as well as from a keyword.
    /// </summary>
    private static readonly byte[] theTypeMemberStartTokens = TokenTable(
        [TokenId.Method, TokenId.Overriding, TokenId.Comma, TokenId.Specific, TokenId.Static]);

    /// <summary>
    /// This set is the storage-clause set below plus Cycle and No.
    /// </summary>
    private static readonly byte[] theTableSpaceStartTokens = TokenTable([TokenId.In, TokenId.Index, TokenId.Long, TokenId.Cycle, TokenId.No]);

    private static readonly byte[] theStorageClauseStartTokens = TokenTable([TokenId.In, TokenId.Index, TokenId.Long]);

    /// <summary>
    /// Holds the same entries as theNameStartTokens but in a separate array, so the two can be
    /// changed apart.
    /// </summary>
    private static readonly byte[] theTableNameStartTokens =
        TokenTable([TokenId.Identifier, TokenId.QuotedIdentifier], nonReservedKeywords: true);

    private static readonly byte[] theTableConstraintStartTokens = TokenTable(
        [TokenId.Constraint, TokenId.Primary, TokenId.Unique, TokenId.Check, TokenId.Foreign]);

    // The special registers that may follow CURRENT.
    private static readonly byte[] theSpecialRegisterTokens = TokenTable(
    [
        TokenId.Date, TokenId.Time, TokenId.Timestamp, TokenId.Schema, TokenId.Path, TokenId.Server,
        TokenId.Timezone, TokenId.User, TokenId.Sqlid, TokenId.Degree, TokenId.Isolation, TokenId.Member,
    ]);

    // A function body is SOURCE with a name, or any statement.
    private static readonly byte[] theFunctionBodyStartTokens = TokenTable([.. StatementStartKeywords, TokenId.Source]);

    /// <summary>
    /// An alias may start with AS or go straight to the name; the same array backs
    /// CorrelationNameStartBits.
    /// </summary>
    private static readonly byte[] theAliasStartTokens =
        TokenTable([TokenId.As, TokenId.Identifier, TokenId.QuotedIdentifier], nonReservedKeywords: true);

    // A name that may begin here; AUTHORIZATION is reserved, so "CREATE SCHEMA AUTHORIZATION u" is not taken as a name.
    private static readonly byte[] theNameStartTokens =
        TokenTable([TokenId.Identifier, TokenId.QuotedIdentifier], nonReservedKeywords: true);

    private static readonly byte[] theSetOperatorTokens = TokenTable([TokenId.Union, TokenId.Intersect, TokenId.Except]);

    /// <summary>
    /// FETCH FIRST and FETCH NEXT are both matched, so either keyword can open the clause.
    /// </summary>
    private static readonly byte[] theFetchFirstTokens = TokenTable([TokenId.First, TokenId.Next]);

    /// <summary>
    /// ROW and ROWS are both accepted; this array is shared by FetchRowsTokenBits and
    /// FetchOptionEndTokens.
    /// </summary>
    private static readonly byte[] theFetchRowsTokens = TokenTable([TokenId.Row, TokenId.Rows]);

    /// <summary>
    /// No is in the set, so an option written in its negated form is matched by its first token.
    /// </summary>
    private static readonly byte[] theSequenceOptionStartTokens = TokenTable(
    [
        TokenId.Start, TokenId.Increment, TokenId.Minvalue, TokenId.Maxvalue, TokenId.Cycle, TokenId.Cache,
        TokenId.Order, TokenId.No,
    ]);

    private static readonly byte[] thePartitionKeywordTokens = TokenTable([TokenId.Part, TokenId.Partition]);

    // EVERY or a storage clause (IN, INDEX IN, LONG IN).
    private static readonly byte[] thePartitionOptionStartTokens =
        TokenTable([TokenId.Every, TokenId.In, TokenId.Index, TokenId.Long]);

    private static readonly byte[] theParameterModeTokens = TokenTable([TokenId.In, TokenId.Out, TokenId.Inout]);

    /// <summary>
    /// Hexadecimal integer literals count as numeric alongside plain integer and real literals.
    /// </summary>
    private static readonly byte[] theNumericLiteralTokens =
        TokenTable([TokenId.IntegerLiteral, TokenId.RealLiteral, TokenId.HexIntegerLiteral]);

    private static readonly byte[] theOptionalColumnKeywordTokens = TokenTable([TokenId.Column]);

    private static readonly byte[] theLobOptionStartTokens = TokenTable([TokenId.Logged, TokenId.Not, TokenId.Compact]);

    // The join kinds that ParseJoinedTable's loop takes.
    private static readonly byte[] theJoinStartTokens =
        TokenTable([TokenId.Cross, TokenId.Inner, TokenId.Left, TokenId.Right, TokenId.Full]);

    // A qualified join: an optional INNER, then LEFT, RIGHT or FULL.
    private static readonly byte[] theJoinTypeTokens = TokenTable([TokenId.Inner, TokenId.Left, TokenId.Right, TokenId.Full]);

    // INNER starts a join only when JOIN follows it.
    private static readonly TokenId[] InnerFollowNames = [TokenId.Join];

    private static readonly byte[] theIndexOptionStartTokens = TokenTable(
    [
        TokenId.In, TokenId.Specification, TokenId.Include, TokenId.Cluster, TokenId.Not, TokenId.Pctfree,
        TokenId.Minpctused, TokenId.Allow, TokenId.Disallow, TokenId.Page, TokenId.Collect, TokenId.Compress,
    ]);

    private static readonly byte[] theGrantAuthorizationTokens = TokenTable([TokenId.Group, TokenId.Role, TokenId.User]);

    private static readonly byte[] theFullSelectStartTokens = TokenTable([TokenId.Select, TokenId.Values, TokenId.With]);

    /// <summary>
    /// The same as theFullSelectStartTokens plus OpenParen, so a parenthesised query is also taken
    /// at statement level.
    /// </summary>
    private static readonly byte[] theFullSelectStatementTokens =
        TokenTable([TokenId.Select, TokenId.Values, TokenId.With, TokenId.OpenParen]);

    private static readonly byte[] theDataChangeTableStartTokens = TokenTable([TokenId.Final, TokenId.New, TokenId.Old]);

    private static readonly byte[] theColumnOptionStartTokens = TokenTable([TokenId.Not, TokenId.Options]);

    /// <summary>
    /// Each property wraps a static array as a read-only span without copying, so callers index it
    /// cheaply but cannot write through it. Several properties share one array, so editing a table
    /// changes every alias that points at it.
    /// </summary>
    private static ReadOnlySpan<byte> IdentifierTokenBits => theIdentifierTokens;
    private static ReadOnlySpan<byte> NamePartTokenBits => theNamePartTokens;
    private static ReadOnlySpan<byte> StatementStartTokens => theStatementStartTokens;
    private static ReadOnlySpan<byte> DataTypeStartTokens => theDataTypeStartTokens;
    /// <summary>
    /// Same array as DataTypeStartTokens; the two names are interchangeable.
    /// </summary>
    private static ReadOnlySpan<byte> DataTypeStartBits => theDataTypeStartTokens;
    private static ReadOnlySpan<byte> ParameterStartTokens => theParameterStartTokens;
    private static ReadOnlySpan<byte> RoutineCharacteristicStartTokens => theRoutineCharacteristicStartTokens;
    private static ReadOnlySpan<byte> DurationUnitStartBits => theDurationUnitTokens;
    private static ReadOnlySpan<byte> AlterationItemStartTokens => theAlterationItemStartTokens;
    private static ReadOnlySpan<byte> TypeMemberStartTokens => theTypeMemberStartTokens;
    private static ReadOnlySpan<byte> TableSpaceStartBits => theTableSpaceStartTokens;
    private static ReadOnlySpan<byte> StorageClauseStartBits => theStorageClauseStartTokens;
    private static ReadOnlySpan<byte> TableNameStartBits => theTableNameStartTokens;
    private static ReadOnlySpan<byte> TableConstraintStartBits => theTableConstraintStartTokens;
    private static ReadOnlySpan<byte> SpecialRegisterTokenBits => theSpecialRegisterTokens;
    private static ReadOnlySpan<byte> FunctionBodyStartTokens => theFunctionBodyStartTokens;
    private static ReadOnlySpan<byte> AliasStartBits => theAliasStartTokens;
    /// <summary>
    /// Same array as AliasStartBits, so a correlation name may also begin with AS.
    /// </summary>
    private static ReadOnlySpan<byte> CorrelationNameStartBits => theAliasStartTokens;
    private static ReadOnlySpan<byte> NameStartTokenBits => theNameStartTokens;
    /// <summary>
    /// Same array as NameStartTokenBits.
    /// </summary>
    private static ReadOnlySpan<byte> SchemaNameStartTokens => theNameStartTokens;
    private static ReadOnlySpan<byte> SetOperatorTokenBits => theSetOperatorTokens;
    private static ReadOnlySpan<byte> FetchFirstTokenBits => theFetchFirstTokens;
    private static ReadOnlySpan<byte> FetchRowsTokenBits => theFetchRowsTokens;
    /// <summary>
    /// Same array as FetchRowsTokenBits.
    /// </summary>
    private static ReadOnlySpan<byte> FetchOptionEndTokens => theFetchRowsTokens;
    private static ReadOnlySpan<byte> SequenceOptionStartTokens => theSequenceOptionStartTokens;
    private static ReadOnlySpan<byte> PartitionKeywordBits => thePartitionKeywordTokens;
    private static ReadOnlySpan<byte> PartitionOptionStartBits => thePartitionOptionStartTokens;
    private static ReadOnlySpan<byte> ParameterModeStartBits => theParameterModeTokens;
    private static ReadOnlySpan<byte> NumericLiteralStartBits => theNumericLiteralTokens;
    private static ReadOnlySpan<byte> OptionalColumnKeywordTokens => theOptionalColumnKeywordTokens;
    private static ReadOnlySpan<byte> LobOptionStartTokenBits => theLobOptionStartTokens;
    private static ReadOnlySpan<byte> JoinStartBits => theJoinStartTokens;
    private static ReadOnlySpan<byte> JoinTypeTokens => theJoinTypeTokens;
    private static ReadOnlySpan<byte> IndexOptionStartTokens => theIndexOptionStartTokens;
    private static ReadOnlySpan<byte> GrantAuthorizationTokens => theGrantAuthorizationTokens;
    private static ReadOnlySpan<byte> FullSelectStartBits => theFullSelectStartTokens;
    private static ReadOnlySpan<byte> FullSelectTokenBits => theFullSelectStatementTokens;
    private static ReadOnlySpan<byte> DataChangeTableStartBits => theDataChangeTableStartTokens;
    /// <summary>
    /// Same array as AlterationItemStartTokens.
    /// </summary>
    private static ReadOnlySpan<byte> ConstraintOptionTokenBits => theAlterationItemStartTokens;
    private static ReadOnlySpan<byte> ColumnOptionStartTokens => theColumnOptionStartTokens;
}
