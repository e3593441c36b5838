/*
 * Token-set tables of TeradataSemanticParser that the grammar routines index by token id: a
 * nonzero entry means the lookahead can start (or may optionally stand at) the construct the
 * caller is about to parse. Each set is written from its caller: the keywords of the switch that
 * the table gates, or the forms named in the caller's comments. Every table has an entry for each
 * TokenId value up to the last parser-only member, so any token the lexer produces can index it.
 */
using System;

using Parser.Base;
using Parser.Teradata;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    /// <summary>Entries in each table: one per TokenId value.</summary>
    private const int TokenTableSize = (int)TokenId.TD_TRIGGER4 + 1;

    /// <summary>
    /// Builds a single 0/1 membership table that is the union of all the groups passed in: each id
    /// in each group sets its own slot to 1. An id that appears twice, or in two groups, just sets
    /// the same slot again. For example, theFrameBoundStartTable is ExpressionStart plus UNBOUNDED
    /// and CURRENT. An id whose numeric value is above TD_TRIGGER4 would index past the array and
    /// throw while the class's static fields are being initialized.
    /// </summary>
    private static byte[] TokenTable(params TokenId[][] groups)
    {
        // A new byte array starts all zero, so any token no group lists reads as 0, meaning it
        // cannot start the construct.
        var table = new byte[TokenTableSize];
        foreach (var group in groups)
            foreach (var id in group)
                table[(int)id] = 1;
        // Each call returns its own new array. Two tables built from the same groups are therefore
        // separate instances, even if their contents are equal.
        return table;
    }

    // Expression starts: literals, names, a parenthesis, a sign, and the keywords that open an
    // expression (CASE, CAST, EXTRACT, EXISTS, NOT, NULL, typed literals, period functions).
    private static readonly TokenId[] ExpressionStart =
    [
        TokenId.Dot, TokenId.Identifier, TokenId.QuotedIdentifier, TokenId.OpenParen, TokenId.StringLiteral,
        TokenId.IntegerLiteral, TokenId.RealLiteral, TokenId.Addition, TokenId.Subtraction, TokenId.Multiplication,
        TokenId.Colon, TokenId.Begin, TokenId.End, TokenId.Case, TokenId.Cast, TokenId.Date, TokenId.Default,
        TokenId.Interval, TokenId.Not, TokenId.Null, TokenId.Period, TokenId.Prior, TokenId.Time, TokenId.Timestamp,
        TokenId.Exists, TokenId.Extract, TokenId.New, TokenId.Position, TokenId.Substring, TokenId.Translate,
        TokenId.Trim,
    ];

    // Data type starts.
    private static readonly TokenId[] DataTypeStart =
    [
        TokenId.Bigint, TokenId.Binary, TokenId.Blob, TokenId.Byte, TokenId.Byteint, TokenId.Char, TokenId.Character,
        TokenId.Clob, TokenId.Date, TokenId.Dec, TokenId.Decimal, TokenId.Double, TokenId.Float, TokenId.Graphic,
        TokenId.Int, TokenId.Integer, TokenId.Interval, TokenId.Json, TokenId.Long, TokenId.Number, TokenId.Numeric,
        TokenId.Period, TokenId.Real, TokenId.Smallint, TokenId.Time, TokenId.Timestamp, TokenId.Varbyte,
        TokenId.Varchar, TokenId.Vargraphic, TokenId.Xml, TokenId.Xmltype, TokenId.St_Geometry, TokenId.St_Geography,
        TokenId.Dataset,
    ];

    // Column attributes that follow a data type (FORMAT, TITLE, NAMED, DEFAULT, WITH DEFAULT, NOT
    // NULL, COMPRESS, CASESPECIFIC, UPPERCASE, CHARACTER SET, GENERATED ... AS IDENTITY).
    private static readonly TokenId[] ColumnAttributeStart =
    [
        TokenId.Format, TokenId.Title, TokenId.Named, TokenId.Default, TokenId.With, TokenId.Not, TokenId.Null,
        TokenId.Compress, TokenId.Casespecific, TokenId.Cs, TokenId.Uppercase, TokenId.Uc, TokenId.Character,
        TokenId.Generated, TokenId.Check, TokenId.Collate, TokenId.Inline, TokenId.Storage, TokenId.Label,
    ];

    /// <summary>
    /// Plain and quoted identifiers. This group is reused by the name-start, name-or-keyword and
    /// table-item tables below.
    /// </summary>
    private static readonly TokenId[] NameStart = [TokenId.Identifier, TokenId.QuotedIdentifier];

    /// <summary>
    /// Static field initializers within one file run in textual order, so the group arrays above
    /// must stay declared before the tables built from them. If a table were moved above its group,
    /// TokenTable would receive null and fail in its foreach.
    /// </summary>
    private static readonly byte[] theExpressionStartTable = TokenTable(ExpressionStart);
    /// <summary>
    /// Window-frame bounds accept any expression start, plus UNBOUNDED and CURRENT for forms such
    /// as UNBOUNDED PRECEDING and CURRENT ROW.
    /// </summary>
    private static readonly byte[] theFrameBoundStartTable = TokenTable(ExpressionStart, [TokenId.Unbounded, TokenId.Current]);
    /// <summary>
    /// Range bounds accept any expression start plus LOCAL.
    /// </summary>
    private static readonly byte[] theRangeBoundStartTable = TokenTable(ExpressionStart, [TokenId.Local]);
    /// <summary>
    /// Data-type starts alone. DATE, INTERVAL, PERIOD, TIME and TIMESTAMP are in both this table
    /// and the expression-start table, so the two can match on the same token.
    /// </summary>
    private static readonly byte[] theDataTypeStartTable = TokenTable(DataTypeStart);
    /// <summary>
    /// Column attributes include NOT, NULL, DEFAULT and CHARACTER, which also appear in the
    /// expression-start or data-type groups. This table only gates what may follow a data type.
    /// </summary>
    private static readonly byte[] theColumnAttributeTable = TokenTable(ColumnAttributeStart);
    private static readonly byte[] theNameStartTable = TokenTable(NameStart);
    /// <summary>
    /// The optional set quantifier: ALL or DISTINCT.
    /// </summary>
    private static readonly byte[] theQuantifierTable = TokenTable([TokenId.All, TokenId.Distinct]);
    /// <summary>
    /// Optional ordering suffix after an argument: ASC or DESC.
    /// </summary>
    private static readonly byte[] theArgumentSuffixTable = TokenTable([TokenId.Asc, TokenId.Desc]);
    /// <summary>
    /// Comma is a member alongside the statement and object keywords, so a lookahead comma also
    /// tests nonzero here.
    /// </summary>
    private static readonly byte[] theLoggingOptionTable = TokenTable(
    [
        TokenId.Comma, TokenId.Insert, TokenId.Delete, TokenId.Update, TokenId.Select, TokenId.Grant, TokenId.Drop,
        TokenId.Create, TokenId.Override, TokenId.Dump, TokenId.Checkpoint, TokenId.Database, TokenId.Macro,
        TokenId.Method, TokenId.Function, TokenId.Procedure, TokenId.Table, TokenId.Trigger, TokenId.View,
        TokenId.User, TokenId.Role, TokenId.Profile, TokenId.Alter, TokenId.Execute, TokenId.Exec, TokenId.Type,
        TokenId.Index, TokenId.Statistics, TokenId.Stats, TokenId.Replace, TokenId.All,
    ]);
    /// <summary>
    /// Privilege keywords that cover DDL and utility operations.
    /// </summary>
    private static readonly byte[] theDdlPrivilegeTable = TokenTable(
        [TokenId.Create, TokenId.Drop, TokenId.Alter, TokenId.Execute, TokenId.Checkpoint, TokenId.Dump]);
    /// <summary>
    /// Three spellings of the attributes keyword, all mapped to one table.
    /// </summary>
    private static readonly byte[] theHelpAttributesTable = TokenTable([TokenId.Attributes, TokenId.Attribute, TokenId.Attr]);
    /// <summary>
    /// Every keyword that can follow CREATE, including the table modifiers (MULTISET, SET, GLOBAL,
    /// VOLATILE, TEMPORARY) that come before TABLE.
    /// </summary>
    private static readonly byte[] theCreateKindTable = TokenTable(
    [
        TokenId.Table, TokenId.Multiset, TokenId.Set, TokenId.Global, TokenId.Volatile, TokenId.Temporary,
        TokenId.Recursive, TokenId.View, TokenId.Macro, TokenId.Unique, TokenId.Index, TokenId.Join, TokenId.Hash,
        TokenId.Type, TokenId.Database, TokenId.User, TokenId.Role, TokenId.Function, TokenId.Procedure,
        TokenId.Authorization, TokenId.Cast, TokenId.Ordering, TokenId.Transform, TokenId.Error, TokenId.Glop,
        TokenId.Zone, TokenId.Constraint, TokenId.Trigger, TokenId.Map, TokenId.Method, TokenId.Specific,
        TokenId.Instance, TokenId.Constructor, TokenId.Schema,
    ]);
    /// <summary>
    /// Keywords that can follow REPLACE. TABLE is not in this set, and QUERY is in it but not in
    /// the CREATE set.
    /// </summary>
    private static readonly byte[] theReplaceKindTable = TokenTable(
    [
        TokenId.Recursive, TokenId.View, TokenId.Macro, TokenId.Function, TokenId.Procedure, TokenId.Authorization,
        TokenId.Cast, TokenId.Transform, TokenId.Trigger, TokenId.Query, TokenId.Specific, TokenId.Method,
        TokenId.Instance, TokenId.Constructor, TokenId.Ordering,
    ]);
    /// <summary>
    /// Object kinds that share one dispatch.
    /// </summary>
    private static readonly byte[] theObjectKindTable = TokenTable(
    [
        TokenId.Procedure, TokenId.Function, TokenId.Macro, TokenId.View, TokenId.Table, TokenId.Trigger,
        TokenId.Database, TokenId.User, TokenId.Role, TokenId.Profile, TokenId.Authorization, TokenId.Type,
        TokenId.Method,
    ]);
    /// <summary>
    /// Objects that can follow SHOW: TABLE, VOLATILE, VIEW or COLUMN.
    /// </summary>
    private static readonly byte[] theShowKindTable = TokenTable([TokenId.Table, TokenId.Volatile, TokenId.View, TokenId.Column]);
    /// <summary>
    /// Keywords that open a table-level constraint rather than a column definition.
    /// </summary>
    private static readonly byte[] theTableConstraintStartTable = TokenTable(
        [TokenId.Constraint, TokenId.Primary, TokenId.Unique, TokenId.Check, TokenId.Foreign]);
    /// <summary>
    /// Any keyword that can begin a join clause, including a bare JOIN.
    /// </summary>
    private static readonly byte[] theJoinStartTable = TokenTable(
        [TokenId.Inner, TokenId.Left, TokenId.Right, TokenId.Full, TokenId.Cross, TokenId.Join]);
    /// <summary>
    /// The same join keywords minus JOIN itself, so it matches only an explicit join type.
    /// </summary>
    private static readonly byte[] theJoinTypeTable = TokenTable(
        [TokenId.Inner, TokenId.Left, TokenId.Right, TokenId.Full, TokenId.Cross]);
    /// <summary>
    /// Temporal qualifiers: CURRENT, SEQUENCED, NONSEQUENCED.
    /// </summary>
    private static readonly byte[] theTemporalScopeTable = TokenTable([TokenId.Current, TokenId.Sequenced, TokenId.Nonsequenced]);
    /// <summary>
    /// The two temporal dimensions: VALIDTIME and TRANSACTIONTIME.
    /// </summary>
    private static readonly byte[] theTemporalDimensionTable = TokenTable([TokenId.Validtime, TokenId.Transactiontime]);
    /// <summary>
    /// Object kinds accepted in the logging context.
    /// </summary>
    private static readonly byte[] theLoggingObjectKindTable = TokenTable([TokenId.Table, TokenId.Database, TokenId.Type]);
    /// <summary>
    /// All six interval fields, YEAR through SECOND.
    /// </summary>
    private static readonly byte[] theIntervalFieldTable = TokenTable(
        [TokenId.Year, TokenId.Month, TokenId.Day, TokenId.Hour, TokenId.Minute, TokenId.Second]);
    /// <summary>
    /// The day-time subset of the interval fields, without YEAR and MONTH.
    /// </summary>
    private static readonly byte[] theDayTimeFieldTable = TokenTable([TokenId.Day, TokenId.Hour, TokenId.Minute, TokenId.Second]);
    /// <summary>
    /// Fetch orientations: NEXT or FIRST.
    /// </summary>
    private static readonly byte[] theFetchOrientationTable = TokenTable([TokenId.Next, TokenId.First]);
    /// <summary>
    /// A number may start with a sign, so + and - count here along with integer and real literals.
    /// </summary>
    private static readonly byte[] theNumberStartTable = TokenTable(
        [TokenId.Subtraction, TokenId.Addition, TokenId.IntegerLiteral, TokenId.RealLiteral]);
    // The start of a name in an expression, the set IsAliasStart tests: a leading Dot, and a bare
    // * (as in COUNT(*)), which ParseObjectName reads as a one-part name.
    private static readonly byte[] theNameOrKeywordStartTable = TokenTable(NameStart, [TokenId.Dot, TokenId.Multiplication]);
    /// <summary>
    /// Keywords that begin an index option, including NO and PARTITION.
    /// </summary>
    private static readonly byte[] theIndexOptionStartTable = TokenTable(
        [TokenId.Primary, TokenId.Unique, TokenId.Index, TokenId.No, TokenId.Partition]);
    /// <summary>
    /// USER, DATABASE or ROLE.
    /// </summary>
    private static readonly byte[] theUserObjectStartTable = TokenTable([TokenId.User, TokenId.Database, TokenId.Role]);
    /// <summary>
    /// The table keyword and the modifiers that may precede it.
    /// </summary>
    private static readonly byte[] theTableStartTable = TokenTable(
        [TokenId.Table, TokenId.Multiset, TokenId.Set, TokenId.Global, TokenId.Volatile, TokenId.Temporary]);
    /// <summary>
    /// An item inside a table definition starts either with a column name or with a constraint or
    /// index keyword.
    /// </summary>
    private static readonly byte[] theTableItemStartTable = TokenTable(
        NameStart, [TokenId.Constraint, TokenId.Primary, TokenId.Unique, TokenId.Foreign, TokenId.Index, TokenId.No]);
    /// <summary>
    /// Set operators, including MINUS as a spelling beside EXCEPT.
    /// </summary>
    private static readonly byte[] theSetOperatorTable = TokenTable(
        [TokenId.Union, TokenId.Except, TokenId.Intersect, TokenId.Minus]);
    /// <summary>
    /// COMMA and OR both act as list separators.
    /// </summary>
    private static readonly byte[] theSeparatorTable = TokenTable([TokenId.Comma, TokenId.Or]);
    /// <summary>
    /// A query may open with a parenthesis, SELECT, its short form SEL, or WITH.
    /// </summary>
    private static readonly byte[] theSelectStartTable = TokenTable([TokenId.OpenParen, TokenId.Select, TokenId.Sel, TokenId.With]);
    /// <summary>
    /// Keywords that open an index definition.
    /// </summary>
    private static readonly byte[] theIndexStartTable = TokenTable([TokenId.Unique, TokenId.Index, TokenId.Join, TokenId.Hash]);
    /// <summary>
    /// Keywords that begin a routine definition.
    /// </summary>
    private static readonly byte[] theFunctionStartTable = TokenTable(
        [TokenId.Function, TokenId.Method, TokenId.Specific, TokenId.Instance, TokenId.Constructor]);
    /// <summary>
    /// Actions that a constraint or privilege applies to: INSERT, UPDATE, DELETE, SELECT.
    /// </summary>
    private static readonly byte[] theConstraintActionTable = TokenTable(
        [TokenId.Insert, TokenId.Update, TokenId.Delete, TokenId.Select]);

    /// <summary>
    /// Each getter wraps a static array in a ReadOnlySpan without copying it, so callers cannot
    /// write to the shared table. Indexing the span with a token id above TD_TRIGGER4 throws.
    /// </summary>
    private static ReadOnlySpan<byte> GetParseTable03() => theFrameBoundStartTable;
    private static ReadOnlySpan<byte> GetParseTable04() => theRangeBoundStartTable;
    private static ReadOnlySpan<byte> GetParseTable05() => theExpressionStartTable;
    /// <summary>
    /// Returns the same table as GetParseTable05.
    /// </summary>
    private static ReadOnlySpan<byte> GetParseTable06() => theExpressionStartTable;
    private static ReadOnlySpan<byte> GetParseTable13() => theLoggingOptionTable;
    private static ReadOnlySpan<byte> GetParseTable14() => theQuantifierTable;
    private static ReadOnlySpan<byte> GetParseTable16() => theDdlPrivilegeTable;
    private static ReadOnlySpan<byte> GetParseTable19() => theArgumentSuffixTable;
    private static ReadOnlySpan<byte> GetParseTable21() => theHelpAttributesTable;
    /// <summary>
    /// GetParseTable21, 22 and 94 all return the attributes table.
    /// </summary>
    private static ReadOnlySpan<byte> GetParseTable22() => theHelpAttributesTable;
    private static ReadOnlySpan<byte> GetParseTable23() => theCreateKindTable;
    private static ReadOnlySpan<byte> GetParseTable25() => theReplaceKindTable;
    private static ReadOnlySpan<byte> GetParseTable26() => theObjectKindTable;
    private static ReadOnlySpan<byte> GetParseTable28() => theDataTypeStartTable;
    private static ReadOnlySpan<byte> GetParseTable33() => theColumnAttributeTable;
    /// <summary>
    /// Returns the same column-attribute table as GetParseTable33.
    /// </summary>
    private static ReadOnlySpan<byte> GetParseTable34() => theColumnAttributeTable;
    private static ReadOnlySpan<byte> GetParseTable35() => theShowKindTable;
    private static ReadOnlySpan<byte> GetParseTable38() => theTableConstraintStartTable;
    private static ReadOnlySpan<byte> GetParseTable46() => theNameStartTable;
    private static ReadOnlySpan<byte> GetParseTable58() => theJoinStartTable;
    private static ReadOnlySpan<byte> GetParseTable59() => theJoinTypeTable;
    private static ReadOnlySpan<byte> GetParseTable61() => theTemporalScopeTable;
    private static ReadOnlySpan<byte> GetParseTable64() => theLoggingObjectKindTable;
    private static ReadOnlySpan<byte> GetParseTable66() => theIntervalFieldTable;
    private static ReadOnlySpan<byte> GetParseTable67() => theDayTimeFieldTable;
    private static ReadOnlySpan<byte> GetParseTable78() => theFetchOrientationTable;
    private static ReadOnlySpan<byte> GetParseTable85() => theNumberStartTable;
    private static ReadOnlySpan<byte> GetParseTable94() => theHelpAttributesTable;
    private static ReadOnlySpan<byte> GetParseTable95() => theTemporalDimensionTable;

    /// <summary>
    /// These five getters all return the same name-or-keyword table.
    /// </summary>
    private static ReadOnlySpan<byte> GetObjectNameStartSet() => theNameOrKeywordStartTable;
    private static ReadOnlySpan<byte> GetQualifiedPartStartSet() => theNameOrKeywordStartTable;
    private static ReadOnlySpan<byte> GetNameStartTable() => theNameOrKeywordStartTable;
    private static ReadOnlySpan<byte> GetRoutineNameStartTokens() => theNameOrKeywordStartTable;
    private static ReadOnlySpan<byte> GetFunctionNameTable() => theNameOrKeywordStartTable;
    private static ReadOnlySpan<byte> GetIndexOptionStartSet() => theIndexOptionStartTable;
    private static ReadOnlySpan<byte> GetUserObjectStartTokens() => theUserObjectStartTable;
    /// <summary>
    /// The same table as GetParseTable61, reached under a second name.
    /// </summary>
    private static ReadOnlySpan<byte> GetTemporalQualifierStartSet() => theTemporalScopeTable;
    private static ReadOnlySpan<byte> GetTableStartTokens() => theTableStartTable;
    /// <summary>
    /// The same table as GetTableStartTokens.
    /// </summary>
    private static ReadOnlySpan<byte> GetCreateTableStartSet() => theTableStartTable;
    private static ReadOnlySpan<byte> GetTableItemStartSet() => theTableItemStartTable;
    private static ReadOnlySpan<byte> GetSetOperatorTable() => theSetOperatorTable;
    private static ReadOnlySpan<byte> GetSeparatorTable() => theSeparatorTable;
    private static ReadOnlySpan<byte> GetSelectStartTable() => theSelectStartTable;
    private static ReadOnlySpan<byte> GetIndexStartTokens() => theIndexStartTable;
    private static ReadOnlySpan<byte> GetFunctionStartTokens() => theFunctionStartTable;
    /// <summary>
    /// The same table as GetFunctionStartTokens.
    /// </summary>
    private static ReadOnlySpan<byte> GetFunctionKeywordTable() => theFunctionStartTable;
    /// <summary>
    /// The last getter returns the constraint-action table.
    /// </summary>
    private static ReadOnlySpan<byte> GetConstraintActionTokens() => theConstraintActionTable;
}
