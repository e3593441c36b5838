/*
 * Turns a column type from any source engine into one of a small set of types the columnar writer
 * can hold, adjusts it for the engine named as the intermediate, and converts each cell to the CLR
 * value that type expects. SanitizedDataType lets the base engine and any eventual final type pick
 * a type first. A single switch then folds that type into the target set, and a second switch
 * applies rules per intermediate engine, re-running the whole mapping when a rule changes the
 * type. GetValue expects a column type from that folded set; any other type passes the value
 * through untouched. Identifiers are wrapped in double quotes, with embedded quotes doubled.
 */
using System;
using Meta.Extensions;
using Util;
using Util.Extensions;
using lib = Meta;

namespace Meta.Engines
{
    public class ParquetEngine : BaseEngine
    {
        public ParquetEngine() { }

        /// <summary>
        /// Upper bound for decimal scale: the decimal branch passes the smaller of this and the
        /// column's precision to ScaleLimit. DECIMAL(30,29) therefore asks for a scale bound of 27,
        /// while DECIMAL(10,12) asks for 10.
        /// </summary>
        public const int DECIMAL_SCALE_MAX = 27;

        public override bool CanCreateTables { get { return false; } }

        public override bool SupportsSchemas { get { return true; } }

        public override bool IsStreamable => true;

        /// <summary>
        /// The opening and closing delimiters are the same double quote, which is why Escape
        /// doubles that character and no other.
        /// </summary>
        public override char ClosingDelimiter { get { return '\"'; } }

        public override char OpeningDelimiter { get { return '\"'; } }

        /// <summary>
        /// Applies the base escaping first and then doubles each double quote, so a name a"b is
        /// emitted as a""b between the delimiters.
        /// </summary>
        public override string Escape(string value)
        {
            return base.Escape(value).ReplaceSimple("\"", "\"\"");
        }

        public override EngineType Type { get { return EngineType.Parquet; } }

        public override int MaxIdentifierLength
        {
            get { return 255; }
        }

        /// <summary>
        /// Reads from dataType and builds the result in newDataType. Money and INTERVAL types
        /// discard the base result and restart from ColumnDefaultMapping. Every path then goes
        /// through the intermediate-engine rules before returning.
        /// </summary>
        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
        {
            var newDataType = base.SanitizedDataType(dataType, attributes);

            // A known eventual final type overrides the type chosen by the base mapping, so the
            // fold below works on the final target's type rather than the source's. A null
            // attributes or Intermediate leaves this null, and no override happens.
            var sourceEngineType = attributes?.Intermediate?.EventualFinalType ?? null;
            if (!sourceEngineType.IsNullOrDefault())
            {
                newDataType.ColumnType = sourceEngineType!.Value; // target same or unspecified
            }
            // If neither the base mapping nor a final type settled on a type, the incoming
            // column's own type is used, so the fold always has a concrete case to match.
            if (newDataType.ColumnType == ColumnType.Unknown)
            {
                newDataType.ColumnType = dataType.ColumnType;
            }

            // Integers keep their width where the writer has it and widen otherwise: I3 and YEAR
            // become I4, and UI3 becomes UI4. Date-time variants collapse to DATE, TIME, DATETIME
            // or TIMESPAN. Text-like and structured types become NTEXT, binary types become BLOB,
            // and any type not listed also becomes NTEXT.
            switch (newDataType.ColumnType) {
                case ColumnType.I1:
                    newDataType.ColumnType = ColumnType.I1;
                    break;
                case ColumnType.I2:
                    newDataType.ColumnType = ColumnType.I2;
                    break;
                case ColumnType.UI1:
                    newDataType.ColumnType = ColumnType.UI1;
                    break;
                case ColumnType.UI2:
                    newDataType.ColumnType = ColumnType.UI2;
                    break;
                case ColumnType.I3:
                case ColumnType.I4:
                case ColumnType.YEAR:
                    newDataType.ColumnType = ColumnType.I4;
                    break;
                case ColumnType.UI3:
                case ColumnType.UI4:
                    newDataType.ColumnType = ColumnType.UI4;
                    break;
                case ColumnType.I8:
                    newDataType.ColumnType = ColumnType.I8;
                    break;
                case ColumnType.UI8:
                    newDataType.ColumnType = ColumnType.UI8;
                    break;
                case ColumnType.FLOAT_binprecision:
                case ColumnType.FLOAT:
                    newDataType.ColumnType = ColumnType.FLOAT;
                    // Width follows the source precision. FLOAT(24) stays FLOAT while FLOAT(53)
                    // becomes DOUBLE, and a precision of 0 also counts as single precision.
                    newDataType.ColumnType = dataType.Precision <= 24
                        ? ColumnType.FLOAT
                        : ColumnType.DOUBLE;
                    break;
                case ColumnType.DOUBLE:
                    newDataType.ColumnType = ColumnType.DOUBLE;
                    break;
                case ColumnType.DECIMAL:
                    // ---- Decimal ----
                    newDataType.ColumnType = ColumnType.DECIMAL;
                    if (newDataType.Precision > 0) { // Some types don't have decimal precision, eg: XML
                        // The bounds requested are 1 to 38 for precision and 0 to min(27,
                        // precision) for scale. This branch is skipped when precision is 0.
                        newDataType.PrecisionLimit(1, 38);
                        newDataType.ScaleLimit(0, Math.Min(DECIMAL_SCALE_MAX, newDataType.Precision));
                    }

                    // For example, DECIMAL(5,5) becomes DECIMAL(6,5), and a DECIMAL with precision
                    // and scale both 0 leaves as precision 1, scale 0.
                    if (newDataType.Precision == newDataType.Scale) { // BigQuery doesn't like numbers with all post-delimiter values
                        if (newDataType.Precision < 38) newDataType.Precision++;
                        else newDataType.Scale--;
                    }
                    break;
                case ColumnType.MONEY_FRAC2:
                case ColumnType.MONEY_FRAC4:
                case ColumnType.SMALLMONEY_mssql:
                    // stringType like $0.00
                    newDataType = ColumnDefaultMapping(dataType, attributes);
                    break;
                // ---- Date+Time ----
                case ColumnType.TIME:
                    newDataType.ColumnType = ColumnType.TIME;
                    break;
                case ColumnType.DATE:
                    newDataType.ColumnType = ColumnType.DATE;
                    break;
                case ColumnType.SMALLDATETIME_mssql:
                case ColumnType.DATETIME2_mssql:
                case ColumnType.DATETIME:
                case ColumnType.TIMESTAMP:
                case ColumnType.TIMESTAMP_WITH_TZ:
                    // All date-time variants, with or without a time zone, share one DATETIME
                    // type. For this type GetValue turns a DateTimeOffset into its UTC ticks
                    // marked as UTC.
                    newDataType.ColumnType = ColumnType.DATETIME;
                    break;
                case ColumnType.TIMESPAN:
                    newDataType.ColumnType = ColumnType.TIMESPAN;
                    break;
                case ColumnType.INTERVAL:
                    newDataType = ColumnDefaultMapping(dataType, attributes); // parsing timespan is too complicated
                    break;
                // ---- Strings ----
                case ColumnType.MEDIUMTEXT_mysql:
                case ColumnType.NTEXT:
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.TEXT:
                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.LONGTEXT_mysql:
                case ColumnType.CHAR:
                case ColumnType.VARCHAR:
                case ColumnType.NCHAR:
                case ColumnType.NVARCHAR:
                case ColumnType.CITEXT:
                case ColumnType.ENUM:
                case ColumnType.SET_mysql:
                case ColumnType.XML:
                case ColumnType.JSON:
                case ColumnType.JSONB:
                case ColumnType.HIERARCHYID:
                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                case ColumnType.INET_pg:
                case ColumnType.CIDR_pg:
                case ColumnType.MACADDR_pg:
                case ColumnType.HSTORE_pg:
                case ColumnType.LONG_ora:
                case ColumnType.ROWID_ora:
                case ColumnType.UROWID_ora:
                    newDataType.ColumnType = ColumnType.NTEXT;
                    break;
                // ---- Blobs ----
                case ColumnType.VARBIT:
                case ColumnType.BINARY:
                case ColumnType.VARBINARY:
                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.IMAGE_mssql:
                case ColumnType.TIMESTAMP_BIN:
                case ColumnType.BLOB:
                case ColumnType.TINYBLOB_mysql:
                case ColumnType.MEDIUMBLOB_mysql:
                case ColumnType.LONGBLOB_mysql:
                case ColumnType.LONG_RAW_ora:
                case ColumnType.RAW_ora:
                case ColumnType.UserDefinedType:
                    newDataType.ColumnType = ColumnType.BLOB;
                    break;
                // ---- Misc ----
                case ColumnType.BIT:
                case ColumnType.BOOLEAN:
                    newDataType.ColumnType = ColumnType.BOOLEAN;
                    break;
                case ColumnType.GUID:
                    newDataType.ColumnType = ColumnType.GUID;
                    break;
                default:
                    newDataType.ColumnType = ColumnType.NTEXT;
                    break;
            }

            // The second pass is keyed on the intermediate engine. A null attributes or
            // Intermediate matches no case and keeps the folded type. Python, SparkSql, Spanner
            // and Avro also take the folded type unchanged.
            switch (attributes?.Intermediate?.EngineTypeIntermediate) {
                case EngineType.Python:
                case EngineType.SparkSql:
                case EngineType.Spanner:
                case EngineType.Avro:
                    break;

                case EngineType.BigQuery:
                    if (newDataType.ColumnType.IsDateTime()) { // BigQuery supports microseconds, only
                        // Date-time precision is capped at 6, and GUID, which has no counterpart
                        // here, is carried as NTEXT.
                        newDataType.PrecisionLimit(6);
                    } else if (newDataType.ColumnType == ColumnType.GUID) {
                        newDataType.ColumnType = ColumnType.NTEXT;
                    }
                    // Intermediate is non-null here because the switch matched a value read
                    // through it. When the final type is I8 but the folded type is not integral,
                    // the type is forced to I8 and the full mapping runs again on it.
                    if (attributes.Intermediate.EventualFinalType == ColumnType.I8 &&
                        !newDataType.ColumnType.IsNumberIntegral()) {
                        newDataType.ColumnType = ColumnType.I8;
                        newDataType = SanitizedDataType(newDataType, attributes);
                    }
                    break;

                case EngineType.Databricks:
                    switch (newDataType.ColumnType) {
                        // TIME becomes DATETIME, and the mapping re-runs so the new type is folded
                        // and checked against these rules again.
                        case ColumnType.TIME: { // Databricks supports microseconds
                            newDataType.ColumnType = ColumnType.DATETIME;
                            newDataType = SanitizedDataType(newDataType, attributes);
                            break;
                        }
                        // GUID is carried as text, re-running the mapping so NTEXT goes through
                        // the fold and these rules.
                        case ColumnType.GUID:
                            newDataType.ColumnType = ColumnType.NTEXT;
                            newDataType = SanitizedDataType(newDataType, attributes);
                            break;
                    }
                    break;

                // Convert to larger types
                case EngineType.Synapse:
                case EngineType.FabricWarehouse:
                case EngineType.FabricLakehouse:
                case EngineType.SynapseServerless:
                    // These readers get wider types: TIMESPAN and TIME become DATETIME, GUID
                    // becomes NTEXT, and every other type passes through. No re-run follows, so
                    // sizes and precision stay as they were.
                    newDataType.ColumnType = (newDataType.ColumnType switch
                    {
                        ColumnType.TIMESPAN => ColumnType.DATETIME,
                        ColumnType.TIME     => ColumnType.DATETIME,
                        ColumnType.GUID     => ColumnType.NTEXT,
                        _                   => newDataType.ColumnType
                    });
                    break;

                case EngineType.Snowflake:
                    // Only TIME is adjusted, with its fractional precision capped at 6. Every
                    // other type keeps the folded result.
                    if (newDataType.ColumnType == ColumnType.TIME)
                        newDataType.PrecisionLimit(6);
                    break;
            }

            return newDataType;
        }

        /// <summary>
        /// Applies only the equal precision-and-scale rule to a DECIMAL, in place, and leaves every
        /// other type alone. DECIMAL(10,10) becomes DECIMAL(11,10), and DECIMAL(38,38) becomes
        /// DECIMAL(38,37). Callers see the change through the instance they passed in.
        /// </summary>
        public static void SanitizedDataTypeWarehouse(ColumnDataType dataType, DatabaseAttributes attributes = null)
        {
            if (dataType.ColumnType == ColumnType.DECIMAL && dataType.Precision == dataType.Scale) {
                if (dataType.Precision < 38) dataType.Precision++;
                else                         dataType.Scale--;
                dataType.Scale.AtLeast(0);
            }
        }

        /// <summary>
        /// Converts one cell to the CLR value the writer accepts for a folded target type. DBNull
        /// gives null, and a value already of the right CLR type is returned as is. Other values go
        /// through Convert, which throws on text or types it cannot convert. The TryParse fallbacks
        /// for TIME, DATE, TIMESPAN and GUID give null instead of throwing.
        /// </summary>
        public object GetValue(ColumnType columnType, object value, Type clrType)
        {
            // Returns assignable values
            if (value.IsDbNull()) return null;

            // clrType matters only for TIME: a DateTime column gets DateTime values on day 1 of
            // year 1, so a 90-minute TimeSpan becomes 01:30 on that day, and any other column gets
            // TimeOnly. A TimeSpan becomes a DATE by its whole days, so 3 days gives 0001-01-04. A
            // DateTime becomes a TIMESPAN as the ticks since year 1. A 16-byte array becomes a
            // GUID through Util.Helper.ToGuid, and a string through the Guid constructor, which throws
            // on bad text.
            return columnType switch
            {
                ColumnType.I1           => value is sbyte        ? value : Convert.ToSByte(   value),
                ColumnType.I2           => value is short        ? value : Convert.ToInt16(   value),
                ColumnType.I4           => value is int          ? value : Convert.ToInt32(   value),
                ColumnType.I8           => value is long         ? value : Convert.ToInt64(   value),
                ColumnType.UI1          => value is byte         ? value : Convert.ToByte(    value),
                ColumnType.UI2          => value is ushort       ? value : Convert.ToUInt16(  value),
                ColumnType.UI4          => value is uint         ? value : Convert.ToUInt32(  value),
                ColumnType.UI8          => value is ulong        ? value : Convert.ToUInt64(  value),
                ColumnType.FLOAT        => value is float        ? value : Convert.ToSingle(  value),
                ColumnType.DOUBLE       => value is double       ? value : Convert.ToDouble(  value),
                ColumnType.DECIMAL      => value is decimal      ? value : Convert.ToDecimal( value),
                ColumnType.TIME         => clrType == typeof(DateTime)
                                            // Default used by Parquet.Net is TimeSpan, better to use DateTime for filtered column
                                            ? value switch {
                                                DateTime dt       => dt,
                                                DateOnly d        => new DateTime(d.Year, d.Month, d.Day),
                                                TimeOnly to       => new DateTime(to.Ticks),
                                                TimeSpan t        => new DateTime(t.Ticks),
                                                DateTimeOffset tz => new DateTime(tz.UtcDateTime.Ticks),
                                                _                 => Convert.ToDateTime(value)
                                            }
                                            // Universal DateTime
                                            : value switch {
                                                TimeOnly to       => to,
                                                TimeSpan ts       => TimeOnly.FromTimeSpan(ts),
                                                DateTime dt       => TimeOnly.FromDateTime(dt),
                                                DateTimeOffset tz => new TimeOnly(tz.UtcDateTime.TimeOfDay.Ticks),
                                                _                 => TimeOnly.TryParse(value.ToString(), out var to) ? to : null,
                                            },
                ColumnType.DATE         => value switch {
                                                DateOnly d        => d,
                                                TimeSpan ts       => DateOnly.FromDayNumber(ts.Days),
                                                TimeOnly to       => DateOnly.FromDayNumber(to.Hour / 24),
                                                DateTime dt       => DateOnly.FromDateTime(dt),
                                                DateTimeOffset tz => new DateOnly(tz.Year, tz.Month, tz.Day),
                                                _                 => DateOnly.TryParse(value.ToString(), out var d) ? d : null,
                                            },
                ColumnType.DATETIME     => value switch {
                                                DateTime dt       => dt,
                                                DateOnly d        => new DateTime(d.Year, d.Month, d.Day),
                                                TimeOnly to       => new DateTime(to.Ticks),
                                                TimeSpan t        => new DateTime(t.Ticks),
                                                DateTimeOffset tz => new DateTime(tz.UtcDateTime.Ticks, DateTimeKind.Utc),
                                                _                 => Convert.ToDateTime(value)
                                            },
                ColumnType.TIMESPAN     => value switch {
                                                TimeSpan ts       => ts,
                                                TimeOnly to       => TimeSpan.FromTicks(to.Ticks),
                                                DateOnly d        => TimeSpan.FromTicks(d.ToDateTime(TimeOnly.MinValue).Ticks),
                                                DateTime dt       => TimeSpan.FromTicks(dt.Ticks),
                                                DateTimeOffset tz => TimeSpan.FromTicks(tz.UtcDateTime.Ticks),
                                                _                 => TimeSpan.TryParse(value.ToString(), out var t) ? t : null,
                                            },
                ColumnType.NTEXT        => value is string       ? value : Convert.ToString(  value),
                ColumnType.BLOB         => value is byte[]       ? value : Util.Helper.AsBytes(value),
                ColumnType.BOOLEAN      => value is bool         ? value : Convert.ToBoolean( value),
                ColumnType.GUID         => value switch {        // Guids are often stored as byte[] or string
                                                Guid g           => g,
                                                byte[] b when b.Length == 16
                                                                 => Util.Helper.ToGuid(b),
                                                string s         => new Guid(s),
                                                _                => Guid.TryParse(value.ToString(), out var g) ? g : null
                                            },
                _                       => value, // Unknown
            };
        }
    }
}
