/*
 * Implements the MySQL dialect: backtick-quoted identifiers of at most 64 characters,
 * backslash-aware string escaping, no schemas, and views readable as tables. SanitizedDataType
 * maps column types from any source engine onto MySQL types, often by rewriting the type and
 * re-running itself, and uses server version information from attributes where a feature depends
 * on it. ParseDefaultValue and DefaultValueString read column defaults from metadata text and
 * write them back, sharing the zero-date and CURRENT_TIMESTAMP conventions, while SqlValue renders
 * literal values. ValidateRowSize sums StorageBytes estimates against a 65,535-byte row limit.
 * MariaDbEngine derives from this class and overrides the type mapping.
 */
using Meta.Interfaces;
using System;
using System.Collections.Frozen;
using System.Data.Common;
using System.Linq;
using Util;
using Util.Extensions;

namespace Meta.Engines
{
    public class MySqlEngine : BaseEngine
    {
        /// <summary>
        /// https://mariadb.com/kb/en/library/data-type-storage-requirements/
        /// </summary>
        private readonly FrozenSet<ColumnType> defaultUnsupported = new[]
        {
            ColumnType.GEOMETRY,
            ColumnType.TINYBLOB_mysql,
            ColumnType.TINYTEXT_mysql,
            ColumnType.MEDIUMBLOB_mysql,
            ColumnType.MEDIUMTEXT_mysql,
            ColumnType.LONGBLOB_mysql,
            ColumnType.LONGTEXT_mysql,
            ColumnType.BLOB,
            ColumnType.BINARY,
            ColumnType.VARBINARY,
            ColumnType.JSON,
            ColumnType.TEXT,
            ColumnType.NTEXT,
        }.ToFrozenSet();

        /// <summary>
        /// https://mariadb.com/kb/en/library/string-data-types/
        /// </summary>
        private readonly FrozenSet<ColumnType> nonIndexableTypes = new[]
        {
            ColumnType.TINYBLOB_mysql,
            ColumnType.BLOB,
            ColumnType.MEDIUMBLOB_mysql,
            ColumnType.LONGBLOB_mysql,
            ColumnType.TINYTEXT_mysql,
            ColumnType.MEDIUMTEXT_mysql,
            ColumnType.TEXT,
            ColumnType.NTEXT,
            ColumnType.LONGTEXT_mysql,
        }.ToFrozenSet();

        public MySqlEngine()
        {
        }

        /// <summary>
        /// Builds the name as ai_ followed by the table identifier and cuts it to
        /// MaxIdentifierLength; a 70-character identifier gives 73 characters, which are truncated
        /// to 64.
        /// </summary>
        public string AutoIncrementIndexName(QualifiedName tableName)
        {
            string x = "ai_" + tableName.ToIdentifierString();
            if (x.Length <= MaxIdentifierLength)
                return x;

            return x.Substring(0, MaxIdentifierLength);
        }

        public override EngineType Type => EngineType.MySQL;

        public override QuoteEscape? EscapeMode => QuoteEscape.Backslash;

        public override char ClosingDelimiter => '`';

        public override char OpeningDelimiter => '`';

        public override int MaxIdentifierLength => 64;

        public override bool CanReadViewsAsTables => true;

        public override bool SupportsSchemas => false;

        public override bool SupportsCommentsCreation => true;

        public FrozenSet<ColumnType> DefaultUnsupported => defaultUnsupported;

        public override FrozenSet<ColumnType> NonIndexableTypes => nonIndexableTypes;

        /// <summary>
        /// Backslashes in the base result are doubled because MySQL reads a backslash inside a
        /// string literal as an escape.
        /// </summary>
        public override string? Escape(string? value) =>
            base.Escape(value)?.ReplaceSimple(@"\", @"\\");

        /// <summary>
        /// Recursive calls pass c, so they switch on the rewritten type. Each recursion moves to a
        /// case that does not lead back, and the longest chain is RAW to BINARY to VARBINARY to
        /// LONGBLOB.
        /// </summary>
        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null)
        {
            ColumnDataType c = new ColumnDataType(EngineType.MySQL).Use(dataType);

            switch (dataType.ColumnType)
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
                case ColumnType.UI8:
                case ColumnType.YEAR:
                    c.ClearSizes();
                    break;

                case ColumnType.BOOLEAN:
                    c.ColumnType = ColumnType.I1;
                    // BOOLEAN is rewritten to I1 and re-run so the integer case clears its sizes.
                    c = SanitizedDataType(c, attributes);
                    break;

                case ColumnType.DECIMAL:
                    c.PrecisionLimit(65);
                    c.ScaleLimitToPrecision();
                    c.ScaleLimit(0, 30);
                    break;

                case ColumnType.FLOAT:
                case ColumnType.FLOAT_binprecision:
                    // A binary precision of 25 or more needs double storage, so FLOAT(25) or
                    // FLOAT(53) is re-run as DOUBLE, while FLOAT(24) stays FLOAT; both end with no
                    // sizes. StorageBytes uses the same 24/25 split.
                    if (c.Precision >= 25)
                    {
                        c.ColumnType = ColumnType.DOUBLE;
                        c = SanitizedDataType(c, attributes);
                    }
                    else
                    {
                        c.ColumnType = ColumnType.FLOAT;
                        c.ClearSizes();
                    }
                    break;

                case ColumnType.DOUBLE:
                    c.ClearSizes();
                    break;

                case ColumnType.MONEY_FRAC4:
                case ColumnType.MONEY_FRAC2:
                case ColumnType.SMALLMONEY_mssql:
                    // Money types, and the interval types below, are replaced entirely by the base
                    // ColumnDefaultMapping result.
                    c = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.TIME:
                    // TimePrecision reads c when it is called, so in the DATETIME case the type is
                    // switched before the precision is set; the scale is left as it came.
                    c.Precision = TimePrecision();
                    break;

                case ColumnType.DATETIME:
                case ColumnType.DATETIME2_mssql:
                case ColumnType.SMALLDATETIME_mssql:
                    c.ColumnType = ColumnType.DATETIME;
                    c.Precision = TimePrecision();
                    break;

                case ColumnType.TIMESTAMP:
                case ColumnType.TIMESTAMP_WITH_TZ:
                    c.ColumnType = ColumnType.DATETIME;
                    // Re-run as DATETIME so that the version-dependent precision rule applies.
                    c = SanitizedDataType(c, attributes);
                    break;

                case ColumnType.TIMESPAN:
                case ColumnType.INTERVAL:
                    c = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.CHAR:
                case ColumnType.NCHAR:
                    // CHAR or NCHAR longer than 255 becomes NTEXT with no sizes.
                    if (c.PrecisionIsLarger(255))
                    {
                        c.ColumnType = ColumnType.NTEXT;
                        c.ClearSizes();
                    }
                    break;

                case ColumnType.VARCHAR:
                case ColumnType.NVARCHAR:
                    // Lengths above 16383, or above 255 when attributes report a major version
                    // below 5, become NTEXT; null attributes make the version comparison false.
                    // VARCHAR(20000) yields NTEXT, while VARCHAR(300) stays VARCHAR unless the
                    // major version is below 5.
                    if (c.PrecisionIsLarger(16383) || ((attributes?.MajorVersion < 5) && c.PrecisionIsLarger(255)))
                    {
                        c.ColumnType = ColumnType.NTEXT;
                        c.ClearSizes();
                    }
                    break;

                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.TEXT:
                case ColumnType.LONGTEXT_mysql:
                case ColumnType.NTEXT:
                case ColumnType.CITEXT:
                case ColumnType.SQLVARIANT:
                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                case ColumnType.XML:
                case ColumnType.LONG_ora:
                case ColumnType.HSTORE_pg:
                    // Large text and types with no listed MySQL counterpart, such as SQLVARIANT,
                    // geometry and XML, all become LONGTEXT without sizes.
                    c.ColumnType = ColumnType.LONGTEXT_mysql;
                    c.ClearSizes();
                    break;

                case ColumnType.GUID:
                    // GUIDs become BINARY(16) with their default dropped; the BINARY re-run leaves
                    // them as they are because 16 is not above 255.
                    c.ColumnType = ColumnType.BINARY;
                    c.Precision = 16;
                    c.DefaultValue = null;
                    c = SanitizedDataType(c, attributes);
                    break;

                case ColumnType.HIERARCHYID:
                    c.ColumnType = ColumnType.VARCHAR;
                    c.Precision = 255;
                    c = SanitizedDataType(c, attributes);
                    break;

                case ColumnType.ROWID_ora:
                case ColumnType.UROWID_ora:
                    // Row ids become CHAR(18) with scale -1; since 18 is under the 255 CHAR limit,
                    // the re-run changes nothing further.
                    c.ColumnType = ColumnType.CHAR;
                    c.Precision = 18;
                    c.Scale = -1;
                    c = SanitizedDataType(c, attributes);
                    break;

                case ColumnType.CIDR_pg:
                case ColumnType.INET_pg:
                case ColumnType.MACADDR_pg:
                    c.ColumnType = ColumnType.VARCHAR;
                    c.Precision = 50;
                    c = SanitizedDataType(c, attributes);
                    break;

                case ColumnType.BINARY:
                    // BINARY(300) becomes VARBINARY(300) and then goes through the VARBINARY
                    // length rule, which moves it on to LONGBLOB only for a major version below 5.
                    if (c.PrecisionIsLarger(255))
                    {
                        c.ColumnType = ColumnType.VARBINARY;
                        c = SanitizedDataType(c, attributes);
                    }
                    break;

                case ColumnType.VARBINARY:
                    // Lengths above 16383, or above 255 on a major version below 5, become
                    // LONGBLOB, whose case then clears the sizes.
                    if (c.PrecisionIsLarger(16383) || ((attributes?.MajorVersion < 5) && c.PrecisionIsLarger(255)))
                    {
                        c.ColumnType = ColumnType.LONGBLOB_mysql;
                        c = SanitizedDataType(c, attributes);
                    }
                    break;

                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.IMAGE_mssql:
                case ColumnType.BLOB:
                case ColumnType.LONGBLOB_mysql:
                case ColumnType.TIMESTAMP_BIN:
                case ColumnType.LONG_RAW_ora:
                case ColumnType.OID_pg:
                case ColumnType.UserDefinedType:
                    c.ColumnType = ColumnType.LONGBLOB_mysql;
                    c.ClearSizes();
                    break;

                case ColumnType.RAW_ora:
                    c.ColumnType = ColumnType.BINARY;
                    c = SanitizedDataType(c, attributes);
                    break;

                case ColumnType.JSON:
                case ColumnType.JSONB:
                    // Native JSON is chosen only when attributes confirm version 5.7.8 or later;
                    // null attributes mean LONGTEXT.
                    c.ColumnType = attributes?.VersionAtLeast("5.7.8") ?? false ? ColumnType.JSON : ColumnType.LONGTEXT_mysql;
                    c.ClearSizes();
                    break;

                case ColumnType.VARBIT:
                    c.ColumnType = ColumnType.BINARY;
                    // The bit count is rounded up to whole bytes: 10 bits gives ceil(1.25) = 2, 16
                    // bits gives 2, and 17 bits gives 3.
                    c.Precision = (int)Math.Ceiling(c.Precision / (double)8);
                    break;

                case ColumnType.ENUM:
                    c.ColumnType = ColumnType.ENUM;
                    break;

                case ColumnType.SET_mysql:
                    c.ColumnType = ColumnType.SET_mysql;
                    break;
            }

            // A resulting type whose Format is Unknown is marked Unknown; types with no case above
            // keep their incoming type and sizes.
            if (c.Format == Meta.Model.DataTypeSizeFormat.Unknown)
                c.ColumnType = ColumnType.Unknown;

            return c;

            // Returns -1 when attributes are null or the version is below 5.6.0; otherwise it
            // returns c's current precision passed through Limit(-1, 6).
            int TimePrecision()
            {
                if (attributes?.VersionAtLeast("5.6.0") != true)
                    return -1;
                return c.Precision.Limit(-1, 6);
            }
        }

        /// <summary>
        /// Null, blank or the text NULL give a fresh DefaultValue with nothing set.
        /// </summary>
        public override DefaultValue ParseDefaultValue(string? value, ColumnType columnType)
        {
            DefaultValue dValue = new DefaultValue(this);
            if (value is null || value.IsNullOrWhiteSpace() || value.EqualsSimple("NULL"))
                return dValue;

            // Arms are tried in order, so NOW() and the all-zero datetime drop the literal even
            // for BINARY columns, and only other BINARY defaults become empty.
            dValue.LiteralString = value switch
            {
                @"NOW()"                            => default,
                "0000-00-00 00:00:00"               => default,
                _ when columnType == ColumnType.BINARY   => string.Empty, // information_schema returns a default of 0 for BINARY type; assume no default was written.
                _                                   => value,
            };

            // The kind is set from the raw text. CURRENT_TIMESTAMP, and anything starting with it
            // such as CURRENT_TIMESTAMP(6), becomes CurrentDateTime. The three listed dates become
            // MinDate; two of them are exactly what DefaultValueString writes back for MinDate.
            if (value.EqualsSimple("CURRENT_TIMESTAMP"))
                dValue.Type = Meta.DefaultValueType.CurrentDateTime;
            else if (value.StartsWithSimple("CURRENT_TIMESTAMP"))
                dValue.Type = Meta.DefaultValueType.CurrentDateTime;
            else if (value.EqualsAnySimple(new[] { "0000-00-00 00:00:00", "0000-00-00", "1999-12-31 00:00:00" }))
                dValue.Type = Meta.DefaultValueType.MinDate;

            return dValue;
        }

        public override string? DefaultValueString(IDefaultValue defaultValue, ColumnType columnType)
        {
            // Types in DefaultUnsupported get an empty string, meaning no default, before the kind
            // is looked at.
            if (DefaultUnsupported.Contains(columnType))
                return string.Empty;

            // None, CurrentDate, CurrentTime, Guid and User yield an empty string, and literals go
            // through SanitizedLiteralValue. Both current-timestamp kinds become
            // CURRENT_TIMESTAMP. MinDate is written only for DATE and DATETIME, using dates that
            // ParseDefaultValue reads back as MinDate. Unlisted kinds return the raw literal text.
            return defaultValue.Type switch
            {
                DefaultValueType.None                   => string.Empty,
                DefaultValueType.CurrentDate            => string.Empty,
                DefaultValueType.CurrentTime            => string.Empty,
                DefaultValueType.Guid                   => string.Empty,
                DefaultValueType.User                   => string.Empty,
                DefaultValueType.LiteralString          => BaseEngine.SanitizedLiteralValue(defaultValue.LiteralString),
                DefaultValueType.CurrentDateTime        => "CURRENT_TIMESTAMP",
                DefaultValueType.CurrentDateTimeUtc     => "CURRENT_TIMESTAMP",
                DefaultValueType.MinDate                => columnType switch
                                                            {
                                                                ColumnType.DATE         => "'0000-00-00'",
                                                                ColumnType.DATETIME     => "'1999-12-31 00:00:00'",
                                                                _                       => string.Empty,
                                                            },
                _                                       => defaultValue.LiteralString,
            };
        }

        /// <summary>
        /// https://mysqlconnector.net/overview/mapping-rules/
        /// </summary>
        public override string? SqlValue(SimpleDataType dataType, bool notNull, object? value)
        {
            // Null values are handed to the base implementation unchanged.
            if (value.IsDbNull())
                return base.SqlValue(dataType, notNull, value);

            return dataType.Type switch
            {
                ColumnType.BIT                  => value is ulong v ? @"b'" + System.Convert.ToString((long)v, 2) + @"'" : base.SqlValue(dataType, notNull, value),
                ColumnType.BINARY or
                ColumnType.VARBINARY or
                ColumnType.BLOB or
                ColumnType.TINYBLOB_mysql or
                ColumnType.MEDIUMBLOB_mysql or
                ColumnType.LONGBLOB_mysql       => Util.Helper.AsBytes(value) is { Length: > 0 } b
                                                            ? @"0x" + Util.Helper.AsBytesHexString(b)
                                                            : @"''",
                ColumnType.VARBIT or
                ColumnType.BOOLEAN or
                ColumnType.VARBINARYMAX_mssql or
                ColumnType.IMAGE_mssql          => base.SqlValue(dataType, notNull, value),
                ColumnType.GEOGRAPHY or
                ColumnType.GEOMETRY             => $"/* {value} */",
                _                               => base.SqlValue(dataType, notNull, value),
            };
        }

        /// <summary>
        /// Identifiers keep any leading whitespace and lose only trailing whitespace.
        /// </summary>
        protected override string SanitizedIdentifierText(string name, MetadataObjectType? metaType = null) =>
            name.TrimEnd();

        /// <summary>
        /// Returns null when the list is empty or the row fits; otherwise it returns the message as
        /// soon as the running total passes 65,535. Three VARCHAR(30000) columns add 30002 each,
        /// and the third pushes the total to 90006. Types StorageBytes does not list count as 0.
        /// </summary>
        public static string? ValidateRowSize(SimpleDataType[] dataTypes)
        {
            if (dataTypes.IsEmpty())
                return null;

            int size = 0;
            foreach (SimpleDataType dataType in dataTypes)
            {
                size += StorageBytes(dataType.Type, dataType.Precision, dataType.Scale);
                if (size > 65_535)
                    return "The row size limit of 65,535 bytes has been exceeded.  See  https://dev.mysql.com/doc/refman/5.7/en/column-count-limit.html ";
            }

            return null;
        }

        /// <summary>
        /// Approximates the bytes a column takes from its type and sizes; the precision of
        /// character and binary types counts as bytes one for one.
        /// </summary>
        internal static int StorageBytes(ColumnType columnType, int precision, int scale)
        {
            switch (columnType)
            {
                case ColumnType.UI1:
                case ColumnType.I1:
                case ColumnType.BIT:
                    return 1;

                case ColumnType.I2:
                case ColumnType.UI2:
                    return 2;

                case ColumnType.I3:
                case ColumnType.UI3:
                    return 3;

                case ColumnType.I4:
                case ColumnType.UI4:
                    return 4;

                case ColumnType.I8:
                case ColumnType.UI8:
                    return 8;

                case ColumnType.FLOAT:
                    return precision > 24 ? 8 : 4;

                case ColumnType.DOUBLE:
                    return 8;

                case ColumnType.DECIMAL:
                {
                    // Digits are split into groups of nine costing 4 bytes each, with leftover
                    // digits costing half a byte each, rounded up; decimal arithmetic keeps the
                    // division from truncating early. For DECIMAL(20,5), the 15 integer digits
                    // give 4 + ceil(6/2) = 7 bytes and the 5 fraction digits give ceil(2.5) = 3,
                    // for a total of 10.
                    decimal integerDigits = precision - scale;
                    int integerBytes = (int)Math.Floor(integerDigits / 9) * 4 + (int)Math.Ceiling(integerDigits % 9 / 2);
                    decimal fractionDigits = scale;
                    int fractionBytes = (int)Math.Floor(fractionDigits / 9) * 4;
                    fractionBytes += (int)Math.Ceiling(fractionDigits % 9 / 2);
                    return integerBytes + fractionBytes;
                }

                case ColumnType.DATE:
                    return 3;

                case ColumnType.DATETIME:
                    return 8;

                case ColumnType.TIMESTAMP:
                    return 4;

                case ColumnType.TIME:
                    return 3;

                case ColumnType.YEAR:
                    return 1;

                case ColumnType.CHAR:
                case ColumnType.NCHAR:
                case ColumnType.BINARY:
                    return precision;

                case ColumnType.VARCHAR:
                case ColumnType.NVARCHAR:
                case ColumnType.VARBINARY:
                    // Variable-length types add a length prefix, so VARCHAR(255) counts 256 bytes
                    // and VARCHAR(256) counts 258.
                    return precision + LengthPrefixBytes(precision);

                // Text, blob and JSON columns count a fixed amount regardless of their declared
                // length.
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.TINYBLOB_mysql:
                case ColumnType.JSON:
                    return 9;

                case ColumnType.TEXT:
                case ColumnType.NTEXT:
                case ColumnType.BLOB:
                    return 10;

                case ColumnType.MEDIUMTEXT_mysql:
                case ColumnType.MEDIUMBLOB_mysql:
                    return 11;

                case ColumnType.LONGTEXT_mysql:
                case ColumnType.LONGBLOB_mysql:
                    return 12;

                case ColumnType.ENUM:
                    return 2;

                case ColumnType.SET_mysql:
                    return 8;

                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                    return 4;

                // Unlisted types, such as GUID, add nothing to the row size.
                default:
                    return 0;
            }
        }

        /// <summary>
        /// Lengths up to 255 need one prefix byte, and longer ones need two.
        /// </summary>
        internal static int LengthPrefixBytes(int length) =>
            length <= 255 ? 1 : 2;
    }
}
