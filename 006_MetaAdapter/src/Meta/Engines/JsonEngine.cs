/*
 * Describes a JSON target for the engine framework: identifiers are wrapped in double quotes, and
 * schemas and table creation are reported as unsupported. SanitizedDataType collapses every source
 * column type into one of three value kinds, DOUBLE, NTEXT or BOOLEAN, or marks it Unknown.
 * SqlValue then renders a value according to that reduced type. Callers therefore need to sanitize
 * a column's type before asking for its values, since SqlValue throws for any other type.
 */
using Meta.Interfaces;
using System;
using System.Data.Common;
using Util;

namespace Meta.Engines
{
    public class JsonEngine : BaseEngine
    {
        public JsonEngine()
        {

        }

        public override bool SupportsSchemas => false;

        public override bool CanCreateTables => false;

        public override char ClosingDelimiter => '"';

        public override char OpeningDelimiter => '"';

        /// <summary>
        /// After base escaping, each backslash is doubled because JSON strings treat a backslash as
        /// an escape; a lone backslash in the base result becomes two.
        /// </summary>
        public override string? Escape(string? value) =>
            base.Escape(value)?.Replace(@"\", @"\\");

        public override EngineType Type => EngineType.Json;

        /// <summary>
        /// int.MaxValue makes any length check against this value pass, so no identifier is too
        /// long for this engine.
        /// </summary>
        public override int MaxIdentifierLength => int.MaxValue;

        /// <summary>
        /// The switch reads the input's type, not c's, so the original column decides the case; c
        /// is a ColumnDataType for this engine filled from the input through Use.
        /// </summary>
        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null)
        {
            ColumnDataType c = new ColumnDataType(Type).Use(dataType);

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
                case ColumnType.FLOAT:
                case ColumnType.FLOAT_binprecision:
                case ColumnType.DOUBLE:
                case ColumnType.DECIMAL:
                case ColumnType.MONEY_FRAC4:
                case ColumnType.MONEY_FRAC2:
                case ColumnType.SMALLMONEY_mssql:
                    // Every numeric kind becomes DOUBLE; the precision and scale that Use put on c
                    // are left in place here, unlike in the text and boolean branches.
                    c.ColumnType = ColumnType.DOUBLE;
                    break;

                case ColumnType.TIME:
                case ColumnType.TIMESPAN:
                case ColumnType.DATE:
                case ColumnType.DATETIME:
                case ColumnType.DATETIME2_mssql:
                case ColumnType.TIMESTAMP:
                case ColumnType.SMALLDATETIME_mssql:
                case ColumnType.CHAR:
                case ColumnType.VARCHAR:
                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.NCHAR:
                case ColumnType.NVARCHAR:
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.TEXT:
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.MEDIUMTEXT_mysql:
                case ColumnType.LONGTEXT_mysql:
                case ColumnType.NTEXT:
                case ColumnType.VARBIT:
                case ColumnType.BINARY:
                case ColumnType.VARBINARY:
                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.IMAGE_mssql:
                case ColumnType.BLOB:
                case ColumnType.TINYBLOB_mysql:
                case ColumnType.MEDIUMBLOB_mysql:
                case ColumnType.LONGBLOB_mysql:
                case ColumnType.TIMESTAMP_BIN:
                case ColumnType.CITEXT:
                case ColumnType.GUID:
                case ColumnType.HIERARCHYID:
                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                case ColumnType.XML:
                case ColumnType.JSON:
                case ColumnType.JSONB:
                case ColumnType.ENUM:
                case ColumnType.SET_mysql:
                case ColumnType.LONG_ora:
                case ColumnType.RAW_ora:
                case ColumnType.LONG_RAW_ora:
                case ColumnType.INTERVAL:
                case ColumnType.CIDR_pg:
                case ColumnType.INET_pg:
                case ColumnType.MACADDR_pg:
                case ColumnType.HSTORE_pg:
                case ColumnType.UserDefinedType:
                    // Dates, times, strings, binaries and structured types are all carried as
                    // text, with sizes cleared so no length limit is passed on.
                    c.ColumnType = ColumnType.NTEXT;
                    c.ClearSizes();
                    break;

                case ColumnType.BIT:
                case ColumnType.BOOLEAN:
                    c.ColumnType = ColumnType.BOOLEAN;
                    c.ClearSizes();
                    break;

                // Row identifiers become text but keep a fixed precision of 18 and a scale of -1
                // instead of having their sizes cleared.
                case ColumnType.ROWID_ora:
                case ColumnType.UROWID_ora:
                    c.ColumnType = ColumnType.NTEXT;
                    c.Precision = 18;
                    c.Scale = -1;
                    break;

                // Any type not listed also becomes NTEXT, but its sizes are kept.
                default:
                    c.ColumnType = ColumnType.NTEXT;
                    break;
            }

            // If the resulting type's Format is Unknown, the column is marked Unknown, and
            // SqlValue throws for non-null values of such a column.
            if (c.Format == Meta.Model.DataTypeSizeFormat.Unknown)
                c.ColumnType = ColumnType.Unknown;

            return c;
        }

        public override string? SqlValue(SimpleDataType dataType, bool notNull, object? value)
        {
            // Null and DBNull both yield SqlNull before the type is checked, so even an Unknown
            // type produces a result for them.
            if (value == null || value is DBNull)
                return SqlNull;

            // DOUBLE uses the invariant culture, so 1.5 is written as 1.5 and never 1,5. NTEXT
            // wraps either a DateTime's DbDateTime(false) text or the JsonEncodedText of
            // ToString() in double quotes; the relaxed encoder still escapes quotes, backslashes
            // and control characters but leaves characters such as < and non-ASCII letters
            // unchanged. BOOLEAN lower-cases ToString(), so true becomes true. Any other type
            // throws SwitchExpressionException.
            return dataType.Type switch
            {
                ColumnType.DOUBLE => System.Convert.ToDouble(value).ToString(System.Globalization.CultureInfo.InvariantCulture),
                ColumnType.NTEXT => value is DateTime x ? @"""" + x.DbDateTime(false) + @"""" : @"""" + System.Text.Json.JsonEncodedText.Encode(value.ToString()!, System.Text.Encodings.Web.JavaScriptEncoder.UnsafeRelaxedJsonEscaping) + @"""",
                ColumnType.BOOLEAN => value.ToString()?.ToLowerInvariant(),
                _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(dataType.Type),
            };
        }
    }
}
