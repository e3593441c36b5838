/*
 * Maps source column types onto the small set this warehouse target uses: BOOLEAN, four integer
 * widths, FLOAT, dates and times, VARCHAR and BINARY. SanitizedDataType copies the input and
 * rewrites type and sizes per case. It sends money, intervals and timespans to
 * ColumnDefaultMapping and re-enters itself only for VARBIT. SqlValue writes NULL for missing
 * values and hex literals for large binary types before deferring to the ANSI base.
 * DefaultValueString turns boolean literal defaults into true or false, and GetExternalTableName
 * derives external table names from regular ones.
 */
using System;
using System.Data.Common;
using Meta;
using Util;
using System.Collections.Concurrent;
using System.Security.Cryptography;
using System.IO.Compression;

namespace Meta.Engines {
    public class SnowflakeEngine : BaseAnsiEngine {

        public const int CHAR_MAX_P = 16777216;
        public const int BINARY_MAX_P = 8388608; // 8MB
        
        public SnowflakeEngine() {
        }

        public override bool IsDataWarehouse {
            get { return true; }
        }

        public override bool AlwaysUsesEncryption {
            get { return true; }
        }
        
        public override EngineType Type {
            get {
                return EngineType.Snowflake;
            }
        }
        
        public override string Escape(string value) {
            return EscapeBackslashAndQuote(value);
        }
        
        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null) {
            // t starts as a copy of dataType tagged for Snowflake; types not named in the switch
            // keep the copied type and sizes.
            ColumnDataType t = new ColumnDataType (EngineType.Snowflake).Use (dataType);
            switch (dataType.ColumnType) {
                    
                case ColumnType.BIT:
                case ColumnType.BOOLEAN:
                    t.ColumnType = ColumnType.BOOLEAN;
                    break;
                case ColumnType.I1:
                    // Signed bytes keep their own type, while unsigned bytes (0 to 255) need I2.
                    t.ColumnType = ColumnType.I1;
                    t.ClearSizes ();
                    break;
                case ColumnType.UI1:
                    t.ColumnType = ColumnType.I2;
                    t.ClearSizes ();
                    break;
                case ColumnType.I2:
                    t.ClearSizes ();
                    break;
                case ColumnType.UI2:
                case ColumnType.I3:
                case ColumnType.UI3:
                case ColumnType.I4:
                case ColumnType.YEAR:
                    t.ColumnType = ColumnType.I4;
                    t.ClearSizes ();
                    break;

                case ColumnType.UI4:
                case ColumnType.I8:
                case ColumnType.UI8:
                    t.ColumnType = ColumnType.I8;
                    t.ClearSizes ();
                    break;
                    
                case ColumnType.FLOAT:
                case ColumnType.FLOAT_binprecision:
                case ColumnType.DOUBLE:
                    // All floating types collapse to one FLOAT; the precision copied from the
                    // source is not changed here.
                    t.ColumnType = ColumnType.FLOAT;
                    break;
                    
                case ColumnType.MONEY_FRAC4:
                case ColumnType.MONEY_FRAC2:
                case ColumnType.SMALLMONEY_mssql:
                    // This is often ridiculously out of range. Just use the default mapping.
                    t =  ColumnDefaultMapping(dataType, attributes);
                    break;
                    
                case ColumnType.TIME:
                    t.ColumnType = ColumnType.TIME;
                    // Fractional-second precision is limited to 9 digits.
                    t.PrecisionLimit(9);
                    break;

                case ColumnType.DATE:
                    t.ColumnType = ColumnType.DATE;
                    break;

                case ColumnType.DATETIME:
                case ColumnType.DATETIME2_mssql:
                case ColumnType.SMALLDATETIME_mssql:
                case ColumnType.TIMESTAMP_WITH_TZ:
                    // The time zone part of TIMESTAMP_WITH_TZ is not kept in the mapped type.
                    t.ColumnType = ColumnType.TIMESTAMP;
                    break;
                    
                case ColumnType.TIMESPAN:
                case ColumnType.INTERVAL:
                    // Timespans and intervals have no direct branch and use the default mapping of
                    // the original dataType.
                    t =  ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.CHAR:
                case ColumnType.VARCHAR:
                case ColumnType.NCHAR:
                case ColumnType.NVARCHAR:
                    // All fixed and variable character types become VARCHAR with the source length
                    // kept, e.g. NCHAR(10) becomes VARCHAR(10).
                    t.ColumnType = ColumnType.VARCHAR;
                    break;

                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.TEXT:
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.MEDIUMTEXT_mysql:
                case ColumnType.LONGTEXT_mysql:
                case ColumnType.NTEXT:
                case ColumnType.CITEXT:
                case ColumnType.SQLVARIANT:
                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                case ColumnType.XML:
                case ColumnType.JSON:
                case ColumnType.JSONB:
                case ColumnType.LONG_ora:
                case ColumnType.HSTORE_pg:
                    // Long text, spatial, document and key-value types become unsized VARCHAR.
                    t.ColumnType = ColumnType.VARCHAR;
                    t.ClearSizes();
                    break;
                    
                case ColumnType.HIERARCHYID:
                case ColumnType.ENUM:
                case ColumnType.SET_mysql:
                    t.ColumnType = ColumnType.VARCHAR;
                    // Sizes are cleared before the length is set, so any copied scale is reset and
                    // the result is VARCHAR(255).
                    t.ClearSizes();
                    t.Precision = 255;
                    break;
                    
                case ColumnType.GUID:
                    t.ColumnType = ColumnType.VARCHAR;
                    // 36 characters fit a GUID in its hyphenated text form.
                    t.Precision = 36;
                    break;
                    
                case ColumnType.ROWID_ora:
                case ColumnType.UROWID_ora:
                    t.ColumnType = ColumnType.VARCHAR;
                    // ROWID values are kept as 18-character text with scale -1.
                    t.Precision = 18;
                    t.Scale = -1;
                    break;
                    
                case ColumnType.CIDR_pg:
                case ColumnType.INET_pg:
                case ColumnType.MACADDR_pg:
                    t.ColumnType = ColumnType.VARCHAR;
                    // 50 characters hold network address and MAC address text.
                    t.Precision = 50;
                    break;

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
                case ColumnType.OID_pg: // Other code relies on this binary conversion.
                case ColumnType.UserDefinedType: // We just convert it to a blob and store it. This might not really work, though.
                    t.ColumnType = ColumnType.BINARY;
                    t.ClearSizes ();
                    break;
                    
                case ColumnType.VARBIT:
                    t.ColumnType = ColumnType.BINARY;
                    // The bit count is turned into whole bytes by rounding up, e.g. VARBIT(20)
                    // gives 20 / 8.0 = 2.5, so 3; the recursive call then runs the BINARY branch
                    // on this value and the byte length is set again afterwards.
                    t.Precision = (int)Math.Ceiling(t.Precision / 8.0);
                    int byteLength = t.Precision;
                    t = SanitizedDataType(t, attributes);
                    if (byteLength > 0)
                        t.Precision = byteLength;
                    break;
            }
            if (t.Format == Meta.Model.DataTypeSizeFormat.Unknown)
                t.ColumnType = ColumnType.Unknown;
            return t;
        }
        
        public override string SqlValue(SimpleDataType dataType, bool notNull, object value) {
            // Null and DBNull are checked first, so the binary encoding below never receives a
            // missing value.
            if(value == null || value is DBNull)
                return "NULL";

            // Only these three large binary types are hex-encoded here; every other type uses the
            // base literal.
            switch(dataType.Type) {
                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.IMAGE_mssql:
                case ColumnType.BLOB:
                    // The value is converted to bytes, then the bytes to a hex string.
                    var enc = Util.Helper.AsBytesHexString(Util.Helper.AsBytes(value));
                    // Like with Postgres, we use a manual hex string load, with a B'...' notation instead of X'' because data goes into binary
                    return "B'"+enc+"'";
            }
            return base.SqlValue(dataType, notNull, value);
        }
        
        public override string DefaultValueString (Interfaces.IDefaultValue defaultValue, ColumnType columnType) {
            // Only a literal-string default on a BOOLEAN column is rewritten: exactly "(1)" gives
            // true and any other text, such as "(0)", gives false.
            if(columnType == ColumnType.BOOLEAN && defaultValue.Type == DefaultValueType.LiteralString) {
                return defaultValue.LiteralString == "(1)" ? "true" : "false";
            } else {
                return base.DefaultValueString(defaultValue, columnType);
            }
        }
        
        public static QualifiedName GetExternalTableName(QualifiedName tableName) {
            // The external name is built by NameAppend with the suffix "_ext".
            return tableName.NameAppend("_ext");
        }
    }
}
