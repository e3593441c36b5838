/*
 * Maps source column types onto the small set of types the XML archive target keeps, and turns row
 * values into the text written into archive cells. SanitizedDataType folds many vendor-specific
 * types into I4, I8, DATETIME, TEXT, NTEXT, BLOB, BOOLEAN or sized character types, and hands
 * money and interval types to the base mapping. SqlValue wraps SanitizeXmlValue, which formats
 * each value by its runtime type and sends strings through EncodeSiardValue from the companion
 * string extensions.
 */
using System;
using Meta.Interfaces;
using Meta.Extensions;
using Util;
using Util.Extensions;
using Meta.FileStorage;
using Meta.Engines;

namespace Meta.Databases.Siard
{
    public class SiardEngine : BaseEngine
    {
        public SiardEngine() : base() { }
        public override EngineType Type => EngineType.Siard;
        public override bool SupportsSchemas => true;
        public override char ClosingDelimiter => '"';
        public override char OpeningDelimiter => '"';
        public override int MaxIdentifierLength => 1000;
        /// <summary>
        /// Doubles single quotes after the base escaping, so O'Brien becomes O''Brien; if the base
        /// call returns null, the ?. operator keeps the result null.
        /// </summary>
        public override string Escape(string value) => base.Escape(value)?.Replace("'", "''");

        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
        {
            // Starts from a copy of the source type built for this engine, so a case below that
            // only clears sizes keeps the source type and its other settings.
            ColumnDataType c = new ColumnDataType(Type).Use(dataType);
            switch (dataType.ColumnType)
            {
                // All integer widths up to four bytes, plus YEAR, widen to I4 with sizes removed;
                // the eight-byte signed and unsigned types go to I8 below.
                case ColumnType.UI1:
                case ColumnType.I1:
                case ColumnType.I2:
                case ColumnType.UI2:
                case ColumnType.I3:
                case ColumnType.UI3:
                case ColumnType.I4:
                case ColumnType.UI4:
                case ColumnType.YEAR:
                    c.ColumnType = ColumnType.I4;
                    c.ClearSizes();
                    break;
                case ColumnType.I8:
                case ColumnType.UI8:
                    c.ColumnType = ColumnType.I8;
                    c.ClearSizes();
                    break;
                case ColumnType.MONEY_FRAC4:
                case ColumnType.MONEY_FRAC2:
                case ColumnType.SMALLMONEY_mssql:
                    c = ColumnDefaultMapping(dataType, attributes);
                    break;
                case ColumnType.FLOAT_binprecision:
                    c.ColumnType = ColumnType.FLOAT;
                    // For this source type the precision is a count of binary digits, and the
                    // Oracle engine helper converts it to a decimal digit count before it is kept.
                    c.Precision = OracleEngine.FromBinaryToDecimalPrecision(c.Precision);
                    break;
                case ColumnType.DATETIME:
                case ColumnType.DATETIME2_mssql:
                case ColumnType.TIMESTAMP:
                case ColumnType.SMALLDATETIME_mssql:
                    c.ColumnType = ColumnType.DATETIME;
                    c.ClearSizes();
                    break;
                case ColumnType.TIME:
                case ColumnType.DATE:
                    c.ClearSizes();
                    break;
                case ColumnType.TIMESTAMP_WITH_TZ:
                    c.ClearSizes();
                    break;
                case ColumnType.TIMESPAN:
                    c.ColumnType = ColumnType.TIMESPAN;
                    break;
                case ColumnType.INTERVAL:
                    c = ColumnDefaultMapping(dataType, attributes);
                    break;
                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.TEXT:
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.MEDIUMTEXT_mysql:
                case ColumnType.LONGTEXT_mysql:
                case ColumnType.CITEXT:
                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                case ColumnType.LONG_ora:
                case ColumnType.CIDR_pg:
                case ColumnType.INET_pg:
                case ColumnType.MACADDR_pg:
                case ColumnType.HSTORE_pg:
                    c.ColumnType = ColumnType.TEXT;
                    c.ClearSizes();
                    break;
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.NTEXT:
                case ColumnType.SQLVARIANT:
                case ColumnType.JSON:
                case ColumnType.JSONB:
                    c.ColumnType = ColumnType.NTEXT;
                    c.ClearSizes();
                    break;
                case ColumnType.XML:
                    c.ClearSizes();
                    break;
                case ColumnType.HIERARCHYID:
                    c.ColumnType = ColumnType.VARCHAR;
                    c.Precision = 892;
                    break;
                // GUIDs become CHAR(38), and for this type alone any default value is dropped.
                case ColumnType.GUID:
                    c.ColumnType = ColumnType.CHAR;
                    c.Precision = 38;
                    c.DefaultValue = null;
                    break;
                case ColumnType.BINARY:
                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.IMAGE_mssql:
                case ColumnType.BLOB:
                case ColumnType.TINYBLOB_mysql:
                case ColumnType.MEDIUMBLOB_mysql:
                case ColumnType.LONGBLOB_mysql:
                case ColumnType.TIMESTAMP_BIN:
                case ColumnType.RAW_ora:
                case ColumnType.LONG_RAW_ora:
                case ColumnType.UserDefinedType:
                    c.ColumnType = ColumnType.BLOB;
                    c.ClearSizes();
                    break;
                case ColumnType.BIT:
                    c.ColumnType = ColumnType.BOOLEAN;
                    c.ClearSizes();
                    break;
                case ColumnType.ENUM:
                case ColumnType.SET_mysql:
                    c.ColumnType = ColumnType.VARCHAR;
                    c.Precision = 255;
                    break;
                // ROWID types become NTEXT with precision 18 and scale -1, unlike the other text
                // mappings, which clear their sizes.
                case ColumnType.ROWID_ora:
                case ColumnType.UROWID_ora:
                    c.ColumnType = ColumnType.NTEXT;
                    c.Precision = 18;
                    c.Scale = -1;
                    break;
                // These types already match the target and keep everything copied from the source.
                case ColumnType.FLOAT:
                case ColumnType.DOUBLE:
                case ColumnType.DECIMAL:
                case ColumnType.CHAR:
                case ColumnType.VARCHAR:
                case ColumnType.NCHAR:
                case ColumnType.NVARCHAR:
                case ColumnType.BOOLEAN:
                case ColumnType.VARBINARY:
                    break;
                // Any type not listed above is marked Unknown rather than passed through.
                default:
                    c.ColumnType = ColumnType.Unknown;
                    break;
            }
            // Even a mapped type ends as Unknown when its Format still equals the default value,
            // so Unknown is the one result callers need to check.
            if (c.Format == default)
                c.ColumnType = ColumnType.Unknown;
            return c;
        }

        public override string SqlValue(SimpleDataType dataType, bool notNull, object value)
        {
            // The SimpleDataType is wrapped in a ColumnDataType for this engine, so
            // SanitizeXmlValue can tell DATE columns and binary columns apart.
            string val = SanitizeXmlValue(value, new(EngineType.Siard, dataType));
            // Nullable columns get the formatted text, or null for a null value; only a null value
            // in a not-null column is replaced by an empty string.
            if (!notNull || val != null)
                return val;
            return string.Empty;
        }

        /// <summary>
        /// Turns one cell value into archive text, and null or DBNull gives null. The arm order
        /// matters: a string in a binary column is still encoded as text, because the string arm
        /// comes before the binary-column check.
        /// </summary>
        public static string SanitizeXmlValue(object value, ColumnDataType colDataType)
        {
            // Numbers use the general G format and any comma is then turned into a dot, so 1,5
            // under a comma-decimal culture becomes 1.5. DateTime gives yyyy-MM-dd for DATE
            // columns and otherwise a T-separated timestamp with two fractional digits.
            // DateTimeOffset is shifted to UTC and ends in Z.
            string v = value switch
            {
                null or DBNull => null,
                bool b => b ? "true" : "false",
                float f => f.ToString("G").Replace(',', '.'),
                double d => d.ToString("G").Replace(',', '.'),
                decimal d => d.ToString("G").Replace(',', '.'),
                TimeSpan ts => ts.ToString("c"),
                DateTime dt => colDataType?.ColumnType == ColumnType.DATE ? dt.ToString("yyyy-MM-dd") : dt.ToString("yyyy-MM-ddTHH:mm:ss.ff"),
                DateTimeOffset dto => dto.UtcDateTime.ToString("yyyy-MM-ddTHH:mm:ss.ffZ"),
                string s => s.EncodeSiardValue().ToString(),
                _ => (value is byte[] || (colDataType is not null && colDataType.ColumnType.IsBinaryOrBlob()))
                    ? Util.Helper.AsBytesHexString(Util.Helper.AsBytes(value))
                    : value.ToString(),
            };
            return v;
        }
    }
}
