/*
 * Generates one random value per column from the column's type, precision and scale, then turns it
 * into SQL literal text. BuildInsertStatements formats values through the engine, while
 * WriteRowsToFileAsync formats them with FormatSqlValue. BuildInsertStatements reuses per-row
 * buffers and hashes the formatted primary key values of each candidate row. It drops any row
 * whose hash was already seen, so generation repeats until enough rows pass. Its output is the
 * engine's before-load SQL, then the INSERT statements, then the after-load SQL.
 * WriteRowsToFileAsync does no key check and writes one semicolon-joined line per row.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Microsoft.SqlServer.Types;
using Util;
using Util.Extensions;
using Helper = Util.Helper;

public static class InsertScriptBuilder
{
    /// <summary>
    /// Returns the statements in execution order. Every name in primaryKeys must also be a name
    /// produced by GetColumnName, because the key positions are found by name in that array.
    /// </summary>
    public static string[] BuildInsertStatements(
        IDatabase database,
        QualifiedName tableName,
        IReadOnlyList<ColumnDefinition> columns,
        string[] primaryKeys,
        int rows,
        JoinOptions @params)
    {
        var table = database.Expanded(tableName);

        var columnNames      = columns.Select(x => x.GetColumnName()).ToArray();
        // Columns without a TargetColumn2 are left out here, so only mapped target columns reach
        // the before-load and after-load SQL calls.
        var tableColumnNames = columns.Select(x => x.TargetColumn2).Where(x => x is not null);

        var toInsertColumns  = database.Expanded(columnNames!);

        // Holds the formatted values of the current candidate row, indexed like columns, and is
        // overwritten on every pass of the loop.
        var sqls          = new string[columns.Count];
        var primaryKeyHash = new object[primaryKeys.Length];

        // Maps each key name to its position in columnNames. A name that is not found gives -1,
        // and reading sqls[-1] later throws IndexOutOfRangeException.
        var primaryKeysIndices = primaryKeys.Select(x => Array.IndexOf(columnNames, x)).ToArray();
        // Holds a hex string for every accepted key combination. A row is kept only when its
        // string is new.
        var seenPrimaryKeyHashes = new HashSet<string>();

        var result = new List<string>();

        {
            var before = database.SqlToRunBeforeLoad(tableName, tableColumnNames!);

            if (before.HasContent())
            {
                result.Add(before);
            }
        }

        // A rejected row adds nothing to result, so the loop draws again. This only finishes if
        // the key column types can produce enough distinct value combinations; a single Boolean
        // key, for example, has only two. The rows are counted after the before-load entry.
        var firstInsert = result.Count;
        while (result.Count - firstInsert < rows)
        {
            for (var index = 0; index < columns.Count; index++)
            {
                var columnType = columns[index].SourceColumn2;

                var dataType = columnType.DataType;

                var raw = SqlValue(dataType.ColumnType, dataType.Precision, dataType.Scale, @params);

                // The raw random value is turned into literal text by the engine, not by
                // FormatSqlValue, so INSERT output and file output can format the same value
                // differently.
                sqls[index] = database.Engine.SqlValue(new SimpleDataType(dataType, default), columnType.NotNull, raw);
            }

            // establish uniqueness 
            if (TryRegisterRow() == false)
                continue;

            // Every comparison option is switched off so that the hash is taken over the values
            // exactly as formatted, with no folding of fractions, empty strings or null
            // characters.
            static ReplicationEngine.Options.ValueComparisonOptions GetCompareOption()
            {
                return new ReplicationEngine.Options.ValueComparisonOptions
                {
                    IgnoreFractionalSeconds = false,
                    EmptyStringsSameAsNulls = false,
                    IgnoreNullCharacter     = false
                };
            }

            // Copies the key column values of the current row into primaryKeyHash, in primaryKeys
            // order, and hashes them. It returns false when the same combination was accepted
            // before. With no primary keys, every row is accepted.
            bool TryRegisterRow()
            {
                if (primaryKeys.Length == 0)
                    return true; // no primary keys, no need to check

                for (var keyIndex = 0; keyIndex < primaryKeys.Length; keyIndex++)
                {
                    var primaryKeyIndex = primaryKeysIndices[keyIndex];
                    primaryKeyHash[keyIndex] = sqls[primaryKeyIndex];
                }

                {
                    // The hashed values are the formatted SQL texts, not the raw values. Two keys
                    // count as equal exactly when their literal text matches.
                    var bytes              = ReplicationEngine.RowHashing.HashValues(primaryKeyHash, GetCompareOption());
                    var value              = Helper.AsBytesHexString(bytes);
                    // HashSet.Add returns false for a hash already present, and that false makes
                    // the caller discard the row.
                    return seenPrimaryKeyHashes.Add(value!);
                }
            }

            var valueString = string.Join(",", sqls);

            // For a table t with columns (a,b) and the default separator, this yields "INSERT INTO
            // t (a,b)" on one line, then "VALUES (1,'x')" on the next, then ";" on a third. The
            // exact table and column text comes from database.Expanded.
            var sql = $"INSERT INTO {table} {toInsertColumns}\nVALUES ({valueString})\n{@params.Separator}";

            result.Add(sql);
        }

        {
            // Added after the last INSERT, so the engine's post-load SQL runs once all rows are
            // in.
            var after = database.SqlToRunAfterLoad(tableName, tableColumnNames);

            if (after.HasContent())
            {
                result.Add(after);
            }
        }

        return result.ToArray();
    }

    /// <summary>
    /// Writes one line per row to filePath, with no header and no key-uniqueness check. Each value
    /// goes through FormatSqlValue with the database engine.
    /// </summary>
    public static async Task WriteRowsToFileAsync(  
        string              filePath,
        IDatabase           database,
        QualifiedName       tableName,
        ColumnDefinition[]  tableColumns,
        string[]            primaryKeys,
        int                 rows,
        JoinOptions         @params)
    {
        // Any failure to delete an existing file is ignored, and the method goes on to open the
        // path anyway.
        try
        {
            if (File.Exists(filePath))
            {
                File.Delete(filePath);
            }
        }
        catch
        {
            // swallow
        }

        // The stream uses ASCII encoding, so any character outside ASCII in a generated value is
        // written as '?'.
        await using var writer = new StreamWriter(filePath, Encoding.ASCII, new FileStreamOptions
        {
            Access  = FileAccess.ReadWrite,
            Options = FileOptions.SequentialScan,
            Mode    = FileMode.OpenOrCreate
        });

        var columnStringValues = new string[tableColumns.Length];

        for (var index = 0; index < rows; index++)
        {
            for (var col = 0; col < tableColumns.Length; col++)
            {
                var columnType = tableColumns[col].SourceColumn2;

                var dataType = columnType.DataType;

                var raw = SqlValue(dataType.ColumnType, dataType.Precision, dataType.Scale, @params);

                columnStringValues[col] = FormatSqlValue(database.Engine, new SimpleDataType(dataType, default), columnType.NotNull, raw);
            }

            // Fields are always joined with ';'; the Separator in JoinOptions only affects INSERT
            // statements.
            var valueString = string.Join(';', columnStringValues) ?? string.Empty;

            writer.WriteLine(valueString);
        }
    }

    /// <summary>
    /// Picks a generator by column type and returns the raw value before any SQL formatting.
    /// Fixed-length types use precision as their length. Long text and binary types are capped by
    /// both a fixed ceiling and params.MaxLength; for example Text with MaxLength 500 gives 500
    /// characters. Year gives 1900 to 1999. Variant and any type not listed throw
    /// NotImplementedException.
    /// </summary>
    private static object SqlValue(ColumnType type, int precision, int scale, JoinOptions @params)
    {
        return type switch
        {
            ColumnType.I1             => RandomSignedInteger(1),
            ColumnType.I2            => RandomSignedInteger(2),
            ColumnType.I3            => RandomSignedInteger(3),
            ColumnType.I4            => RandomSignedInteger(4),
            ColumnType.I8            => RandomSignedInteger(8),
            ColumnType.UI1            => RandomUnsignedInteger(1),
            ColumnType.UI2           => RandomUnsignedInteger(2),
            ColumnType.UI3           => RandomUnsignedInteger(3),
            ColumnType.UI4           => RandomUnsignedInteger(4),
            ColumnType.UI8          => RandomUnsignedInteger(8),
            ColumnType.YEAR             => 1900 + Helper.RandomGenerator.Next(100),
            ColumnType.FLOAT_binprecision             => RandomDecimal(precision, scale),
            ColumnType.MONEY_FRAC4            => RandomDecimal(precision, scale),
            ColumnType.DECIMAL          => RandomDecimal(precision, scale),
            ColumnType.DOUBLE           => RandomDecimal(precision, scale),
            ColumnType.TIME             => RandomRecentDateTime(),
            ColumnType.DATE             => RandomRecentDate(),
            ColumnType.DATETIME         => RandomRecentDate(),
            ColumnType.TIMESTAMP_WITH_TZ   => RandomRecentDate(),
            ColumnType.DATETIME2_mssql        => RandomRecentDate(),
            ColumnType.SMALLDATETIME_mssql    => RandomRecentDate(),
            ColumnType.CHAR             => RandomString(precision),
            ColumnType.VARCHAR           => RandomString(precision),
            ColumnType.NCHAR            => RandomString(precision),
            ColumnType.TEXT             => RandomString(Math.Min(131072, @params.MaxLength)),
            ColumnType.NTEXT            => RandomString(Math.Min(131072, @params.MaxLength)),
            ColumnType.RAW_ora              => RandomString(Math.Min(32768, @params.MaxLength)),
            ColumnType.SET_mysql              => RandomString(Math.Min(131072, @params.MaxLength)),
            ColumnType.TINYTEXT_mysql       => RandomString(Math.Min(65535, @params.MaxLength)),
            ColumnType.ENUM             => RandomString(Math.Min(131072, @params.MaxLength)),
            ColumnType.BIT              => RandomSignedInteger(1),
            ColumnType.BOOLEAN          => RandomSignedInteger(1) == 1L,
            ColumnType.BINARY           => RandomBinary(precision),
            ColumnType.VARBINARY        => RandomBinary(precision),
            ColumnType.BLOB             => RandomBinary(Math.Min(131072, @params.MaxLength)),
            ColumnType.LONGBLOB_mysql         => RandomBinary(Math.Min(131072, @params.MaxLength)),
            ColumnType.VARBINARYMAX_mssql    => RandomBinary(Math.Min(131072, @params.MaxLength)),
            ColumnType.GUID             => Guid.NewGuid(),
            ColumnType.MEDIUMBLOB_mysql       => RandomBinary(Math.Min(32768, @params.MaxLength)),
            ColumnType.HIERARCHYID      => default(SqlHierarchyId),
            ColumnType.JSON             => RandomPersonLine(),
            ColumnType.UserDefinedType   => RandomString(Math.Min(131072, @params.MaxLength)),
            ColumnType.Unknown          => RandomBinary(Math.Min(Math.Min(precision, @params.MaxLength), 2000)),
            ColumnType.NVARCHAR          => RandomString(precision),
            ColumnType.XML              => RandomLongText(),
            ColumnType.JSONB            => RandomLongText(),
            ColumnType.CITEXT           => RandomString(precision),
            ColumnType.SQLVARIANT          => throw new NotImplementedException(
                                               $"{ResourceStrings.GetString(-1948780999)}{ResourceStrings.GetString(-1948795189)}{type}{ResourceStrings.GetString(-1948806353)}"),
            ColumnType.GEOMETRY         => SqlGeometry(),
            ColumnType.GEOGRAPHY        => SqlGeographyPoint(),
            _                           => throw new NotImplementedException(
                                               $"{ResourceStrings.GetString(-1948780999)}{ResourceStrings.GetString(-1948795189)}{type}{ResourceStrings.GetString(-1948806353)}{ResourceStrings.GetString(-1948781010)}")
        };
    }

    /// <summary>
    /// Returns SQL expression text for a fixed 150 by 150 square polygon, not a spatial object.
    /// Every Geometry row gets the same value.
    /// </summary>
    private static object SqlGeometry()
    {
        return
            $"geometry::STGeomFromText('POLYGON ((0 0, 150 0, 150 150, 0 150, 0 0))', 0)";
    }

    /// <summary>
    /// Returns SQL expression text for one fixed point, so every Geography row gets the same value.
    /// </summary>
    private static object SqlGeographyPoint()
    {
        return $"geography::STGeomFromText('POINT(-122.3387944 47.6038321)', 4326)";
    }

    /// <summary>
    /// Turns a raw value into the literal text for one column. Null values follow the nullability
    /// rules below; other values are formatted by type, and binary formatting also depends on the
    /// engine.
    /// </summary>
    public static string FormatSqlValue(IEngine                engine,
                                        SimpleDataType         columnType,
                                        bool                   notNull,
                                        object?                obj)
    {
        var type = columnType.Type;

        var isNull = obj is null or DBNull;

        // A nullable column gets NULL. A NOT NULL column instead gets a type-specific placeholder
        // so that the row still loads: 0, an empty string, the 1970-01-01 date or time, or a
        // single zero byte.
        if (isNull)
        {
            if (notNull == false)
            {
                return "NULL";
            }

            if (type.IsNumber())
            {
                return "0";
            }

            if (type.IsText())
            {
                return string.Empty;
            }

            if (type.IsTime())
            {
                return new DateTime(1970, 1, 1).ToSqlTime(7) ?? string.Empty;
            }

            if (type.IsDateTime())
            {
                return new DateTime(1970, 1, 1).ToSqlDate() ?? string.Empty;
            }

            if (type == ColumnType.BOOLEAN)
            {
                return "null";
            }

            // A one-byte array of zero is hex-encoded. For Postgres the result gets a \x prefix,
            // which is that engine's bytea hex input form.
            if (type.IsBinaryOrBlob())
            {
                var x = new byte[1];

                var hexEncoded = engine.Type == EngineType.Postgres
                                     ? @"\x" + Util.Helper.AsBytesHexString(x)
                                     : Helper.AsBytesHexString(x) ?? string.Empty;

                return hexEncoded;
            }

            // obj is null or DBNull here, so this interpolation gives either an empty string or
            // DBNull's own text.
            return $"{obj}";
        }

        var s         = obj as string;
        // True only for a string value that is empty. Numeric branches turn such a value into NULL
        // instead of failing in Convert.
        var testEmpty = s is not null && s.IsNullOrEmpty();

        {
            switch (columnType.Type)
            {
                case ColumnType.UI1:
                case ColumnType.I1:
                case ColumnType.I2:
                case ColumnType.UI2:
                case ColumnType.I3:
                case ColumnType.UI3:
                case ColumnType.I4:
                case ColumnType.UI4:
                case ColumnType.I8:
                case ColumnType.YEAR:
                {
                    // A TimeSpan in an integer column is written as whole seconds, truncated; 90.7
                    // seconds gives "90".
                    if (obj is TimeSpan t)
                    {
                        return ((int)t.TotalSeconds).ToString();
                    }

                    if (!testEmpty)
                    {
                        return Convert.ToInt64(obj).ToString();
                    }

                    return "NULL";
                }

                // BigInt is converted as unsigned, so values above Int64.MaxValue produced by
                // RandomUnsignedInteger(8) print correctly.
                case ColumnType.UI8:
                {
                    if (!testEmpty)
                    {
                        return Convert.ToUInt64(obj).ToString();
                    }

                    return "NULL";
                }

                case ColumnType.FLOAT_binprecision:
                case ColumnType.DECIMAL:
                case ColumnType.DOUBLE:
                    {
                        if (!testEmpty)
                        {
                            // Replacing ',' with '.' undoes cultures that use a decimal comma;
                            // 12,5 becomes 12.5. Money is not in this list and falls through to
                            // the default escape.
                            return obj.ToString()!.Replace(',', '.');
                        }

                        return "NULL";
                    }

                case ColumnType.DATETIME:
                case ColumnType.DATETIME2_mssql:
                case ColumnType.TIMESTAMP_WITH_TZ:
                case ColumnType.TIMESTAMP:
                case ColumnType.SMALLDATETIME_mssql:
                    {
                        return obj.ToSqlDateTime(columnType.Precision, 1, 9999);
                    }

                case ColumnType.DATE:
                    return obj.ToSqlDate();

                case ColumnType.TIME:
                    return obj.ToSqlTime(7);

                case ColumnType.CHAR:
                case ColumnType.RAW_ora:
                case ColumnType.SET_mysql:
                case ColumnType.ENUM:
                case ColumnType.TEXT:
                case ColumnType.NTEXT:
                case ColumnType.NCHAR:
                case ColumnType.VARCHAR:
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.HIERARCHYID:
                case ColumnType.GEOMETRY:
                case ColumnType.GEOGRAPHY:
                case ColumnType.JSON:
                case ColumnType.AssemblyType:
                case ColumnType.UserDefinedType:
                    {
                        // A byte array in a text column is written as \x followed by lowercase hex
                        // pairs, then escaped by the engine; bytes {1, 255} become \x01ff before
                        // escaping.
                        if (obj is byte[] inBytes)
                        {
                            var escapedNewString = engine.Escape("\\x" + string.Concat(inBytes.Select(x => x.ToString("x2"))));

                            return escapedNewString ?? string.Empty;
                        }
                        else
                        {
                            var escapedNewString = engine.Escape($"{obj}");

                            return escapedNewString ?? string.Empty;
                        }
                    }
                // Bit accepts a string parsed by Convert.ToBoolean, or any number; every non-zero
                // number, including the negative ones from RandomSignedInteger(1), becomes "1".
                case ColumnType.BIT:
                {
                    if (obj is string val)
                    {
                        return Convert.ToBoolean(val) ? "1" : "0";
                    }

                    if (Convert.ToInt32(obj) == 0)
                        return "0";

                    return "1";
                }
                // The true and false literals are looked up from the resource table rather than
                // written inline.
                case ColumnType.BOOLEAN:
                {
                    return Convert.ToBoolean(obj)
                               ? ResourceStrings.GetString(-1948803350)
                               : ResourceStrings.GetString(-1948780707);
                }
                case ColumnType.BINARY:
                case ColumnType.VARBINARY:
                case ColumnType.BLOB:
                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.MEDIUMBLOB_mysql:
                case ColumnType.LONGBLOB_mysql:
                case ColumnType.SQLVARIANT:
                case ColumnType.Unknown:
                    {
                        // Helper.AsBytes supplies the bytes, which are hex-encoded; Postgres gets
                        // the \x prefix here too.
                        var bytes = Helper.AsBytes(obj);

                        var hexEncoded = engine.Type == EngineType.Postgres
                                             ? @"\x" + Util.Helper.AsBytesHexString(bytes)
                                             : Helper.AsBytesHexString(bytes) ?? string.Empty;

                        return hexEncoded;
                    }
                case ColumnType.GUID:
                        return $"{Util.Helper.ToGuid(obj)}";

                default:
                    return engine.Escape($"{obj}") ?? string.Empty;
            }
        }
    }

    internal static string RandomString(int length)
    {
        return Helper.RandomString(length, false);
    }

    /// <summary>
    /// Limits value to the inclusive range [left, right]; for example, ClampInt(20, 0, 15) returns
    /// 15.
    /// </summary>
    internal static int ClampInt(int value, int left, int right)
    {
        if (value < left)
            return left;
        if (value > right)
            return right;

        return value;
    }

    /// <summary>
    /// The returned value keeps roughly plimit minus slimit integer digits and slimit decimals,
    /// each limit capped at 15 to stay within double precision. For example, (10, 2) gives scale 2
    /// and 8 integer digits, so a draw of 0.123456789 becomes 12345678.9 and then 12345678.9 after
    /// rounding to two places. The sign is then flipped with probability one half. If slimit
    /// exceeds plimit, the exponent is negative and the value stays below 1.
    /// </summary>
    internal static double RandomDecimal(int plimit, int slimit)
    {
        const int SCALE_MAX = 15;
        const int PRECISION_MAX = 15;

        var scale = ClampInt(slimit, 0, SCALE_MAX);
        var precision = ClampInt(plimit, 0, PRECISION_MAX) - scale;

        var v = Helper.RandomGenerator.NextDouble();
        v *= Math.Pow(10, precision);
        v = Math.Round(v, scale, MidpointRounding.ToZero);

        if (Helper.RandomGenerator.NextDouble() > 0.5)
            v *= -1;

        return v;
    }

    internal static byte[] RandomBinary(int length)
    {
        var bytes = Helper.RandomBytes(length);

        return bytes;
    }

    /// <summary>
    /// Draws from the full two's-complement range for a width of 1, 2, 3, 4 or 8 bytes. Any other
    /// size makes the switch throw.
    /// </summary>
    internal static long RandomSignedInteger(int size)
    {
        var left = size switch
                       {
                           1 => sbyte.MinValue,
                           2 => Int16.MinValue,
                           3 => -8_388_608,
                           4 => Int32.MinValue,
                           8 => Int64.MinValue
                       };

        // NextInt64 excludes its upper bound, so right = -left covers the whole range; for size 1
        // this is NextInt64(-128, 128), which gives -128 through 127. For size 8, -left would
        // overflow, so right becomes Int64.MaxValue.
        var right = size < 8 ? -left : -(left + 1);

        var rangeValue = Helper.RandomGenerator.NextInt64(left, right);

        // With size 8 the upper bound Int64.MaxValue is excluded, so a random 0 or 1 is added to
        // let the top value occur.
        if (size == 8)
        {
            if (right > 0)
            {
                rangeValue += Helper.RandomGenerator.NextInt64(0, 2);
            }
        }

        return rangeValue;
    }

    /// <summary>
    /// For sizes below 8, the upper bound is raised by one because NextInt64 excludes it; size 1
    /// draws from 0 through 255.
    /// </summary>
    internal static ulong RandomUnsignedInteger(int size)
    {
        var right = size switch
                       {
                           1 => byte.MaxValue,
                           2 => UInt16.MaxValue,
                           3 => 16_777_215,
                           4 => UInt32.MaxValue,
                           8 => Int64.MaxValue
                       };

        if (size < 8)
            right++;

        var rangeValue = (ulong)(Helper.RandomGenerator.NextInt64(0, right));

        if (size == 8)
        {
            // NextInt64 cannot exceed Int64.MaxValue, so for 8 bytes the draw is tripled and a
            // random 0 or 1 is added to reach into the unsigned upper half.
            rangeValue += rangeValue * 2 + (ulong)(Helper.RandomGenerator.NextInt64(0, 2));
        }

        return rangeValue;
    }

    /// <summary>
    /// Returns a moment 0 to 4999 days before now, truncated to whole seconds; its Kind is
    /// Unspecified.
    /// </summary>
    internal static DateTime RandomRecentDate()
    {
        var count = Helper.RandomGenerator.Next(5_000);
        var days  = -count;
        var v2    = DateTime.Now.AddDays(days);

        return new DateTime(v2.Year, v2.Month, v2.Day, v2.Hour, v2.Minute, v2.Second);
    }

    /// <summary>
    /// Returns a moment 0 to 4999 seconds before now and keeps sub-second ticks. It is used for
    /// Time columns.
    /// </summary>
    internal static DateTime RandomRecentDateTime()
    {
        var count = Helper.RandomGenerator.Next(5_000);
        var v2    = DateTime.Now.AddSeconds(-count);
        return v2;
    }

    /// <summary>
    /// Builds a JSON value by placing random strings of 20, 20, 10 and 50 characters between
    /// resource-table fragments.
    /// </summary>
    internal static string RandomPersonLine()
    {
        return $"{ResourceStrings.GetString(-1948780719)}{RandomString(20)}{ResourceStrings.GetString(-1948780680)}{RandomString(20)}{ResourceStrings.GetString(-1948780704)}{RandomString(10)}{ResourceStrings.GetString(-1948780795)}{RandomString(50)}{ResourceStrings.GetString(-1948780758)}";
    }

    /// <summary>
    /// Builds the Xml and JsonB value by placing random strings of 20, 10, 10 and 10 characters
    /// between resource-table fragments.
    /// </summary>
    internal static string RandomLongText()
    {
        return $"{ResourceStrings.GetString(-1948781359)}{RandomString(20)}{ResourceStrings.GetString(-1948781415)}{RandomString(10)}{ResourceStrings.GetString(-1948781486)}{RandomString(10)}{ResourceStrings.GetString(-1948781545)}{RandomString(10)}{ResourceStrings.GetString(-1948781089)}";
    }

    /// <summary>
    /// Separator ends every INSERT statement, and MaxLength further caps the length of long text
    /// and binary values in SqlValue.
    /// </summary>
    public sealed record JoinOptions(string Separator = ";", int MaxLength = int.MaxValue);
}
