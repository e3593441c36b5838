/*
 * Maps source column types onto types a NuoDB target accepts, and declares schema support,
 * double-quote delimiters and identifiers of up to 128 characters. Only SanitizedDataType is
 * overridden; value and default handling come from BaseEngine. The mapping widens small and
 * unsigned integers and turns all fixed and variable text into NVARCHAR. Long text goes to
 * NVARCHARMAX_mssql, and most binary and structured data goes to BLOB.
 */
using Meta.Extensions;
using Util;

namespace Meta.Engines
{
    /// <summary>
    /// http://doc.nuodb.com/Latest/Default.htm#Qsg/DatabaseApplicationDevelopment/Defining-Table-Columns.htm
    /// </summary>
    public class NuoDbEngine : BaseEngine
    {
        #region Properties

        public override bool SupportsSchemas => true;
        public override int MaxIdentifierLength => 128;
        public override char OpeningDelimiter => '"';
        public override char ClosingDelimiter => '"';
        public override EngineType Type => EngineType.NuoDb;

        #endregion Properties

        #region Types

        /// <summary>
        /// Starts from a ColumnDataType for this engine filled by Use from the source type. Cases
        /// change the type and sometimes the size; source types without a case keep what they got
        /// from Use.
        /// </summary>
        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
        {
            var scdt = new ColumnDataType(Type).Use(dataType);
            var t = dataType.ColumnType;

            switch (t)
            {
                // One-byte and signed two-byte integers become I2 with their sizes cleared.
                case ColumnType.UI1:
                case ColumnType.I1:
                case ColumnType.I2:
                    scdt.ColumnType = ColumnType.I2;
                    scdt.ClearSizes();
                    break;

                // UI2 joins I4 here, and UI4 and UI8 join I8 below.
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

                // FLOAT and DOUBLE both become DOUBLE. Unlike the integer cases, their sizes are
                // left in place.
                case ColumnType.FLOAT:
                case ColumnType.DOUBLE:
                    scdt.ColumnType = ColumnType.DOUBLE;
                    break;

                case ColumnType.TIMESTAMP:
                    scdt.ColumnType = ColumnType.DATETIME;
                    break;

                case ColumnType.TIMESPAN:
                case ColumnType.INTERVAL:
                    scdt = ColumnDefaultMapping(dataType, attributes);
                    break;

                // All four text types become NVARCHAR and keep the source precision, with no
                // length limit applied.
                case ColumnType.CHAR:
                case ColumnType.VARCHAR:
                case ColumnType.NCHAR:
                case ColumnType.NVARCHAR:
                    scdt.ColumnType = ColumnType.NVARCHAR;
                    break;

                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.MEDIUMTEXT_mysql:
                case ColumnType.LONGTEXT_mysql:
                case ColumnType.HIERARCHYID:
                case ColumnType.XML:
                case ColumnType.JSON:
                case ColumnType.SET_mysql:
                case ColumnType.LONG_ora:
                    // The NVARCHARMAX_mssql type name is reused as the target type for long text,
                    // XML, JSON and SET values.
                    scdt.ColumnType = ColumnType.NVARCHARMAX_mssql;
                    break;

                case ColumnType.BIT:
                case ColumnType.BOOLEAN:
                    scdt.ColumnType = ColumnType.BOOLEAN;
                    break;

                case ColumnType.BINARY:
                    // BINARY keeps its own type and size. Variable and large binary, spatial,
                    // JSONB and user-defined types go to BLOB below.
                    scdt.ColumnType = ColumnType.BINARY;
                    break;

                case ColumnType.VARBIT:
                case ColumnType.VARBINARY:
                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.IMAGE_mssql:
                case ColumnType.BLOB:
                case ColumnType.TINYBLOB_mysql:
                case ColumnType.MEDIUMBLOB_mysql:
                case ColumnType.LONGBLOB_mysql:
                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                case ColumnType.JSONB:
                case ColumnType.RAW_ora:
                case ColumnType.LONG_RAW_ora:
                case ColumnType.AssemblyType:
                case ColumnType.UserDefinedType:
                    scdt.ColumnType = ColumnType.BLOB;
                    break;

                case ColumnType.GUID:
                    scdt.ColumnType = ColumnType.NVARCHAR;
                    // A GUID is held as NVARCHAR with a fixed precision of 38.
                    scdt.Precision = 38;
                    break;

                case ColumnType.MONEY_FRAC2:
                case ColumnType.MONEY_FRAC4:
                case ColumnType.SMALLMONEY_mssql:
                    // Intervals above and money types here are handed to ColumnDefaultMapping,
                    // whose result replaces scdt.
                    scdt = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.TEXT:
                case ColumnType.NTEXT:
                    scdt.ColumnType = ColumnType.NTEXT;
                    break;

                case ColumnType.DATETIME2_mssql:
                case ColumnType.SMALLDATETIME_mssql:
                case ColumnType.TIMESTAMP_WITH_TZ:
                    scdt.ColumnType = ColumnType.DATETIME;
                    break;

                case ColumnType.ROWID_ora:
                case ColumnType.UROWID_ora:
                    scdt.ColumnType = ColumnType.NVARCHAR;
                    scdt.Precision = 18;
                    // Row identifiers become NVARCHAR of 18, with Scale set to -1 instead of
                    // cleared.
                    scdt.Scale = -1;
                    break;

                // Case-insensitive text, network-address, key/value and CSTRING sources become
                // NTEXT, as TEXT and NTEXT do above.
                case ColumnType.CITEXT:
                case ColumnType.CIDR_pg:
                case ColumnType.INET_pg:
                case ColumnType.MACADDR_pg:
                case ColumnType.HSTORE_pg:
                case ColumnType.CSTRING:
                    scdt.ColumnType = ColumnType.NTEXT;
                    break;
            }

            // Runs after every case: an Unknown Format turns the column type itself into Unknown.
            if (scdt.Format == Meta.Model.DataTypeSizeFormat.Unknown)
            {
                scdt.ColumnType = ColumnType.Unknown;
            }

            return scdt;
        }

        #endregion Types
    }
}
