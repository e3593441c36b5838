/*
 * Maps source column types onto column types a Netezza target can hold, and turns default-value
 * text and binary values into Netezza SQL. The engine derives from OdbcEngine, but its
 * SanitizedDataType never calls the base version, so every type that needs its sizes set or
 * cleared is handled in its own switch. Size caps come from the class constants, and several long
 * or unbounded source types receive the cap itself as a fixed size. ParseDefaultValue keeps
 * default text as a plain literal. SqlValue only takes over for binary and blob types and hands
 * every other type to the inherited code.
 */
using Meta.Extensions;
using System;
using Util;
using Util.Extensions;

namespace Meta.Engines
{
    /// <summary>
    /// https://www-01.ibm.com/support/knowledgecenter/SSULQD_7.3.0/com.ibm.nz.adoprg.doc/r_adonet_preface_wqal.html
    /// http://www.ibm.com/support/knowledgecenter/SSULQD_7.2.1/com.ibm.nz.adoprg.doc/r_adonet_bestpractices_recommendations.html
    /// https://www.ibm.com/support/knowledgecenter/SS5FPD_1.0.0/com.ibm.datatools.enablement.doc/topics/helps.html
    /// https://www.ibm.com/support/knowledgecenter/SSTRGZ/com.ibminfoserver.iisinfsv.webapi.doc/migrating_from_jdbc_odbc_to_rest_sql_api.html
    /// https://www.edureka.co/blog/netezza-architecture/
    /// http://www.dba-oracle.com/ntz_netezza_characters_limitations.htm
    /// https://stackoverflow.com/questions/37438536/netezza-how-to-output-formated-table-results-via-sql-scripts
    /// https://www.ibm.com/support/knowledgecenter/SSTRGZ/ibm.nzsql.doc/c_ntz_sql_identifiers.html
    /// https://www-01.ibm.com/support/knowledgecenter/SSULQD_7.3.0/com.ibm.nz.adoprg.doc/r_adonet_preface_wqal.html
    /// </summary>
    public class NetezzaEngine : OdbcEngine
    {
        /// <summary>
        /// Caps for character lengths. CHAR and VARCHAR sizes are limited to CHAR_MAX, and NCHAR
        /// and NVARCHAR sizes to NCHAR_MAX. TEXT-like and other unbounded sources receive these
        /// values outright as their size.
        /// </summary>
        public const int CHAR_MAX = 64000;
        public const int NCHAR_MAX = 16000;
        public const int BINARY_MIN = 1;
        /// <summary>
        /// BINARY_MAX reuses CHAR_MAX, so changing the character cap also changes the largest
        /// VARBINARY size.
        /// </summary>
        public const int BINARY_MAX = CHAR_MAX;

        public NetezzaEngine()
        {
        }

        public override EngineType Type => EngineType.Netezza;

        #region SanitizedDataType

        /// <summary>
        /// Starts from a ColumnDataType for this engine filled by Use from the source type, then
        /// changes the ColumnType and sizes for each source type. Source types without a case keep
        /// what Use gave them.
        /// </summary>
        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
        {
            var scdt = new ColumnDataType(Type).Use(dataType);
            var t = dataType.ColumnType;

            switch (t)
            {
                case ColumnType.BIT:
                case ColumnType.BOOLEAN:
                    scdt.ColumnType = ColumnType.BOOLEAN;
                    break;

                case ColumnType.I1:
                    scdt.ColumnType = ColumnType.I1;
                    scdt.ClearSizes();
                    break;

                // Unsigned types move to the next wider signed type so their largest values still
                // fit. UI1 allows 0 to 255, which is beyond I1, so it becomes I2; UI2 becomes I4
                // and UI4 becomes I8 in the same way.
                case ColumnType.UI1:
                case ColumnType.I2:
                    scdt.ColumnType = ColumnType.I2;
                    scdt.ClearSizes();
                    break;

                case ColumnType.UI2:
                case ColumnType.I3:
                case ColumnType.UI3:
                case ColumnType.I4:
                case ColumnType.YEAR:
                    scdt.ColumnType = ColumnType.I4;
                    scdt.ClearSizes();
                    break;

                case ColumnType.UI4:
                case ColumnType.I8:
                case ColumnType.UI8:
                    scdt.ColumnType = ColumnType.I8;
                    scdt.ClearSizes();
                    break;

                case ColumnType.DECIMAL:
                    scdt.ColumnType = ColumnType.DECIMAL;
                    // Precision is limited before the scale, so the upper end of the scale range
                    // on the next line is the precision after that limit has applied.
                    scdt.PrecisionLimit(38);
                    scdt.ScaleLimit(0, scdt.Precision);
                    break;

                case ColumnType.FLOAT:
                    scdt.ColumnType = ColumnType.FLOAT;
                    break;

                // A float declared with a binary precision always becomes DOUBLE, whatever
                // precision it carried.
                case ColumnType.FLOAT_binprecision:
                case ColumnType.DOUBLE:
                    scdt.ColumnType = ColumnType.DOUBLE;
                    break;

                case ColumnType.MONEY_FRAC2:
                case ColumnType.MONEY_FRAC4:
                case ColumnType.SMALLMONEY_mssql:
                    // Money types are not mapped here; the result of ColumnDefaultMapping for the
                    // original source type replaces scdt outright.
                    scdt = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.DATE:
                    scdt.ColumnType = ColumnType.DATE;
                    break;

                case ColumnType.TIME:
                    scdt.ColumnType = ColumnType.TIME;
                    break;

                // All plain date-and-time sources collapse to DATETIME. Only the zone-aware
                // TIMESTAMP_WITH_TZ keeps its own type.
                case ColumnType.DATETIME:
                case ColumnType.DATETIME2_mssql:
                case ColumnType.TIMESTAMP:
                case ColumnType.SMALLDATETIME_mssql:
                    scdt.ColumnType = ColumnType.DATETIME;
                    break;

                case ColumnType.TIMESTAMP_WITH_TZ:
                    scdt.ColumnType = ColumnType.TIMESTAMP_WITH_TZ;
                    break;

                case ColumnType.TIMESPAN:
                case ColumnType.INTERVAL:
                    scdt.ColumnType = ColumnType.TIMESPAN;
                    break;

                case ColumnType.CHAR:
                    scdt.ColumnType = ColumnType.CHAR;
                    scdt.PrecisionLimit(CHAR_MAX);
                    break;

                // Row identifiers are stored as fixed 18-character text.
                case ColumnType.ROWID_ora:
                case ColumnType.UROWID_ora:
                    scdt.ColumnType = ColumnType.CHAR;
                    scdt.Precision = 18;
                    break;

                // A GUID is held as text. Its usual form has 32 hex digits plus 4 hyphens, which
                // gives the fixed length of 36.
                case ColumnType.GUID:
                    scdt.ColumnType = ColumnType.CHAR;
                    scdt.Precision = 36;
                    break;

                case ColumnType.VARCHAR:
                    scdt.ColumnType = ColumnType.VARCHAR;
                    scdt.PrecisionLimit(CHAR_MAX);
                    break;

                // Unbounded text gets the full CHAR_MAX as a fixed size, not a limited copy of the
                // source size.
                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.TEXT:
                    scdt.ColumnType = ColumnType.VARCHAR;
                    scdt.Precision = CHAR_MAX;
                    break;

                case ColumnType.CIDR_pg:
                case ColumnType.INET_pg:
                case ColumnType.MACADDR_pg:
                    scdt.ColumnType = ColumnType.VARCHAR;
                    scdt.Precision = 50;
                    break;

                case ColumnType.HIERARCHYID:
                case ColumnType.ENUM:
                case ColumnType.SET_mysql:
                    scdt.ColumnType = ColumnType.VARCHAR;
                    scdt.Precision = 255;
                    // The source default is dropped for these three mapped types, so the VARCHAR
                    // column carries no default.
                    scdt.DefaultValue = null;
                    break;

                case ColumnType.NCHAR:
                    scdt.ColumnType = ColumnType.NCHAR;
                    scdt.PrecisionLimit(NCHAR_MAX);
                    break;

                case ColumnType.NVARCHAR:
                case ColumnType.CITEXT:
                case ColumnType.SQLVARIANT:
                case ColumnType.CSTRING:
                    scdt.ColumnType = ColumnType.NVARCHAR;
                    scdt.PrecisionLimit(NCHAR_MAX);
                    break;

                // Long text, XML, arrays and other structured or user-defined types all become
                // NVARCHAR at the NCHAR_MAX size.
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.MEDIUMTEXT_mysql:
                case ColumnType.LONGTEXT_mysql:
                case ColumnType.NTEXT:
                case ColumnType.XML:
                case ColumnType.ARRAY:
                case ColumnType.LONG_ora:
                case ColumnType.BFILE_ora:
                case ColumnType.HSTORE_pg:
                case ColumnType.TABLE:
                case ColumnType.AssemblyType:
                case ColumnType.UserDefinedType:
                    scdt.ColumnType = ColumnType.NVARCHAR;
                    scdt.Precision = NCHAR_MAX;
                    break;

                case ColumnType.BINARY:
                case ColumnType.VARBINARY:
                    scdt.ColumnType = ColumnType.VARBINARY;
                    // The limit uses BINARY_MIN and BINARY_MAX as its range, with BINARY_MAX as
                    // the third value. The scale is cleared because binary columns carry only a
                    // length.
                    scdt.PrecisionLimit(BINARY_MIN, BINARY_MAX, BINARY_MAX);
                    scdt.ClearScale();
                    break;

                case ColumnType.VARBIT:
                    scdt = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.IMAGE_mssql:
                case ColumnType.BLOB:
                case ColumnType.TINYBLOB_mysql:
                case ColumnType.MEDIUMBLOB_mysql:
                case ColumnType.LONGBLOB_mysql:
                case ColumnType.TIMESTAMP_BIN:
                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                case ColumnType.RAW_ora:
                case ColumnType.LONG_RAW_ora:
                case ColumnType.OID_pg:
                    scdt.ColumnType = ColumnType.VARBINARY;
                    scdt.Precision = BINARY_MAX;
                    // Running the method again on the VARBINARY result sends it through the
                    // BINARY/VARBINARY case, which applies the binary limit and clears the scale.
                    // The recursion stops after one level, because a VARBINARY input never reaches
                    // this case.
                    scdt = SanitizedDataType(scdt, attributes);
                    break;

                case ColumnType.JSON:
                    scdt.ColumnType = ColumnType.JSON;
                    break;

                case ColumnType.JSONB:
                    scdt.ColumnType = ColumnType.JSONB;
                    break;
            }

            // This final check applies to the result of every branch, including
            // ColumnDefaultMapping and the recursive call: an Unknown Format turns the column type
            // itself into Unknown.
            if (scdt.Format == Meta.Model.DataTypeSizeFormat.Unknown)
            {
                scdt.ColumnType = ColumnType.Unknown;
            }

            return scdt;
        }

        #endregion SanitizedDataType

        #region DefaultValue

        /// <summary>
        /// Returns an empty DefaultValue for blank input or for input equal to a resolved marker
        /// string. Otherwise it stores the text as the literal, cut at the first occurrence of a
        /// second resolved string, without classifying it.
        /// </summary>
        public override DefaultValue ParseDefaultValue(string value, ColumnType columnType)
        {
            var defaultValue = new DefaultValue(this);

            if (string.IsNullOrWhiteSpace(value) || value.EqualsSimple(StringResolver.GetString(1332330961)))
            {
                return defaultValue;
            }

            // IndexOfSimple gives -1 when the token is absent, and the value is then kept whole. A
            // hit at index 7 passes 7 to SubstringLeft.
            var idx = value.IndexOfSimple(StringResolver.GetString(1332268489));
            if (idx > -1)
            {
                value = value.SubstringLeft(idx);
            }

            // Only LiteralString is assigned; the DefaultValue type is left as constructed.
            defaultValue.LiteralString = value;
            return defaultValue;
        }

        public override string SqlValue(SimpleDataType dataType, bool notNull, object value)
        {
            // Binary and blob values are written as hex digits between two resolved strings. Every
            // other type goes to the inherited OdbcEngine path.
            if (dataType.Type.IsBinaryOrBlob())
            {
                return StringResolver.GetString(1332268482) + Util.Helper.AsBytesHexString(Util.Helper.AsBytes(value)) + StringResolver.GetString(1332342432); // https://www.ibm.com/support/knowledgecenter/SSTRGZ/ibm.ips.doc/ibm/ips_sql_hex_literals.htm
            }
            return base.SqlValue(dataType, notNull, value);
        }

        #endregion DefaultValue
    }
}
