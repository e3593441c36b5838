/*
 * Maps a column data type from any source engine onto a type the Sybase ASE engine accepts. It
 * starts from a copy of the source type and changes only its ColumnType, sizes or default value.
 * When a character or binary type is too long, it is given a new type and passed through the same
 * method again, so the second pass applies the rules of the new type. Money, interval and
 * bit-string types are handed to ColumnDefaultMapping instead. The engine also uses square-bracket
 * identifier delimiters, has no statement delimiter and reports that views can be read as tables.
 */
using Meta.Extensions;

namespace Meta.Engines;

public class SybaseAseEngine : BaseSybaseEngine
{
    public SybaseAseEngine() { }

    public override EngineType Type => EngineType.SybaseAse;
    public override char OpeningDelimiter => '[';
    public override char ClosingDelimiter => ']';
    public override bool CanReadViewsAsTables => true;
    public override string? StatementDelimiter => null;

    public override ColumnDataType SanitizedDataType(
        ColumnDataType dataType,
        DatabaseAttributes? attributes = default)
    {
        // The copy is built for this engine's Type from the source column through Use. Every case
        // below edits this copy, and a type without a case keeps it unchanged apart from the
        // format check at the end.
        var result = new ColumnDataType(Type).Use(dataType);

        switch (dataType.ColumnType)
        {
            case ColumnType.BOOLEAN: result.ColumnType = ColumnType.BIT; break;
            // YEAR and the odd-sized integers move to a wider integer type with their sizes
            // cleared. For example, I1 becomes I2, I3 becomes I4 and UI3 becomes UI4.
            case ColumnType.YEAR: result.ColumnType = ColumnType.I4; result.ClearSizes(); break;
            case ColumnType.I1: result.ColumnType = ColumnType.I2; result.ClearSizes(); break;
            case ColumnType.I3: result.ColumnType = ColumnType.I4; result.ClearSizes(); break;
            case ColumnType.UI3: result.ColumnType = ColumnType.UI4; result.ClearSizes(); break;
            case ColumnType.UI1:
            case ColumnType.I2:
            case ColumnType.UI2:
            case ColumnType.I4:
            case ColumnType.UI4:
            case ColumnType.I8:
            case ColumnType.UI8: result.ClearSizes(); break;

            case ColumnType.RAW_ora: result.ColumnType = ColumnType.BINARY; break;
            case ColumnType.FLOAT_binprecision: result.ColumnType = ColumnType.FLOAT; break;

            // GUID becomes BINARY with precision 16. The default is set to null, so no source GUID
            // default expression is carried into the binary column.
            case ColumnType.GUID:
                result.ColumnType = ColumnType.BINARY;
                result.Precision = 16;
                result.DefaultValue = null;
                break;
            case ColumnType.DOUBLE: result.ColumnType = ColumnType.FLOAT; break;

            case ColumnType.CHAR:
            case ColumnType.VARCHAR:
            case ColumnType.NCHAR:
            case ColumnType.NVARCHAR:
                // A precision above 32767 switches to a MAX type: text that IsTextMultiByte
                // reports as multi-byte goes to NVARCHAR_MAX_sybase, and other text goes to
                // VARCHAR_MAX_sybase. The recursive call switches on the new type, which has no
                // case here, so only the final format check applies. For example, VARCHAR(40000)
                // ends as VARCHAR_MAX_sybase.
                if (result.PrecisionIsLarger(32767))
                {
                    result.ColumnType = result.ColumnType.IsTextMultiByte() ? ColumnType.NVARCHAR_MAX_sybase : ColumnType.VARCHAR_MAX_sybase; // VARCHAR multiBytes MAX, otherwise VARCHAR MAX
                    result = SanitizedDataType(result, attributes);
                }
                break;

            case ColumnType.VARBINARY:
                // A VARBINARY above 32767 becomes IMAGE_mssql, and the recursive pass lands in the
                // IMAGE case below, which clears the sizes. For example, VARBINARY(50000) ends as
                // IMAGE with no precision.
                if (result.PrecisionIsLarger(32767))
                {
                    result.ColumnType = ColumnType.IMAGE_mssql; // IMAGE
                    result = SanitizedDataType(result, attributes);
                }
                break;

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
                result.ColumnType = ColumnType.IMAGE_mssql; // IMAGE
                result.ClearSizes();
                break;

            case ColumnType.VARBIT:
                // ColumnDefaultMapping replaces the result entirely, so the copy built above is
                // discarded for this type.
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            case ColumnType.MONEY_FRAC4:
            case ColumnType.MONEY_FRAC2:
            case ColumnType.SMALLMONEY_mssql:
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            // HIERARCHYID becomes VARCHAR(255), and its source default is dropped.
            case ColumnType.HIERARCHYID:
                result.ColumnType = ColumnType.VARCHAR;
                result.Precision = 255;
                result.DefaultValue = null;
                break;

            case ColumnType.TINYTEXT_mysql:
            case ColumnType.MEDIUMTEXT_mysql:
            case ColumnType.LONGTEXT_mysql:
            case ColumnType.GEOGRAPHY:
            case ColumnType.GEOMETRY:
            case ColumnType.LONG_ora:
                result.ColumnType = ColumnType.TEXT;
                result.ClearSizes();
                break;

            // Unbounded single-byte text, XML and hstore all become TEXT with sizes cleared. The
            // unicode and JSON types in the next group become NTEXT instead.
            case ColumnType.VARCHARMAX_mssql:
            case ColumnType.TEXT:
            case ColumnType.CITEXT:
            case ColumnType.XML:
            case ColumnType.HSTORE_pg:
                result.ColumnType = ColumnType.TEXT;
                result.ClearSizes();
                break;

            case ColumnType.NVARCHARMAX_mssql:
            case ColumnType.JSON:
            case ColumnType.JSONB:
                result.ColumnType = ColumnType.NTEXT;
                result.ClearSizes();
                break;

            // All date-time variants, including the time-zone one, become DATETIME and keep
            // whatever precision they carried.
            case ColumnType.DATETIME2_mssql:
            case ColumnType.TIMESTAMP:
            case ColumnType.SMALLDATETIME_mssql:
            case ColumnType.TIMESTAMP_WITH_TZ: result.ColumnType = ColumnType.DATETIME; break;

            case ColumnType.TIMESPAN:
            case ColumnType.INTERVAL:
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            // Both row id types share one CHAR width, the larger of the two, and Scale is reset to
            // -1.
            case ColumnType.ROWID_ora:
            case ColumnType.UROWID_ora:
                result.ColumnType = ColumnType.CHAR;
                result.Precision = 18; // ROWID(10), UROWID(18)
                result.Scale = -1;
                break;

            case ColumnType.CIDR_pg:
            case ColumnType.INET_pg:
            case ColumnType.MACADDR_pg:
                result.ColumnType = ColumnType.VARCHAR;
                result.Precision = 50; // max=43
                break;

            case ColumnType.ENUM:
            case ColumnType.SET_mysql:
                result.ColumnType = ColumnType.VARCHAR;
                result.Precision = 255;
                break;
        }

        // Any result whose Format is None is reported as ColumnType.Unknown. This check also runs
        // at the end of every recursive pass.
        if (result.Format == Meta.Model.DataTypeSizeFormat.Unknown)
            result.ColumnType = ColumnType.Unknown;

        return result;
    }
}
