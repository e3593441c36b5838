/*
 * Lists the numeric ids for token kinds: keywords, operators, punctuation, comments, literals and
 * identifiers. Some groups are bounded by start and end markers. GetTokenKey maps an id back to a
 * field name by reflection.
 */
using System;

namespace MetaAdapter.Dbs.Sqlite
{
    /// <summary>
    /// Sqlite Token Id
    /// </summary>
    public class SqliteTokenId
    {
        /// <summary>
        /// All ids are short constants. The parser uses Invalid, which is 0 and is the id of
        /// SqliteToken.NullValue, and SemiColon, which ends a statement when one is skipped.
        /// KeywordStart has the value 2, the same as DocumentStart.
        /// </summary>
        public const short Invalid = 0, Document = 1, DocumentStart = 2, DocumentEndx = 3, KeywordStart = 2, Abort = 5, Action = 6, Add = 7, After = 8, All = 9, Alter = 10, Analyze = 11, And = 12, As = 13, Asc = 14, Attach = 15, Autoincrement = 16, Before = 17, Begin = 18, Between = 19, By = 20, Cascade = 21, Case = 22, Cast = 23, Check = 24, Collate = 25, Column = 26, Commit = 27, Conflict = 28, Constraint = 29, Create = 30, Cross = 31, Current_date = 32, Current_time = 33, Current_timestamp = 34, Database = 35, Default = 36, Deferrable = 37, Deferred = 38, Delete = 39, Desc = 40, Detach = 41, Distinct = 42, Drop = 43, Each = 44, Else = 45, End = 46, Escape = 47, Except = 48, Exclusive = 49, Exists = 50, Explain = 51, Fail = 52, For = 53, Foreign = 54, From = 55, Full = 56, Glob = 57, Group = 58, Having = 59, If = 60, Ignore = 61, Immediate = 62, In = 63, Index = 64, Indexed = 65, Initially = 66, Inner = 67, Insert = 68, Instead = 69, Intersect = 70, Into = 71, Is = 72, Isnull = 73, Join = 74, Key = 75, Left = 76, Like = 77, Limit = 78, Match = 79, Natural = 80, No = 81, Not = 82, Notnull = 83, Null = 84, Of = 85, Offset = 86, On = 87, Or = 88, Order = 89, Outer = 90, Plan = 91, Pragma = 92, Primary = 93, Query = 94, Raise = 95, Recursive = 96, References = 97, Regexp = 98, Reindex = 99, Release = 100, Rename = 101, Replace = 102, Restrict = 103, Right = 104, Rollback = 105, Row = 106, Savepoint = 107, Select = 108, Set = 109, Table = 110, Temp = 111, Temporary = 112, Then = 113, To = 114, Transaction = 115, Trigger = 116, Union = 117, Unique = 118, Update = 119, Using = 120, Vacuum = 121, Values = 122, View = 123, Virtual = 124, When = 125, Where = 126, With = 127, Without = 128, KeywordEnd = 129, OperatorStart = 130, BitwiseOr = 131, Multiplication = 132, Division = 133, Percentage = 134, Addition = 135, Subtraction = 136, BitwiseShiftLeft = 137, BitwiseShiftRight = 138, BitwiseAnd = 139, LessThan = 140, LessThanOrEqual = 141, GreaterThan = 142, GreaterThanOrEqual = 143, Assignment = 144, Equality = 145, Inequality = 146, OperatorEnd = 147, Whitespace = 148, Dot = 149, Comma = 150, OpenParen = 151, CloseParen = 152, Backtick = 153, OpenSquareBracket = 154, CloseSquareBracket = 155, SemiColon = 156, LineTerminator = 157, Identifier = 158, MultiLineComment = 159, SingleLineComment = 160, IntegerLiteral = 161, RealLiteral = 162, StringLiteral = 163, QuotedIdentifier = 164;

        public static string GetTokenKey(int id)
        {
            // Scans the type's public fields on every call, keeping only static constants.
            var fields = typeof(SqliteTokenId).GetFields();
            foreach (var field in fields)
            {
                // id is compared with the field's short value after unboxing. The first field
                // reflection lists that passes this comparison gives its name, and null is
                // returned when no field passes.
                if (field.IsStatic && field.IsLiteral && field.GetValue(null) is short value && id == value)
                {
                    return field.Name;
                }
            }

            return null;
        }
    }
}
