/*
 * Maps source column types to the types this Spark SQL target accepts and sets its identifier
 * rules: backtick delimiters, schema support and no identifier length limit. SanitizedDataType
 * clears all sizes of its copy up front, so only branches that set precision or scale again carry
 * them through. Long character types re-enter the method as NTEXT. Types with no branch fall to
 * the default case and become Unknown.
 */
using System;
using Meta;
using Meta.Interfaces;
using Meta.Extensions;

namespace Meta.Engines {
    public class SparkSqlEngine : BaseEngine {

        public SparkSqlEngine() {
        }

        public override char OpeningDelimiter { get { return '`'; } }
        public override char ClosingDelimiter { get { return '`'; } }
        public override bool SupportsSchemas { get { return true; } }
        /// <summary>
        /// int.MaxValue places no length limit on identifiers.
        /// </summary>
        public override int MaxIdentifierLength { get { return int.MaxValue; } }

        public override EngineType Type {
            get {
                return EngineType.SparkSql;
            }
        }
        
        public override string Escape(string value) {
            return EscapeBackslashAndQuote(value);
        }
        
        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null) {

            ColumnDataType t = new ColumnDataType (EngineType.SparkSql).Use (dataType);
            // Sizes are cleared once here, so every branch starts unsized unless it restores them
            // from dataType.
            t.ClearSizes ();
            
            switch (dataType.ColumnType) {
                case ColumnType.BIT:
                case ColumnType.BOOLEAN:
                    t.ColumnType = ColumnType.BOOLEAN;
                    break;
                case ColumnType.I1:
                    t.ColumnType = ColumnType.I1;
                    t.ClearSizes ();
                    break;
                case ColumnType.UI1:
                case ColumnType.I2:
                    t.ColumnType = ColumnType.I2;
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
                    t.ColumnType = ColumnType.I8;
                    t.ClearSizes ();
                    break;
                    
                case ColumnType.FLOAT:
                    // The source precision decides the width: FLOAT(53) becomes DOUBLE, while
                    // FLOAT(24) or lower stays FLOAT. The precision on t stays cleared.
                    t.ColumnType = dataType.Precision > 24 ? ColumnType.DOUBLE : ColumnType.FLOAT;
                    break;
                    
                case ColumnType.DOUBLE:
                    t.ColumnType = ColumnType.DOUBLE;
                    break;

                case ColumnType.DECIMAL:
                    t.ColumnType = ColumnType.DECIMAL;
                    // Sizes are restored from the source because they were cleared above, then
                    // limited: DECIMAL(50,10) becomes DECIMAL(38,10), and a negative scale such as
                    // -2 is raised to 0.
                    t.SetSizes(dataType.Precision, dataType.Scale);
                    t.PrecisionLimit(1, 38);
                    t.ScaleLimit(0, t.Precision); // Supposedly the scale must be less or equal to precision.
                    break;
                    
                case ColumnType.MONEY_FRAC4:
                case ColumnType.MONEY_FRAC2:
                case ColumnType.SMALLMONEY_mssql:
                    // This is often ridiculously out of range. Just use the default mapping.
                    t =  ColumnDefaultMapping(dataType, attributes);
                    break;
                    
                case ColumnType.FLOAT_binprecision:
                    // Doesn't support non decimal precision for floating point values.
                    t.ColumnType = ColumnType.FLOAT;
                    // The binary precision is converted by
                    // OracleEngine.FromBinaryToDecimalPrecision and stored on the FLOAT.
                    t.Precision = OracleEngine.FromBinaryToDecimalPrecision(dataType.Precision);
                    break;

                case ColumnType.DATE:
                    t.ColumnType = ColumnType.DATE;
                    break;

                case ColumnType.TIME:
                case ColumnType.DATETIME:
                case ColumnType.DATETIME2_mssql:
                case ColumnType.TIMESTAMP:
                case ColumnType.SMALLDATETIME_mssql:
                    // TIME has no separate type here and becomes TIMESTAMP, like the date-time
                    // types.
                    t.ColumnType = ColumnType.TIMESTAMP;
                    break;

                case ColumnType.TIMESTAMP_WITH_TZ:
                    t.ColumnType = ColumnType.TIMESTAMP_WITH_TZ;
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
                    
                    // Precision of 8000 and above is treated as long text: VARCHAR(8000) becomes
                    // NTEXT and re-enters the method, where the NTEXT branch ends the recursion;
                    // VARCHAR(100) becomes NVARCHAR(100).
                    if (dataType.Precision == 8000 || dataType.PrecisionIsLarger(8000)) {
                        t.ColumnType = ColumnType.NTEXT;
                        t = SanitizedDataType(t, attributes); // Lets see whether we should use some blob type.
                    } else {
                        t.ColumnType = dataType.ColumnType.IsTextFixedWidth() ? ColumnType.NCHAR : ColumnType.NVARCHAR;
                        // The source precision is restored here because the copy was cleared
                        // before the switch.
                        t.Precision = dataType.Precision;
                    }
                    break;

                case ColumnType.GUID:
                    t.ColumnType = ColumnType.NVARCHAR;
                    // 36 characters fit a GUID in its hyphenated text form.
                    t.Precision = 36;
                    break;

                case ColumnType.UI8:
                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.TEXT:
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.MEDIUMTEXT_mysql:
                case ColumnType.LONGTEXT_mysql:
                case ColumnType.NTEXT:
                case ColumnType.CITEXT:
                case ColumnType.SQLVARIANT:
                case ColumnType.HIERARCHYID:
                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                case ColumnType.XML:
                case ColumnType.ARRAY:
                case ColumnType.JSON:
                case ColumnType.JSONB:
                case ColumnType.ENUM:
                case ColumnType.SET_mysql:
                case ColumnType.LONG_ora:
                case ColumnType.ROWID_ora:
                case ColumnType.UROWID_ora:
                case ColumnType.CIDR_pg:
                case ColumnType.INET_pg:
                case ColumnType.MACADDR_pg:
                case ColumnType.HSTORE_pg:
                case ColumnType.CSTRING:
                
                    // UI8 is grouped with the text types, so unsigned 64-bit columns also become
                    // NTEXT; no size is set, since the copy was already cleared.
                    t.ColumnType = ColumnType.NTEXT;
                    
                    break;
                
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
                case ColumnType.BFILE_ora:
                case ColumnType.OID_pg:
                    // Binary, bit-string and file-reference types all become unsized BINARY.
                    t.ColumnType = ColumnType.BINARY;
                    t.ClearSizes ();
                    break;
                
                // Any type without a branch becomes Unknown.
                default: t.ColumnType = ColumnType.Unknown; break;
            }
            if (t.Format == Meta.Model.DataTypeSizeFormat.Unknown)
                t.ColumnType = ColumnType.Unknown;
            return t;
        }
    }
}
