/*
 * Maps a source column type onto a type for this engine. It starts from a new ColumnDataType for
 * this engine filled from the source by Use and overrides only the cases listed, so an unlisted
 * type keeps its source type and sizes. I3, UI3 and YEAR widen to I4, and the other integers keep
 * their type, all with sizes cleared. Long text and binary families collapse to TEXT and BLOB, and
 * a result whose Format is Unknown is finally marked ColumnType.Unknown.
 */
using System;

using lib = Meta;

namespace Meta.Engines
{
    public class PervasiveEngine : BaseAnsiEngine
    {
        public PervasiveEngine() { }

        public override EngineType Type { get { return EngineType.Pervasive; } }

        public override bool SupportsSchemas { get { return false; } }

        /// <summary>
        /// The switch reads from dataType and writes only to newDataType. Money, INTERVAL and
        /// TIMESPAN replace the result entirely with ColumnDefaultMapping for the original column.
        /// </summary>
        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
        {
            ColumnDataType newDataType = new ColumnDataType(EngineType.Pervasive).Use(dataType);

            switch (dataType.ColumnType)
            {
                case ColumnType.I3:
                case ColumnType.UI3:
                case ColumnType.YEAR:
                    newDataType.ColumnType = ColumnType.I4;
                    newDataType.ClearSizes();
                    break;
                case ColumnType.I1:
                case ColumnType.I2:
                case ColumnType.I4:
                case ColumnType.I8:
                case ColumnType.UI1:
                case ColumnType.UI2:
                case ColumnType.UI4:
                case ColumnType.UI8:
                    // Type is correct, but size may need to be adjusted
                    newDataType.ClearSizes();
                    break;
                case ColumnType.BOOLEAN:
                    newDataType.ColumnType = ColumnType.BIT;
                    break;

                // Do not have precision
                case ColumnType.MONEY_FRAC2:
                case ColumnType.MONEY_FRAC4:
                case ColumnType.SMALLMONEY_mssql:
                    // The Access database has problems parsing money values formatted as a string like $0.00 
                    // so set it to just the string type.
                    newDataType = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.ENUM:
                case ColumnType.SET_mysql:
                case ColumnType.HIERARCHYID:
                    // Enumerated, set and hierarchy values are carried as VARCHAR(255), and the
                    // source default value is cleared.
                    newDataType.ColumnType = ColumnType.VARCHAR;
                    newDataType.Precision = 255;
                    newDataType.DefaultValue = null;
                    break;

                case ColumnType.BINARY:
                case ColumnType.RAW_ora:
                    newDataType.ColumnType = ColumnType.BINARY;

                    // BINARY keeps its length up to 255, and a longer one becomes an unsized BLOB.
                    // BINARY(100) stays BINARY(100), while BINARY(300) becomes BLOB.
                    if (newDataType.Precision > 255)
                    {
                        newDataType.ColumnType = ColumnType.BLOB;
                        newDataType.ClearSizes();
                    }

                    break;

                case ColumnType.VARBIT:
                case ColumnType.VARBINARY:
                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.IMAGE_mssql:
                case ColumnType.BLOB:
                case ColumnType.TINYBLOB_mysql:
                case ColumnType.MEDIUMBLOB_mysql:
                case ColumnType.LONGBLOB_mysql:
                case ColumnType.TIMESTAMP_BIN:
                case ColumnType.LONG_RAW_ora:
                case ColumnType.OID_pg:
                case ColumnType.UserDefinedType:
                    newDataType.ColumnType = ColumnType.BLOB;
                    newDataType.ClearSizes();
                    break;

                case ColumnType.TEXT:
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.MEDIUMTEXT_mysql:
                case ColumnType.LONGTEXT_mysql:
                case ColumnType.NTEXT:
                case ColumnType.CITEXT:
                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                case ColumnType.XML:
                case ColumnType.LONG_ora:
                case ColumnType.HSTORE_pg:
                case ColumnType.JSON:
                case ColumnType.JSONB:
                    newDataType.ColumnType = ColumnType.TEXT;
                    newDataType.ClearSizes();
                    break;

                case ColumnType.DATETIME2_mssql:
                case ColumnType.SMALLDATETIME_mssql:
                    newDataType.ColumnType = ColumnType.DATETIME;
                    break;
                case ColumnType.TIMESTAMP_WITH_TZ:
                    newDataType.ColumnType = ColumnType.TIMESTAMP;
                    break;

                case ColumnType.INTERVAL:
                case ColumnType.TIMESPAN:
                    newDataType = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.ROWID_ora    : 
                case ColumnType.UROWID_ora   :
                    newDataType.ColumnType = ColumnType.CHAR;
                    // Row identifiers become CHAR(18), with scale set to -1.
                    newDataType.Precision = 18;
                    newDataType.Scale = -1;
                    break;

                case ColumnType.FLOAT_binprecision:
                    newDataType.ColumnType = ColumnType.FLOAT;
                    newDataType.ClearSizes();
                    break;

                case ColumnType.NCHAR:
                    newDataType.ColumnType = ColumnType.CHAR;
                    break;

                case ColumnType.NVARCHAR:
                    // NVARCHAR is kept only when the attributes report version 10 or later. With
                    // null attributes the comparison with true fails and VARCHAR is used.
                    newDataType.ColumnType = attributes?.VersionAtLeast("10") == true ? ColumnType.NVARCHAR : ColumnType.VARCHAR;
                    break;

                case ColumnType.CIDR_pg: 
                case ColumnType.INET_pg:
                case ColumnType.MACADDR_pg:
                    // Network address types are stored as VARCHAR(50).
                    newDataType.ColumnType = ColumnType.VARCHAR;
                    newDataType.Precision = 50;
                    break;
            }

            // Runs after every case, including the ColumnDefaultMapping results, so any result
            // whose Format is Unknown leaves with ColumnType.Unknown.
            if (newDataType.Format == Meta.Model.DataTypeSizeFormat.Unknown) newDataType.ColumnType = ColumnType.Unknown;

            return newDataType;
        }
    }
}
