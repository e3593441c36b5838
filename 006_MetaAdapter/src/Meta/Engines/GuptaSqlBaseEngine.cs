/*
 * Maps a column type from any supported source dialect onto the smaller set of types this target
 * engine accepts, and reports the engine's identifier length, quoting and schema support.
 * SanitizedDataType starts a new ColumnDataType bound to this engine from the source type, then
 * rewrites its type and sizes according to the source type. For types it first turns into another
 * type it also handles, such as oversized character columns becoming TEXT, it re-enters itself.
 * Interval types are handed to the base ColumnDefaultMapping, and any result without a column
 * format is returned as Unknown.
 */
using System;
using Meta.Extensions;

namespace Meta.Engines;

public class GuptaSqlBaseEngine : BaseEngine
{
    public override int MaxIdentifierLength => 36;
    public override char OpeningDelimiter => '"';
    public override char ClosingDelimiter => '"';
    public override EngineType Type => EngineType.GuptaSqlBase;
    public override bool SupportsSchemas => true;

    public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null)
    {
        // The switch and the money scale test read dataType.ColumnType, the source type, while
        // every rewrite goes to r, so later cases still see the original type after r has changed.
        var r = new ColumnDataType(Type).Use(dataType);

        switch (dataType.ColumnType)
        {
            // Boolean and small ints -> smallint
            case ColumnType.BIT:
            case ColumnType.BOOLEAN:
                // Boolean values become a small integer with their sizes left as they came, while
                // the one-byte cases below also clear them.
                r.ColumnType = ColumnType.I2;
                break;
            case ColumnType.UI1:
            case ColumnType.I1:
                r.ColumnType = ColumnType.I2;
                r.ClearSizes();
                break;
            case ColumnType.I2: // SMALLINT
            case ColumnType.I4: // INTEGER
                r.ClearSizes();
                break;
            // No big INTEGER / BIGINT: map 3/4/8-byte ints to INTEGER
            case ColumnType.UI2:
            case ColumnType.I3:
            case ColumnType.UI3:
            case ColumnType.UI4:
            case ColumnType.I8:
            case ColumnType.UI8:
            case ColumnType.YEAR:
                // All wider or unsigned integers and YEAR share INTEGER, the widest integer this
                // mapping uses; for example UI8 becomes I4 with no sizes.
                r.ColumnType = ColumnType.I4; // INTEGER
                r.ClearSizes();
                break;

            // Decimal / numeric: may need DOUBLE PRECISION if precision > 15
            case ColumnType.DECIMAL:
                // Example: DECIMAL(10,2) passes through as DECIMAL(10,2), while DECIMAL(18,4)
                // becomes DOUBLE with precision and scale cleared.
                if (r.Precision <= 15)
                {
                    // Keep DECIMAL up to 15
                    r.Precision = r.Precision;
                }
                else
                {
                    r.ColumnType = ColumnType.DOUBLE; // => DOUBLE PRECISION in SQLBase
                    r.ClearSizes();
                }
                break;

            // Character types : VARCHAR(n).n can go up to 4000
            case ColumnType.CHAR:
            case ColumnType.VARCHAR:
            case ColumnType.NCHAR:
            case ColumnType.NVARCHAR:
                // Over 4000 -> TEXT or NTEXT
                if (r.PrecisionIsLarger(4000))
                {
                    // Example: VARCHAR(5000) becomes TEXT, or NTEXT when IsTextMultiByte reports
                    // the type as multi-byte; the recursive call then reaches the TEXT or NTEXT
                    // case, which clears the sizes.
                    r.ColumnType = r.ColumnType.IsTextMultiByte() ? ColumnType.NTEXT : ColumnType.TEXT;
                    r = SanitizedDataType(r, attributes); // fall into the TEXT case
                }
                break;

            // HIERARCHYID: not supported natively; treat as VARCHAR(255)
            case ColumnType.HIERARCHYID:
                r.ColumnType = ColumnType.VARCHAR;
                r.Precision = 255;
                // Any source default is dropped together with the change to a 255-character
                // string.
                r.DefaultValue = null;
                break;

            // Binary types : BLOB
            case ColumnType.VARBIT:
            case ColumnType.VARBINARY:
            case ColumnType.IMAGE_mssql:
            case ColumnType.RAW_ora:
                r.ColumnType = ColumnType.BLOB;
                // The recursive pass lands in the BLOB case below, which clears the sizes, so
                // VARBINARY(200) ends as a plain BLOB.
                r = SanitizedDataType(r, attributes);
                break;

            // Temporal : DATE / TIME / TIMESTAMP
            case ColumnType.DATETIME2_mssql:
            case ColumnType.TIMESTAMP:
            case ColumnType.SMALLDATETIME_mssql:
            case ColumnType.TIMESTAMP_WITH_TZ:
                // Timestamps with or without a time zone all become DATETIME, so a zone offset is
                // not part of the resulting type.
                r.ColumnType = ColumnType.DATETIME;
                break;
            case ColumnType.TIMESPAN:
            case ColumnType.INTERVAL:
                // Interval types replace r entirely with the base mapping built from the source
                // dataType, so nothing set on r before this point survives.
                r = ColumnDefaultMapping(dataType, attributes);
                break;

            // Long binary / large object : BLOB
            case ColumnType.BINARY:
            case ColumnType.VARBINARYMAX_mssql:
            case ColumnType.BLOB:
            case ColumnType.TINYBLOB_mysql:
            case ColumnType.MEDIUMBLOB_mysql:
            case ColumnType.LONGBLOB_mysql:
            case ColumnType.TIMESTAMP_BIN:
            case ColumnType.LONG_RAW_ora:
            case ColumnType.OID_pg:
            case ColumnType.UserDefinedType:
                r.ColumnType = ColumnType.BLOB;
                r.ClearSizes();
                break;

            // Long character / large text : TEXT
            case ColumnType.VARCHARMAX_mssql:
            case ColumnType.TEXT:
            case ColumnType.TINYTEXT_mysql:
            case ColumnType.MEDIUMTEXT_mysql:
            case ColumnType.LONGTEXT_mysql:
            case ColumnType.CITEXT: // no case-insensitive builtin
            case ColumnType.GEOGRAPHY:
            case ColumnType.GEOMETRY:
            case ColumnType.XML:
            case ColumnType.LONG_ora:
            case ColumnType.HSTORE_pg:
                r.ColumnType = ColumnType.TEXT;
                r.ClearSizes();
                break;

            case ColumnType.NVARCHARMAX_mssql:
            case ColumnType.NTEXT:
            case ColumnType.JSON:
            case ColumnType.JSONB:
                r.ColumnType = ColumnType.NTEXT;
                r.ClearSizes();
                break;

            // floats / doubles
            case ColumnType.FLOAT_binprecision:
                r.ColumnType = ColumnType.FLOAT;
                break;

            // Oracle ROWID/UROWID -> CHAR(18)
            case ColumnType.ROWID_ora:
            case ColumnType.UROWID_ora:
                r.ColumnType = ColumnType.CHAR;
                r.Precision = 18;
                r.Scale = -1;
                break;

            // Postgres network types / enums / sets / GUID -> VARCHAR
            case ColumnType.CIDR_pg:
            case ColumnType.INET_pg:
            case ColumnType.MACADDR_pg:
                r.ColumnType = ColumnType.VARCHAR;
                r.Precision = 50;
                break;
            case ColumnType.ENUM:
            case ColumnType.SET_mysql:
                r.ColumnType = ColumnType.VARCHAR;
                r.Precision = 255;
                break;
            case ColumnType.GUID:
                r.ColumnType = ColumnType.VARCHAR; // store as string
                r.Precision = 38;                  // e.g. {8-4-4-4-12} + braces
                break;

            // MONEY families : no MONEY type → decimal
            case ColumnType.MONEY_FRAC4:
            case ColumnType.MONEY_FRAC2:
            case ColumnType.SMALLMONEY_mssql:
                // MONEY_FRAC2 gives DECIMAL(15,2), and MONEY_FRAC4 or SMALLMONEY give
                // DECIMAL(15,4); 15 is the largest precision the DECIMAL case keeps as decimal.
                r.ColumnType = ColumnType.DECIMAL;
                r.Precision = 15;                                      // stay below the 15 cutoff
                r.Scale = dataType.ColumnType == ColumnType.MONEY_FRAC2 ? 2 : 4;
                break;
        }

        // Runs after every case, including recursive results and source types with no case, which
        // keep the source type.
        if (r.Format == Meta.Model.DataTypeSizeFormat.Unknown)
        {
            r.ColumnType = ColumnType.Unknown;
        }

        return r;
    }
}
