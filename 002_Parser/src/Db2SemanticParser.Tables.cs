/*
 * Token-set tables of Db2SemanticParser that the grammar routines index by token id: a nonzero
 * entry means the lookahead can start the construct the caller is about to parse. Each set is
 * written from its caller and the rule it guards (the keywords that rule's switch takes, or the
 * forms its comments name). Every table has an entry for each TokenId value, so any token the
 * lexer produces can index it. The Db2 keyword words themselves are hidden (PLAN.md), so until the
 * lexer can spell them only the punctuation and identifier entries are met.
 */
using System;
using Parser.Base;
using Parser.Db2;

internal sealed partial class Db2SemanticParser : BaseSemantic
{
    private const int TokenTableSize = (int)TokenId.KeywordEnd + 1;

    private static byte[] TokenTable(TokenId[] ids, bool nonReservedKeywords = false)
    {
        var table = new byte[TokenTableSize];
        foreach (var id in ids)
            table[(int)id] = 1;
        if (nonReservedKeywords)
        {
            for (var id = (int)TokenId.NonReservedKeywordStart + 1; id < (int)TokenId.NonReservedKeywordEnd; id++)
                table[id] = 1;
        }
        return table;
    }

    private static readonly byte[] theIdentifierTokens =
        TokenTable([TokenId.Identifier, TokenId.QuotedIdentifier, TokenId.Colon], nonReservedKeywords: true);

    private static readonly byte[] theNamePartTokens =
        TokenTable([TokenId.Identifier, TokenId.QuotedIdentifier, TokenId.Colon, TokenId.Multiplication], nonReservedKeywords: true);

    private static readonly byte[] theStatementStartTokens = TokenTable(
    [
        TokenId.Alter, TokenId.Begin, TokenId.Call, TokenId.Case, TokenId.Close, TokenId.Comment, TokenId.Commit,
        TokenId.Connect, TokenId.Create, TokenId.Declare, TokenId.Delete, TokenId.Describe, TokenId.Disconnect,
        TokenId.Drop, TokenId.Execute, TokenId.Fetch, TokenId.For, TokenId.Get, TokenId.Go, TokenId.Goto,
        TokenId.Grant, TokenId.If, TokenId.Insert, TokenId.Iterate, TokenId.Leave, TokenId.Lock, TokenId.Loop,
        TokenId.Merge, TokenId.Open, TokenId.Prepare, TokenId.Release, TokenId.Rename, TokenId.Repeat,
        TokenId.Resignal, TokenId.Return, TokenId.Revoke, TokenId.Rollback, TokenId.Savepoint, TokenId.Set,
        TokenId.Signal, TokenId.Terminate, TokenId.Transfer, TokenId.Truncate, TokenId.Update, TokenId.While,
        TokenId.With, TokenId.Select, TokenId.Values, TokenId.OpenParen,
    ]);

    private static readonly TokenId[] DataTypeKeywords =
    [
        TokenId.Smallint, TokenId.Integer, TokenId.Int, TokenId.Bigint, TokenId.Real, TokenId.Boolean,
        TokenId.Date, TokenId.Xml, TokenId.Double, TokenId.Float, TokenId.Dec, TokenId.Decimal, TokenId.Numeric,
        TokenId.Time, TokenId.Timestamp, TokenId.Char, TokenId.Character, TokenId.Varchar, TokenId.Long,
        TokenId.Graphic, TokenId.Vargraphic, TokenId.Binary, TokenId.Varbinary, TokenId.Blob, TokenId.Clob,
        TokenId.Dbclob,
    ];

    private static readonly byte[] theDataTypeStartTokens =
        TokenTable([.. DataTypeKeywords, TokenId.Identifier, TokenId.QuotedIdentifier]);

    private static readonly byte[] theParameterStartTokens = TokenTable(
        [TokenId.In, TokenId.Out, TokenId.Inout, TokenId.Identifier, TokenId.QuotedIdentifier], nonReservedKeywords: true);

    private static readonly byte[] theRoutineCharacteristicStartTokens = TokenTable(
    [
        TokenId.Language, TokenId.Specific, TokenId.Deterministic, TokenId.Not, TokenId.Parameter,
        TokenId.External, TokenId.No, TokenId.Reads, TokenId.Modifies, TokenId.Contains, TokenId.Called,
        TokenId.Returns, TokenId.Dynamic, TokenId.Fenced, TokenId.Inherit, TokenId.Threadsafe, TokenId.Result,
    ]);

    private static readonly byte[] theDurationUnitTokens = TokenTable(
    [
        TokenId.Year, TokenId.Years, TokenId.Month, TokenId.Months, TokenId.Day, TokenId.Days, TokenId.Hour,
        TokenId.Hours, TokenId.Minute, TokenId.Minutes, TokenId.Second, TokenId.Seconds, TokenId.Microsecond,
        TokenId.Microseconds,
    ]);

    private static readonly byte[] theAlterationItemStartTokens = TokenTable(
        [TokenId.Not, TokenId.Enforced, TokenId.Trusted, TokenId.Enable, TokenId.Disable]);

    private static readonly byte[] theTypeMemberStartTokens = TokenTable(
        [TokenId.Method, TokenId.Overriding, TokenId.Comma, TokenId.Specific, TokenId.Static]);

    private static readonly byte[] theTableSpaceStartTokens = TokenTable([TokenId.In, TokenId.Index, TokenId.Long, TokenId.Cycle, TokenId.No]);

    private static readonly byte[] theStorageClauseStartTokens = TokenTable([TokenId.In, TokenId.Index, TokenId.Long]);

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

    private static ReadOnlySpan<byte> IdentifierTokenBits => theIdentifierTokens;
    private static ReadOnlySpan<byte> NamePartTokenBits => theNamePartTokens;
    private static ReadOnlySpan<byte> StatementStartTokens => theStatementStartTokens;
    private static ReadOnlySpan<byte> DataTypeStartTokens => theDataTypeStartTokens;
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
}
