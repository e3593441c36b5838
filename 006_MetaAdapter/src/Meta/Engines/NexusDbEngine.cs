/*
 * Maps source column types onto types a NexusDB target accepts, writes values and defaults as
 * NexusDB SQL text, and reads default text back into typed defaults. The engine reports no schema
 * support, no table truncation, double-quote delimiters and identifiers of up to 128 characters.
 * ParseDefaultValue and DefaultValueString work as a pair: the first turns known function names
 * into DefaultValueType members, and the second turns those members back into resolved keyword
 * text, so a default read elsewhere can be rewritten for this engine. SqlValue handles only
 * non-null binary and GUID values itself.
 */
using System.Runtime.CompilerServices;
using Meta.Extensions;
using Util;
using Util.Extensions;

namespace Meta.Engines
{
    public class NexusDbEngine : BaseEngine
    {
        #region Properties

        public override bool SupportsSchemas => false;
        public override bool CanTruncateTable => false;
        public override char OpeningDelimiter => '"';
        public override char ClosingDelimiter => '"';
        public override EngineType Type => EngineType.NexusDB;
        public override int MaxIdentifierLength => 128;

        #endregion Properties

        #region Types

        /// <summary>
        /// Starts from a ColumnDataType for this engine filled by Use from the source type. Only
        /// the listed cases change the type or sizes; source types with no case keep those values.
        /// </summary>
        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
        {
            var scdt = new ColumnDataType(Type).Use(dataType);
            var t = dataType.ColumnType;

            switch (t)
            {
                // BIT becomes BOOLEAN with precision 1. BOOLEAN sources have no case here and keep
                // what they carried.
                case ColumnType.BIT:
                    scdt.ColumnType = ColumnType.BOOLEAN;
                    scdt.Precision = 1;
                    break;

                // Both one-byte types go to I2. UI1 values up to 255 do not fit a signed byte, and
                // I1 is widened the same way.
                case ColumnType.I1:
                case ColumnType.UI1:
                    scdt.ColumnType = ColumnType.I2;
                    scdt.ClearSizes();
                    break;

                // These types keep their type; only any size taken from the source is removed.
                case ColumnType.I2:
                case ColumnType.I4:
                case ColumnType.I8:
                    scdt.ClearSizes();
                    break;

                case ColumnType.UI2:
                case ColumnType.I3:
                case ColumnType.UI3:
                case ColumnType.YEAR:
                    scdt.ColumnType = ColumnType.I4;
                    scdt.ClearSizes();
                    break;

                // UI8 maps to I8 like UI4, the widest signed integer used here.
                case ColumnType.UI4:
                case ColumnType.UI8:
                    scdt.ColumnType = ColumnType.I8;
                    scdt.ClearSizes();
                    break;

                // DOUBLE here and FLOAT_binprecision below both end as FLOAT.
                case ColumnType.DOUBLE:
                    scdt.ColumnType = ColumnType.FLOAT;
                    break;

                // Every binary and bit-string source, as well as user-defined types, lands in an
                // unsized BLOB.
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
                case ColumnType.RAW_ora:
                case ColumnType.LONG_RAW_ora:
                case ColumnType.OID_pg:
                case ColumnType.UserDefinedType:
                    scdt.ColumnType = ColumnType.BLOB;
                    scdt.ClearSizes();
                    break;

                // Large and structured text, including spatial types and XML, becomes unsized
                // TEXT. The sources in the next case become NTEXT instead.
                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.MEDIUMTEXT_mysql:
                case ColumnType.LONGTEXT_mysql:
                case ColumnType.CITEXT:
                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                case ColumnType.XML:
                case ColumnType.LONG_ora:
                case ColumnType.HSTORE_pg:
                    scdt.ColumnType = ColumnType.TEXT;
                    scdt.ClearSizes();
                    break;

                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.JSON:
                case ColumnType.JSONB:
                    scdt.ColumnType = ColumnType.NTEXT;
                    scdt.ClearSizes();
                    break;

                case ColumnType.HIERARCHYID:
                    scdt.ColumnType = ColumnType.VARCHAR;
                    scdt.Precision = 255;
                    // HIERARCHYID loses its source default when mapped to VARCHAR(255). ENUM and
                    // SET below get the same size but keep their default.
                    scdt.DefaultValue = null;
                    break;

                case ColumnType.FLOAT_binprecision:
                    scdt.ColumnType = ColumnType.FLOAT;
                    break;

                case ColumnType.ROWID_ora:
                case ColumnType.UROWID_ora:
                    scdt.ColumnType = ColumnType.CHAR;
                    scdt.Precision = 18;
                    // Scale is set to -1 here instead of being cleared with ClearSizes.
                    scdt.Scale = -1;
                    break;

                case ColumnType.DATETIME2_mssql:
                case ColumnType.SMALLDATETIME_mssql:
                    scdt.ColumnType = ColumnType.DATETIME;
                    break;

                case ColumnType.TIMESTAMP_WITH_TZ:
                    // TIMESTAMP_WITH_TZ is stored as TIMESTAMP, so the zone has no column type of
                    // its own.
                    scdt.ColumnType = ColumnType.TIMESTAMP;
                    break;

                case ColumnType.TIMESPAN:
                case ColumnType.INTERVAL:
                    // Intervals here and money types below are not mapped in this switch.
                    // ColumnDefaultMapping builds a replacement scdt from the original source
                    // type.
                    scdt = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.MONEY_FRAC2:
                case ColumnType.MONEY_FRAC4:
                case ColumnType.SMALLMONEY_mssql:
                    scdt = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.CIDR_pg:
                case ColumnType.INET_pg:
                case ColumnType.MACADDR_pg:
                    scdt.ColumnType = ColumnType.VARCHAR;
                    scdt.Precision = 50;
                    break;

                case ColumnType.ENUM:
                case ColumnType.SET_mysql:
                    scdt.ColumnType = ColumnType.VARCHAR;
                    scdt.Precision = 255;
                    break;
            }

            // This check runs after every case, including results from ColumnDefaultMapping: an
            // Unknown Format changes the column type to Unknown.
            if (scdt.Format == Meta.Model.DataTypeSizeFormat.Unknown)
            {
                scdt.ColumnType = ColumnType.Unknown;
            }

            return scdt;
        }

        public override string SqlValue(SimpleDataType dataType, bool notNull, object value)
        {
            // Database nulls go straight to the base implementation, so the hex and GUID forms
            // below are built only for real values.
            if (value.IsDbNull()) return base.SqlValue(dataType, notNull, value);

            switch (dataType.Type)
            {
                case ColumnType.BINARY:
                case ColumnType.VARBINARY:
                case ColumnType.IMAGE_mssql:
                case ColumnType.RAW_ora:
                    // Binary types are written as a resolved prefix followed by the hex digits of
                    // the bytes, with no closing text.
                    return StringResolver.GetString(1332267454) + Util.Helper.AsBytesHexString(Util.Helper.AsBytes(value));

                case ColumnType.GUID:
                    // The value goes through ToGuid and is placed between two resolved strings.
                    // Any type without a case falls through to the base implementation.
                    return StringResolver.GetString(1332266750) + value.ToGuid() + StringResolver.GetString(1332266632);
            }

            return base.SqlValue(dataType, notNull, value);
        }

        #endregion Types

        #region DefaultValue

        /// <summary>
        /// Blank input, or input equal to a resolved marker, returns an empty DefaultValue.
        /// Otherwise the raw text becomes LiteralString and the branches below test it in order.
        /// The first match sets the type, and later branches are not reached.
        /// </summary>
        public override DefaultValue ParseDefaultValue(string value, ColumnType columnType)
        {
            var defaultValue = new DefaultValue(this);

            if (string.IsNullOrWhiteSpace(value) || value.StrEqI(StringResolver.GetString(1332330961)))
            {
                return defaultValue;
            }

            defaultValue.LiteralString = value;

            // This test and the later CurrentDateTime branch both lead to CurrentDateTime: one
            // uses ordinal case-insensitive equality, the other uses StrEqAnyI.
            if (value.Equals(StringResolver.GetString(1332268686), System.StringComparison.OrdinalIgnoreCase))
            {
                defaultValue.Type = DefaultValueType.CurrentDateTime;
            }
            else if (value.StrEqAnyI(StringResolver.GetString(1332268507)))
            {
                defaultValue.Type = DefaultValueType.Guid;
            }
            else if (value.StrEqAnyI(StringResolver.GetString(1332317908), StringResolver.GetString(1332316324), StringResolver.GetString(1332317776)))
            {
                defaultValue.Type = DefaultValueType.User;
            }
            else if (value.StrEqAnyI(StringResolver.GetString(1332316390)))
            {
                defaultValue.Type = DefaultValueType.CurrentDate;
            }
            else if (value.StrEqAnyI(StringResolver.GetString(1332316401)))
            {
                defaultValue.Type = DefaultValueType.CurrentTime;
            }
            else if (value.StrEqAnyI(StringResolver.GetString(1332316316)))
            {
                defaultValue.Type = DefaultValueType.CurrentDateTime;
            }
            else if (value.Replace(StringResolver.GetString(1332331628), string.Empty).Contains(StringResolver.GetString(1332268521)))
            {
                defaultValue.LiteralString = Util.Helper.ExtractSpanExclusive(value, '\'', '\'');
            }

            return defaultValue;
        }

        /// <summary>
        /// Writes a default as text for a column of the given type, and returns an empty string
        /// when no default should be written.
        /// </summary>
        public override string DefaultValueString(Interfaces.IDefaultValue defaultValue, ColumnType columnType)
        {
            // BIT and BOOLEAN defaults are swapped between two pairs of resolved literals before
            // the type switch, in opposite directions. A default written in one boolean form
            // therefore comes out in the form the other column type uses. Values matching neither
            // literal pass on to the switch.
            if (columnType == ColumnType.BIT)
            {
                if (defaultValue.IsAnyOf(StringResolver.GetString(1332332064))) return StringResolver.GetString(1332332052);
                if (defaultValue.IsAnyOf(StringResolver.GetString(1332332076))) return StringResolver.GetString(1332344382);
            }

            if (columnType == ColumnType.BOOLEAN)
            {
                if (defaultValue.IsAnyOf(StringResolver.GetString(1332332052))) return StringResolver.GetString(1332332064);
                if (defaultValue.IsAnyOf(StringResolver.GetString(1332344382))) return StringResolver.GetString(1332332076);
            }

            switch (defaultValue.Type)
            {
                case DefaultValueType.None:
                    return string.Empty;

                case DefaultValueType.LiteralString:
                    // Only LiteralString defaults go through SanitizedLiteralValue; the default
                    // case further down returns LiteralString unchanged.
                    return SanitizedLiteralValue(defaultValue.LiteralString);

                case DefaultValueType.CurrentDate:
                    return StringResolver.GetString(1332316390);

                case DefaultValueType.CurrentTime:
                    return StringResolver.GetString(1332316401);

                case DefaultValueType.CurrentDateTime:
                // CurrentDateTimeUtc has no separate form here and is written like
                // CurrentDateTime.
                case DefaultValueType.CurrentDateTimeUtc:
                    return StringResolver.GetString(1332316316);

                case DefaultValueType.MinDate:
                    // A minimum-date default has a resolved literal for four date column types.
                    // For any other column type it is dropped by returning an empty string.
                    switch (columnType)
                    {
                        case ColumnType.DATE:
                        case ColumnType.DATETIME2_mssql:
                            return StringResolver.GetString(1332266505);

                        case ColumnType.DATETIME:
                            return StringResolver.GetString(1332268920);

                        case ColumnType.SMALLDATETIME_mssql:
                            return StringResolver.GetString(1332268811);

                        default:
                            return string.Empty;
                    }

                case DefaultValueType.Guid:
                    return StringResolver.GetString(1332290346);

                case DefaultValueType.User:
                    return StringResolver.GetString(1332316324);

                default:
                    return defaultValue.LiteralString;
            }
        }

        #endregion DefaultValue
    }
}
