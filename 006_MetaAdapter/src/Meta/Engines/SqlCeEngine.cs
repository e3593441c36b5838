/*
 * Maps source column types onto the narrower type set of the embedded SQL Server engine, which
 * reports no schema support and no table truncation. SanitizedDataType works on a copy of the
 * input and rewrites type and sizes per case. Floats, character types and binary types that exceed
 * a size limit change type and re-enter the method, ending in DOUBLE, NTEXT or IMAGE_mssql. Types
 * not named in the switch, such as DATETIME and GUID, keep the copied type. SqlValue reuses the
 * SQL Server literal and adjusts only DATETIME text.
 */
using System;
using Meta;
using Meta.Extensions;

namespace Meta.Engines {
    public class SqlCeEngine : SqlServerEngine {
        public SqlCeEngine() {
        }

        public override bool SupportsSchemas { get { return false; } }
        public override bool CanTruncateTable { get { return false; } }
        
        public override EngineType Type {
            get {
                return EngineType.SQLCE;
            }
        }
            
        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null) {
            // The copy is built here rather than through the SQL Server base mapping, so each
            // supported source type needs its own case below.
            ColumnDataType t = new ColumnDataType (Type).Use (dataType);
            switch (dataType.ColumnType) {
                case ColumnType.UI1:
                case ColumnType.I1:
                    // Signed and unsigned bytes both widen to I2 so the full range of either fits.
                    t.ColumnType = ColumnType.I2;
                    t.ClearSizes ();
                    break;
                case ColumnType.I2:
                case ColumnType.I4:
                case ColumnType.I8:
                    t.ClearSizes ();
                    break;
                case ColumnType.UI2:
                case ColumnType.I3:
                case ColumnType.UI3:
                case ColumnType.YEAR:
                    t.ColumnType = ColumnType.I4;
                    t.ClearSizes ();
                    break;

                case ColumnType.UI4:
                case ColumnType.UI8:
                    // Unsigned 32-bit values above the signed 32-bit limit need I8.
                    t.ColumnType = ColumnType.I8;
                    t.ClearSizes ();
                    break;
                    
                case ColumnType.DECIMAL:
                    // A precision of -1 leaves the decimal unsized and unchanged.
                    if (t.Precision != -1) {
                        t.PrecisionLimit(38);
                        // A scale below -1 is folded into the precision, e.g. DECIMAL(5,-3)
                        // becomes DECIMAL(8,0), and the precision is then limited to 38 again.
                        if (t.Scale < -1) {
                            t.Precision -= t.Scale;
                            t.Scale = 0;
                            t.PrecisionLimit(38);
                        }
                    }
                    break;
                    
                case ColumnType.FLOAT:
                case ColumnType.FLOAT_binprecision:
                    // FLOAT(53) becomes DOUBLE and re-enters the method, where the DOUBLE branch
                    // clears sizes; FLOAT(10) stays FLOAT with no size.
                    if (t.Precision > 24) {
                        t.ColumnType = ColumnType.DOUBLE;
                        t = SanitizedDataType(t, attributes);
                    } else {
                        t.ColumnType = ColumnType.FLOAT;
                        t.ClearSizes ();
                    }
                    break;
                case ColumnType.DOUBLE:
                    t.ColumnType = ColumnType.DOUBLE;
                    t.ClearSizes();
                    break;
                case ColumnType.MONEY_FRAC4:
                case ColumnType.MONEY_FRAC2:
                case ColumnType.SMALLMONEY_mssql:
                    // All money types map to MONEY_FRAC4 with no size.
                    t.ColumnType = ColumnType.MONEY_FRAC4;
                    t.ClearSizes ();
                    break;

                case ColumnType.TIME:
                case ColumnType.DATE:
                case ColumnType.DATETIME2_mssql:
                case ColumnType.TIMESTAMP:
                case ColumnType.SMALLDATETIME_mssql:
                case ColumnType.TIMESTAMP_WITH_TZ:
                    // Time-only, date-only and zoned timestamp types all become DATETIME.
                    t.ColumnType = ColumnType.DATETIME;
                    break;
                    
                case ColumnType.TIMESPAN:
                case ColumnType.INTERVAL:
                    // Timespans and intervals use the default mapping of the original dataType.
                    t = ColumnDefaultMapping(dataType, attributes);
                    break;
                    
                case ColumnType.CHAR:
                case ColumnType.VARCHAR:
                case ColumnType.NCHAR:
                case ColumnType.NVARCHAR:
                    // Fixed-width sources become NCHAR and others NVARCHAR; above 4000 the type
                    // becomes NTEXT and re-enters, e.g. VARCHAR(5000) ends as unsized NTEXT.
                    t.ColumnType = dataType.ColumnType.IsTextFixedWidth() ? ColumnType.NCHAR : ColumnType.NVARCHAR;
                    if (t.PrecisionIsLarger(4000)) {
                        t.ColumnType = ColumnType.NTEXT;
                        t = SanitizedDataType(t, attributes);
                    }
                    break;
                    
                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.TEXT:
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.MEDIUMTEXT_mysql:
                case ColumnType.LONGTEXT_mysql:
                case ColumnType.NTEXT:
                case ColumnType.CITEXT:
                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                case ColumnType.XML:
                case ColumnType.JSON:
                case ColumnType.JSONB:
                case ColumnType.LONG_ora:
                case ColumnType.HSTORE_pg:
                    // Long text, spatial, XML, JSON and key-value types become unsized NTEXT.
                    t.ColumnType = ColumnType.NTEXT;
                    t.ClearSizes ();
                    break;
                    
                case ColumnType.VARBINARY:
                case ColumnType.RAW_ora:
                    t.ColumnType = ColumnType.VARBINARY;
                    // Example: VARBINARY(9000) becomes IMAGE_mssql and re-enters, where the
                    // IMAGE_mssql branch clears its sizes; VARBINARY(100) stays as it is.
                    if (t.PrecisionIsLarger(8000)) {
                        t.ColumnType = ColumnType.IMAGE_mssql;
                        t = SanitizedDataType(t, attributes);
                    }
                    break;
                    
                case ColumnType.BINARY:
                    t.ColumnType = ColumnType.BINARY;
                    // Fixed-width BINARY uses the same 8000 limit as VARBINARY and stays BINARY
                    // when within it.
                    if (t.PrecisionIsLarger(8000)) {
                        t.ColumnType = ColumnType.IMAGE_mssql;
                        t = SanitizedDataType(t, attributes);
                    }
                    break;
                    
                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.IMAGE_mssql:
                case ColumnType.BLOB:
                case ColumnType.TINYBLOB_mysql:
                case ColumnType.MEDIUMBLOB_mysql:
                case ColumnType.LONGBLOB_mysql:
                case ColumnType.LONG_RAW_ora:
                case ColumnType.OID_pg:
                case ColumnType.UserDefinedType:
                    // Large binary and user-defined types become unsized IMAGE_mssql.
                    t.ColumnType = ColumnType.IMAGE_mssql;
                    t.ClearSizes ();
                    break;

                case ColumnType.VARBIT:
                    // Bit strings use the default mapping of the original dataType.
                    t = ColumnDefaultMapping(dataType, attributes);
                    break;
                    
                case ColumnType.BOOLEAN:
                    t.ColumnType = ColumnType.BIT;
                    t.Precision = 1;
                    break;
                    
                case ColumnType.HIERARCHYID:
                    t.ColumnType = ColumnType.NVARCHAR;
                    t.Precision = 255;
                    // The source default value is not carried over to the NVARCHAR column.
                    t.DefaultValue = null;
                    break;

                case ColumnType.SQLVARIANT:
                    // Variant columns use the default mapping of the original dataType.
                    t = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.ROWID_ora:
                case ColumnType.UROWID_ora:
                    t.ColumnType = ColumnType.NCHAR;
                    // ROWID values become fixed 18-character NCHAR with scale -1.
                    t.Precision = 18;
                    t.Scale = -1;
                    break;
                    
                case ColumnType.CIDR_pg:
                case ColumnType.INET_pg:
                case ColumnType.MACADDR_pg:
                    t.ColumnType = ColumnType.NVARCHAR;
                    // 50 characters hold network address and MAC address text.
                    t.Precision = 50;
                    break;
                    
                case ColumnType.ENUM:
                case ColumnType.SET_mysql:
                    t.ColumnType = ColumnType.NVARCHAR;
                    t.Precision = 255;
                    break;
            }
            // A result whose Format is Unknown is normalised to ColumnType.Unknown.
            if (t.Format == Meta.Model.DataTypeSizeFormat.Unknown)
                t.ColumnType = ColumnType.Unknown;
            return t;
        }

        public override string SqlValue (SimpleDataType dataType, bool notNull, object value) {
            string sqlValue;
            // For DATETIME, every "T" in the base literal is replaced with a space; all other
            // types return the base literal unchanged.
            if (dataType.Type == ColumnType.DATETIME) {
                // Localized value might break some installations.
                sqlValue = base.SqlValue(dataType, notNull, value).ReplaceSimple("T", " ");
            } else {
                sqlValue = base.SqlValue(dataType, notNull, value);
            }

            return sqlValue;
        }
    }
}
