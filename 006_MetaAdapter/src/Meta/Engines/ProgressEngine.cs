/*
 * Maps a source column type onto a type for this engine, starting from a new ColumnDataType for
 * this engine filled from the source by Use and overriding only the cases listed. Unsigned and
 * odd-width integers move to signed types: UI1 to I2; UI2, I3, UI3 and YEAR to I4; UI4 and UI8 to
 * I8. National character types drop to CHAR and VARCHAR, GUIDs become BINARY(16), long text and
 * binary families collapse to TEXT and BLOB, and date-times become TIMESTAMP. A result whose
 * Format is Unknown is finally marked ColumnType.Unknown.
 */
using System;

namespace Meta.Engines
{
    public class ProgressEngine : OdbcEngine
    {
        public ProgressEngine() { }

        public override EngineType Type { get { return EngineType.Progress; } }

        public override bool SupportsSchemas { get { return true; } }

        public override bool CanTruncateTable
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// The switch reads from dataType and writes only to newDataType. Money, INTERVAL and
        /// TIMESPAN instead replace the result with ColumnDefaultMapping for the original column.
        /// </summary>
        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
        {
            ColumnDataType newDataType = new ColumnDataType(EngineType.Progress).Use(dataType);

            switch (dataType.ColumnType)
            {
                case ColumnType.UI1:
                    // Unsigned bytes reach 255, past a signed byte's 127, so I2 is the smallest
                    // signed type that holds them.
                    newDataType.ColumnType = ColumnType.I2;
                    newDataType.ClearSizes();
                    break;
                case ColumnType.I1:
                case ColumnType.I2:
                case ColumnType.I4:
                    // Type is correct, but size may need to be adjusted
                    newDataType.ClearSizes();
                    break;
                case ColumnType.UI2:
                case ColumnType.I3:
                case ColumnType.UI3:
                case ColumnType.YEAR:
                    // UI2 values up to 65535 exceed I2's 32767, so they widen to I4 along with the
                    // three-byte and year types.
                    newDataType.ColumnType = ColumnType.I4;
                    newDataType.ClearSizes();
                    break;

                case ColumnType.UI4:
                case ColumnType.I8:
                case ColumnType.UI8:
                    // UI4 values up to 4294967295 exceed I4's 2147483647, so they move to I8.
                    newDataType.ColumnType = ColumnType.I8;
                    newDataType.ClearSizes();
                    break;

                case ColumnType.NCHAR:
                    newDataType.ColumnType = ColumnType.CHAR;
                    break;

                case ColumnType.NVARCHAR:
                    newDataType.ColumnType = ColumnType.VARCHAR;
                    break;

                case ColumnType.GUID:
                    // The Microsoft OleDb Oracle provider doesn't properly handle 
                    // columns of the oracle guid type (FieldType=$92, typeName="")
                    newDataType.ColumnType = ColumnType.BINARY;
                    // The length is 16 bytes, the size of one GUID, and the source default value
                    // is cleared.
                    newDataType.Precision = 16;
                    newDataType.DefaultValue = null;
                    break;

                case ColumnType.MONEY_FRAC4:
                case ColumnType.MONEY_FRAC2:
                case ColumnType.SMALLMONEY_mssql:
                    // The Access database has problems parsing money values formatted as a string like $0.00 
                    // so set it to just the string type.
                    newDataType = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.ENUM:
                case ColumnType.HIERARCHYID:
                case ColumnType.SET_mysql:
                    newDataType.ColumnType = ColumnType.VARCHAR;
                    // Enumerated, set and hierarchy values are carried as VARCHAR(255), and the
                    // source default value is cleared.
                    newDataType.Precision = 255;
                    newDataType.DefaultValue = null;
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

                case ColumnType.RAW_ora: // On Oracle 10g, max 2000
                    newDataType.ColumnType = ColumnType.BINARY;
                    // The length is copied from the source precision as is, with no cap applied in
                    // this branch.
                    newDataType.Precision = dataType.Precision;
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

                case ColumnType.INTERVAL:
                    newDataType = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.DATETIME:
                case ColumnType.DATETIME2_mssql    :
                case ColumnType.SMALLDATETIME_mssql:
                    // DATETIME is rewritten as well, so all three date-time variants leave as
                    // TIMESTAMP with their sizes untouched.
                    newDataType.ColumnType = ColumnType.TIMESTAMP;
                    break;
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
                case ColumnType.BOOLEAN:
                    newDataType.ColumnType = ColumnType.BIT;
                    break;
                case ColumnType.FLOAT_binprecision:
                    // Only the type name changes here, and the source sizes stay in place.
                    newDataType.ColumnType = ColumnType.FLOAT;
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
