/*
 * Converts column types from many source engines into types this Postgres-derived target can hold,
 * and adjusts literal and default values to match. SanitizedDataType starts from a copy of the
 * incoming type and rewrites only the fields each case needs. Wide character types re-enter it, so
 * a long CHAR becomes VARCHAR and a longer VARCHAR becomes VARCHARMAX_mssql. SqlValue and
 * DefaultValueString take the Postgres base output and change only the geometry and GUID-default
 * cases. A result whose format is unknown is returned as ColumnType.Unknown.
 */
using System;
using Meta;
using Util;
using Meta.Interfaces;
using Meta.Databases.Postgres;
using static Meta.Extensions.ColumnTypeExtensions;

namespace Meta.Engines {
    public class RedShiftEngine : PostgresEngine {

        /// <summary>
        /// Largest VARCHAR precision kept as VARCHAR; SanitizedDataType moves longer VARCHAR and
        /// NVARCHAR columns to VARCHARMAX_mssql.
        /// </summary>
        public const int CHAR_MAX_P = 65535;
        public const int BINARY_MAX_P = 32766;

        public RedShiftEngine() {
        }

        public override EngineType Type {
            get {
                return EngineType.RedShift;
            }
        }

        public override bool IsDataWarehouse => false;

        /// <summary>
        /// The switch writes only to t, a new ColumnDataType built from the input by Use. Types not
        /// named in the switch, and the Postgres-specific ones listed near its end, keep the copied
        /// type and sizes.
        /// </summary>
        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null) {
            var t = new ColumnDataType(Type).Use(dataType);

            switch (dataType.ColumnType) {
                case ColumnType.BIT:
                    t.ColumnType = ColumnType.BOOLEAN;
                    break;
                case ColumnType.GUID:
                    t.ColumnType = ColumnType.VARCHAR;
                    t.Precision = 36;
                    break;

                case ColumnType.UI1:
                case ColumnType.I1:
                    t.ColumnType = ColumnType.I2;
                    // The integer type alone fixes the range, so sizes are cleared; unsigned bytes
                    // (0 to 255) do not fit a signed byte and need I2.
                    t.ClearSizes();
                    break;
                case ColumnType.I2:
                case ColumnType.I4:
                    t.ClearSizes();
                    break;
                case ColumnType.UI2:
                case ColumnType.I3:
                case ColumnType.UI3:
                case ColumnType.YEAR:
                    // Unsigned 16-bit and 24-bit values and years all fit in a 32-bit signed
                    // integer.
                    t.ColumnType = ColumnType.I4;
                    t.ClearSizes();
                    break;

                case ColumnType.UI4:
                case ColumnType.I8:
                case ColumnType.UI8:
                    // UI4 values above the signed 32-bit limit need 64 bits.
                    t.ColumnType = ColumnType.I8;
                    t.ClearSizes();
                    break;

                case ColumnType.ROWID_ora:
                case ColumnType.UROWID_ora:
                    t.ColumnType = ColumnType.CHAR;
                    // ROWID values are kept as fixed 18-character text, with scale set to -1 along
                    // with the precision.
                    t.Precision = 18;
                    t.Scale = -1;
                    break;


                case ColumnType.CHAR:
                case ColumnType.NCHAR:
                    t.ColumnType = ColumnType.CHAR;
                    // Example: CHAR(5000) becomes VARCHAR(5000) and re-enters the method, where it
                    // stays VARCHAR because 5000 is not above CHAR_MAX_P; CHAR(70000) goes on to
                    // VARCHARMAX_mssql.
                    if (t.PrecisionIsLarger(4096))
                    {
                        t.ColumnType = ColumnType.VARCHAR;
                        t = SanitizedDataType(t, attributes);
                    }
                    break;
                    
                case ColumnType.VARCHAR:
                case ColumnType.NVARCHAR:
                    t.ColumnType = ColumnType.VARCHAR;
                    // The recursive call lands in the VARCHARMAX_mssql branch below, which clears
                    // the sizes and does not recurse, so the chain ends there.
                    if (t.PrecisionIsLarger(CHAR_MAX_P))
                    {
                        t.ColumnType = ColumnType.VARCHARMAX_mssql;
                        t = SanitizedDataType(t, attributes);
                    }
                    break;

                case ColumnType.TINYTEXT_mysql:
                case ColumnType.INTERVAL_YEAR_MONTH:
                case ColumnType.INTERVAL_DAY_SECOND:
                    t.ColumnType = ColumnType.VARCHAR;
                    t.Precision = 255;
                    break;
                    
                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                    // With no attributes or no target database info, the null-conditional chain
                    // yields null, which is not true, so spatial columns fall back to VARCHAR.
                    t.ColumnType = attributes?.TargetDb?.SupportsSpatial == true ? ColumnType.GEOMETRY : ColumnType.VARCHAR;
                    t.ClearSizes();
                    break;
                case ColumnType.MONEY_FRAC4:
                case ColumnType.MONEY_FRAC2:
                case ColumnType.SMALLMONEY_mssql:
                    // This is often ridiculously out of range. Just use the default mapping.
                    t = ColumnDefaultMapping(dataType, attributes);
                    break;


                case ColumnType.DATETIME:
                case ColumnType.DATETIME2_mssql:
                case ColumnType.SMALLDATETIME_mssql:
                    t.ColumnType = ColumnType.TIMESTAMP;
                    break;
                    
                case ColumnType.FLOAT_binprecision:
                    t.ColumnType = ColumnType.FLOAT;
                    break;

                case ColumnType.HIERARCHYID:
                    t.ColumnType = ColumnType.VARCHAR;
                    t.Precision = 255;
                    break;
                    
                case ColumnType.ENUM:
                case ColumnType.SET_mysql:
                    t.ColumnType = ColumnType.VARCHAR;
                    t.Precision = 255;
                    // The source default value is not carried over to the VARCHAR column.
                    t.DefaultValue = null;
                    break;

                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.TEXT:
                case ColumnType.MEDIUMTEXT_mysql:
                case ColumnType.LONGTEXT_mysql:
                case ColumnType.NTEXT:
                case ColumnType.BINARY:
                case ColumnType.VARBINARY:
                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.IMAGE_mssql:
                case ColumnType.BLOB:
                case ColumnType.TINYBLOB_mysql:
                case ColumnType.MEDIUMBLOB_mysql:
                case ColumnType.LONGBLOB_mysql:
                case ColumnType.TIMESTAMP_BIN:
                case ColumnType.XML:
                case ColumnType.LONG_ora:
                case ColumnType.RAW_ora:
                case ColumnType.LONG_RAW_ora:
                    // Long text, binary, XML and raw types all become VARCHARMAX_mssql with no
                    // size.
                    t.ColumnType = ColumnType.VARCHARMAX_mssql;
                    t.ClearSizes ();
                    break;
                    
                case ColumnType.CIDR_pg:
                case ColumnType.INET_pg:
                case ColumnType.MACADDR_pg:
                case ColumnType.OID_pg:
                case ColumnType.HSTORE_pg:
                case ColumnType.TABLE:
                case ColumnType.AssemblyType:
                case ColumnType.UserDefinedType:
                    // These types keep the copied type and sizes unchanged.
                    break;
            }
            // Whatever the branches produced, a result whose Format is Unknown is normalised to
            // ColumnType.Unknown so callers can test a single value.
            if((t.Format == Meta.Model.DataTypeSizeFormat.Unknown))
            	t.ColumnType = ColumnType.Unknown;
            return t;
        }

        public override string SqlValue (SimpleDataType dataType, bool notNull, object value) {
            var sqlValue = base.SqlValue(dataType, notNull, value);
            // Only GEOMETRY values are rewrapped; every other type returns the Postgres literal
            // unchanged.
            if(dataType.Type != ColumnType.GEOMETRY)
                return sqlValue;
            // The base literal text is placed inside ST_GeomFromText('...') so the database builds
            // the geometry from its text form.
            return "ST_GeomFromText('"+sqlValue+"')";
        }

        public override string DefaultValueString (IDefaultValue defaultValue, ColumnType columnType) {
            string defaultStr;
            // Only Guid defaults are handled here; every other default type uses the Postgres
            // rule.
            switch(defaultValue.Type) {
                case DefaultValueType.Guid:
                    // We can't have default uuid values that work, so we just set it to empty string.
                    defaultStr = (columnType == ColumnType.GUID || columnType.IsText()) ? "''" : "NULL";
                    break;
                default:
                    defaultStr = base.DefaultValueString(defaultValue, columnType);
                    break;
            }
            return defaultStr;
        }
    }
}
