/*
 * Specializes the MySQL engine for MariaDB by replacing only the column type mapping; quoting,
 * escaping, default values and literal rendering come from MySqlEngine. SanitizedDataType turns a
 * column from any source engine into a MariaDB type. It consults the server version in attributes
 * for JSON and fractional-second support, and re-runs itself on an intermediate type when one
 * mapping builds on another. Types with no case keep the type and sizes they arrived with, such as
 * SQLVARIANT or TINYTEXT. A result whose Format is Unknown is marked Unknown.
 */
using Meta.Interfaces;
using System;
using System.Data.Common;
using Util;

namespace Meta.Engines
{
    public class MariaDbEngine : MySqlEngine
    {
        public MariaDbEngine()
        {
        }

        public override EngineType Type => EngineType.MariaDB;

        public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null)
        {
            // The switch reads the input's type; the recursive calls below pass c, so they switch
            // on the rewritten type instead.
            ColumnDataType c = new ColumnDataType(EngineType.MariaDB).Use(dataType);

            switch (dataType.ColumnType)
            {
                case ColumnType.UI1:
                case ColumnType.I1:
                case ColumnType.I2:
                case ColumnType.UI2:
                case ColumnType.I3:
                case ColumnType.UI3:
                case ColumnType.I4:
                case ColumnType.UI4:
                case ColumnType.I8:
                case ColumnType.UI8:
                case ColumnType.YEAR:
                    c.ClearSizes();
                    break;

                case ColumnType.FLOAT:
                    c.PrecisionLimit(-1, Int32.MaxValue);
                    c.ClearScale();
                    break;

                case ColumnType.DOUBLE:
                    c.ClearSizes();
                    break;

                case ColumnType.DECIMAL:
                    c.PrecisionLimit(1, 65, 65);
                    c.ScaleLimitToPrecision(0, 38);
                    break;

                case ColumnType.MONEY_FRAC4:
                case ColumnType.MONEY_FRAC2:
                case ColumnType.SMALLMONEY_mssql:
                    // These cases replace c entirely with the base ColumnDefaultMapping result,
                    // discarding what Use put into it; TIMESPAN, INTERVAL and the row id types
                    // below do the same.
                    c = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.CHAR:
                case ColumnType.NCHAR:
                    c.ClearScale();
                    // CHAR or NCHAR longer than 255 becomes TEXT with no sizes; CHAR(300) yields
                    // TEXT, while CHAR(200) stays CHAR.
                    if (c.PrecisionIsLarger(255))
                    {
                        c.ColumnType = ColumnType.TEXT;
                        c.ClearSizes();
                    }
                    break;

                case ColumnType.VARCHAR:
                case ColumnType.NVARCHAR:
                    c.ClearScale();
                    // Lengths above 16383 become TEXT, and so does anything above 255 when
                    // attributes report a major version below 5. With null attributes the lifted
                    // comparison is false, so only the 16383 limit applies.
                    if (c.PrecisionIsLarger(16383) || ((attributes?.MajorVersion < 5) && (c.Precision > 255)))
                    {
                        c.ColumnType = ColumnType.TEXT;
                        c.ClearSizes();
                    }
                    break;

                case ColumnType.HIERARCHYID:
                    c.ColumnType = ColumnType.VARCHAR;
                    c.Precision = 255;
                    c.ClearScale();
                    // The default value is dropped together with the change to VARCHAR(255).
                    c.DefaultValue = null;
                    break;

                case ColumnType.VARBINARY:
                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.IMAGE_mssql:
                case ColumnType.BLOB:
                case ColumnType.LONGBLOB_mysql:
                case ColumnType.TIMESTAMP_BIN:
                case ColumnType.LONG_RAW_ora:
                case ColumnType.OID_pg:
                case ColumnType.UserDefinedType:
                    // Binary and opaque types, including user-defined ones, all land on LONGBLOB
                    // with no sizes.
                    c.ColumnType = ColumnType.LONGBLOB_mysql;
                    c.ClearSizes();
                    break;

                case ColumnType.RAW_ora:
                    c.ColumnType = ColumnType.BINARY;
                    // RAW is re-run as BINARY so that the 255-byte split in the BINARY case
                    // applies to it.
                    c = SanitizedDataType(c, attributes);
                    break;

                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.TEXT:
                case ColumnType.NTEXT:
                case ColumnType.CITEXT:
                case ColumnType.GEOGRAPHY:
                case ColumnType.GEOMETRY:
                case ColumnType.XML:
                case ColumnType.LONG_ora:
                case ColumnType.HSTORE_pg:
                    c.ColumnType = ColumnType.LONGTEXT_mysql;
                    c.ClearSizes();
                    break;

                case ColumnType.JSON:
                case ColumnType.JSONB:
                    // Native JSON is chosen only when attributes confirm version 10.2.7 or later;
                    // null attributes fall back to LONGTEXT.
                    c.ColumnType = attributes?.VersionAtLeast("10.2.7") == true ? ColumnType.JSON : ColumnType.LONGTEXT_mysql;
                    c.ClearSizes();
                    break;

                case ColumnType.TIME:
                    c.ClearScale();
                    // Fractional-second precision is kept, limited through PrecisionLimit(0, 6),
                    // only when the server is known to be 5.6.0 or later; otherwise it is set to
                    // -1.
                    if (attributes?.VersionAtLeast("5.6.0") == true)
                        c.PrecisionLimit(0, 6);
                    else
                        c.Precision = -1;
                    break;

                case ColumnType.DATE:
                    c.ClearSizes();
                    break;

                case ColumnType.DATETIME:
                case ColumnType.SMALLDATETIME_mssql:
                    c.ColumnType = ColumnType.DATETIME;
                    c.ClearScale();
                    if (attributes?.VersionAtLeast("5.6.0") == true)
                        c.PrecisionLimit(0, 6);
                    else
                        c.Precision = -1;
                    break;

                case ColumnType.DATETIME2_mssql:
                    c.ColumnType = ColumnType.DATETIME;
                    // Precision is bounded first, and the re-run through the DATETIME case then
                    // clears the scale and applies the version rule.
                    c.PrecisionLimit(0, 6, 6);
                    c = SanitizedDataType(c, attributes);
                    break;

                case ColumnType.TIMESPAN:
                case ColumnType.INTERVAL:
                    c = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.ROWID_ora:
                case ColumnType.UROWID_ora:
                    c = ColumnDefaultMapping(dataType, attributes);
                    break;

                case ColumnType.BOOLEAN:
                    // Booleans become I1 directly, with sizes cleared.
                    c.ColumnType = ColumnType.I1;
                    c.ClearSizes();
                    break;

                case ColumnType.TIMESTAMP:
                case ColumnType.TIMESTAMP_WITH_TZ:
                    // TIMESTAMP kinds become DATETIME without passing through the DATETIME case,
                    // so their precision and scale stay as given.
                    c.ColumnType = ColumnType.DATETIME;
                    break;

                case ColumnType.FLOAT_binprecision:
                    c.ColumnType = ColumnType.FLOAT;
                    c.ClearSizes();
                    break;

                case ColumnType.BIT:
                    c.PrecisionLimit(1, 64, 1);
                    c.ClearScale();
                    break;

                case ColumnType.BINARY:
                    if (c.PrecisionIsLarger(255))
                    {
                        c.ColumnType = ColumnType.VARBINARY;
                        // BINARY longer than 255 is re-run as VARBINARY, which the VARBINARY case
                        // maps to LONGBLOB; BINARY(300) therefore ends as LONGBLOB.
                        c = SanitizedDataType(c, attributes);
                    }
                    else
                    {
                        c.PrecisionLimit(1, 255, 255);
                        c.ClearScale();
                    }
                    break;

                case ColumnType.GUID:
                    c.ClearSizes();
                    break;

                case ColumnType.CIDR_pg:
                case ColumnType.INET_pg:
                case ColumnType.MACADDR_pg:
                    c.ColumnType = ColumnType.VARCHAR;
                    // Network address types become VARCHAR(50); the scale is not cleared here.
                    c.Precision = 50;
                    break;

                case ColumnType.ENUM:
                    c.ColumnType = ColumnType.ENUM;
                    break;

                case ColumnType.SET_mysql:
                    c.ColumnType = ColumnType.SET_mysql;
                    break;

                case ColumnType.VARBIT:
                    c.ColumnType = ColumnType.BINARY;
                    // Bits become bytes by integer division plus one and are then re-run through
                    // BINARY. For example, 10 bits gives 10/8+1 = 2, so BINARY(2), and 2040 bits
                    // gives 256, which goes on to VARBINARY and then LONGBLOB.
                    c.Precision = (dataType.Precision / 8) + 1;
                    c = SanitizedDataType(c, attributes);
                    break;
            }

            if (c.Format == Meta.Model.DataTypeSizeFormat.Unknown)
                c.ColumnType = ColumnType.Unknown;

            return c;
        }
    }
}
