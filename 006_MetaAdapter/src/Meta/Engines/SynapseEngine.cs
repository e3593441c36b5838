/*
 * Describes Azure Synapse as a SQL Server-derived target. It always uses encryption, supports
 * schemas, limits identifiers to 128 characters, counts as a data warehouse and cannot create
 * comments. Type mapping copies the source type and rewrites it case by case. Lengths above the
 * CHAR_MAX_P, NCHAR_MAX_P and BINARY_MAX_P limits switch to MAX types through a second pass.
 * DefaultValueString turns parsed defaults into literal text for this engine, or null when none
 * fits. The static helpers strip column names for Parquet external tables and build external-table
 * names from a table name and an optional timestamp.
 */
using System;
using System.Collections.Frozen;
using System.Globalization;
using System.Linq;
using Meta.Interfaces;
using Util.Extensions;

namespace Meta.Engines;

public class SynapseEngine : SqlServerEngine
{
    /// <summary>
    /// These are the lengths above which character, national character and binary columns become
    /// MAX types in SanitizedDataType.
    /// </summary>
    public const int CHAR_MAX_P = 8000;
    public const int NCHAR_MAX_P = 4000;
    public const int BINARY_MAX_P = 8000;

    public SynapseEngine() { }

    public override EngineType Type => EngineType.Synapse;
    public override bool AlwaysUsesEncryption => true;
    public override bool SupportsSchemas => true;
    public override char OpeningDelimiter => '[';
    public override char ClosingDelimiter => ']';
    public override int MaxIdentifierLength => 128;
    public override bool IsDataWarehouse => true;
    public override bool SupportsCommentsCreation => false;

    /// <summary>
    /// Only column names are altered: each backslash, slash, tab and semicolon becomes an
    /// underscore, so a column named a/b;c becomes a_b_c. Names of other objects, and calls with a
    /// null metaType, pass through unchanged.
    /// </summary>
    protected override string SanitizedIdentifierText(string name, MetadataObjectType? metaType = default)
        => metaType != MetadataObjectType.Column
            ? name
            : name.Replace('\\', '_')
                  .Replace('/', '_')
                  .Replace('\t', '_')
                  .Replace(';', '_');

    public override ColumnDataType SanitizedDataType(
        ColumnDataType dataType,
        DatabaseAttributes? attributes = default)
    {
        // The copy is built for this engine's Type from the source column through Use. Types
        // without a case keep it unchanged apart from the final format check.
        var result = new ColumnDataType(Type).Use(dataType);

        switch (dataType.ColumnType)
        {
            case ColumnType.BIT:
            case ColumnType.BOOLEAN:
                result.ColumnType = ColumnType.BIT;
                result.ClearSizes();
                break;

            // Unsigned and odd-sized integers are moved to the signed I2, I4 or I8 shown, always
            // with sizes cleared. UI1 goes to I2, UI2 and UI3 go to I4, and UI4 and UI8 go to I8.
            case ColumnType.UI1:
            case ColumnType.I1: result.ColumnType = ColumnType.I2; result.ClearSizes(); break;
            case ColumnType.I2: result.ColumnType = ColumnType.I2; result.ClearSizes(); break;

            case ColumnType.UI2:
            case ColumnType.I3:
            case ColumnType.UI3: result.ColumnType = ColumnType.I4; result.ClearSizes(); break;
            case ColumnType.I4: result.ColumnType = ColumnType.I4; result.ClearSizes(); break;
            case ColumnType.YEAR: result.ColumnType = ColumnType.I4; result.ClearSizes(); break;

            case ColumnType.UI4:
            case ColumnType.I8:
            case ColumnType.UI8:
                result.ColumnType = ColumnType.I8;
                result.ClearSizes();
                break;

            // DOUBLE becomes FLOAT with precision fixed at 53.
            case ColumnType.DOUBLE:
                result.ColumnType = ColumnType.FLOAT;
                result.Precision = 53;
                break;

            // A precision of -1 leaves the decimal untouched. Otherwise precision is limited to
            // 38, and a scale below -1 is folded into the precision. For example, precision 10
            // with scale -3 becomes precision 13 with scale 0. The 38 limit is applied again
            // because this shift can push the precision past it.
            case ColumnType.DECIMAL:
                if (result.Precision != -1)
                {
                    result.PrecisionLimit(38);
                    if (result.Scale < -1)
                    {
                        result.Precision -= result.Scale;
                        result.Scale = 0;
                        result.PrecisionLimit(38);
                    }
                }
                break;

            case ColumnType.MONEY_FRAC4:
            case ColumnType.MONEY_FRAC2:
            case ColumnType.SMALLMONEY_mssql:
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            // Naive date-time types become DATETIME2_mssql, and PrecisionLimit(-1, 7) is applied
            // to the precision they carry. The time-zone type below also becomes DATETIME2_mssql,
            // but has its sizes cleared instead.
            case ColumnType.DATETIME:
            case ColumnType.DATETIME2_mssql:
            case ColumnType.TIMESTAMP:
            case ColumnType.SMALLDATETIME_mssql:
                result.ColumnType = ColumnType.DATETIME2_mssql;
                result.PrecisionLimit(-1, 7);
                break;

            case ColumnType.TIMESTAMP_WITH_TZ:
                result.ColumnType = ColumnType.DATETIME2_mssql;
                result.ClearSizes();
                break;

            case ColumnType.TIMESPAN:
            case ColumnType.INTERVAL:
                result = ColumnDefaultMapping(dataType, attributes);
                break;

            // Lengths above 8000 switch to VARCHARMAX_mssql, and the second pass hits the
            // VARCHARMAX case, which clears sizes. For example, VARCHAR(9000) ends as VARCHARMAX
            // with no length.
            case ColumnType.CHAR:
            case ColumnType.VARCHAR:
                if (result.PrecisionIsLarger(CHAR_MAX_P))
                {
                    result.ColumnType = ColumnType.VARCHARMAX_mssql;
                    result = SanitizedDataType(result, attributes);
                }
                break;

            // National lengths above 4000 switch to NVARCHARMAX_mssql, and the second pass clears
            // sizes in that case. For example, NVARCHAR(5000) ends as NVARCHARMAX with no length.
            case ColumnType.NCHAR:
            case ColumnType.NVARCHAR:
                if (result.PrecisionIsLarger(NCHAR_MAX_P))
                {
                    result.ColumnType = ColumnType.NVARCHARMAX_mssql;
                    result = SanitizedDataType(result, attributes);
                }
                break;

            case ColumnType.VARCHARMAX_mssql:
                result.ColumnType = ColumnType.VARCHARMAX_mssql;
                result.ClearSizes();
                break;

            // All unbounded text, variant, spatial, array, XML and JSON types become
            // NVARCHARMAX_mssql with sizes cleared.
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
            case ColumnType.ARRAY:
            case ColumnType.JSON:
            case ColumnType.JSONB:
            case ColumnType.LONG_ora:
            case ColumnType.HSTORE_pg:
                result.ColumnType = ColumnType.NVARCHARMAX_mssql;
                result.ClearSizes();
                break;

            // HIERARCHYID becomes NVARCHAR(1024). Unlike the Sybase and Teradata mappings, it
            // keeps its default value.
            case ColumnType.HIERARCHYID:
                result.ColumnType = ColumnType.NVARCHAR;
                result.Precision = 1024;
                break;

            // Binary lengths above 8000 switch to VARBINARYMAX_mssql, and the second pass clears
            // the sizes.
            case ColumnType.BINARY:
            case ColumnType.VARBINARY:
                if (result.PrecisionIsLarger(BINARY_MAX_P))
                {
                    result.ColumnType = ColumnType.VARBINARYMAX_mssql;
                    result = SanitizedDataType(result, attributes);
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
                result.ColumnType = ColumnType.VARBINARYMAX_mssql;
                result.ClearSizes();
                break;

            case ColumnType.VARBIT: result = ColumnDefaultMapping(dataType, attributes); break;

            // TIMESTAMP_BIN becomes BINARY(8). The second pass runs the BINARY case, and because 8
            // is not above BINARY_MAX_P, it stays BINARY(8).
            case ColumnType.TIMESTAMP_BIN:
                result.ColumnType = ColumnType.BINARY;
                result.Precision = 8;
                result = SanitizedDataType(result, attributes);
                break;

            // https://docs.oracle.com/en/database/oracle/oracle-database/19/sqlrf/Data-Types.html
            case ColumnType.RAW_ora:
                // The second pass applies the 8000 binary limit to the RAW length, so a longer RAW
                // ends as VARBINARYMAX_mssql.
                result.ColumnType = ColumnType.VARBINARY;
                result = SanitizedDataType(result, attributes);
                break;

            // https://docs.oracle.com/en/database/oracle/oracle-database/19/sqlrf/Data-Types.html
            case ColumnType.FLOAT_binprecision:
                // The precision is passed through OracleEngine.FromBinaryToDecimalPrecision before
                // being stored on the FLOAT.
                result.ColumnType = ColumnType.FLOAT;
                result.Precision = OracleEngine.FromBinaryToDecimalPrecision(result.Precision);
                break;

            // https://docs.oracle.com/en/database/oracle/oracle-database/19/sqlrf/Data-Types.html
            // VARCHAR2(13)
            case ColumnType.INTERVAL_YEAR_MONTH:
                result.ColumnType = ColumnType.VARCHAR;
                result.Precision = 13;
                break;

            // https://docs.oracle.com/en/database/oracle/oracle-database/19/sqlrf/Data-Types.html
            // VARCHAR2(29)
            case ColumnType.INTERVAL_DAY_SECOND:
                result.ColumnType = ColumnType.VARCHAR;
                result.Precision = 29;
                break;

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

        // Any result whose Format is None is reported as ColumnType.Unknown. This also runs at the
        // end of every recursive pass.
        if (result.Format == Meta.Model.DataTypeSizeFormat.Unknown)
            result.ColumnType = ColumnType.Unknown;

        return result;
    }

    // NONCLUSTERED COLUMNSTORE VertiPaq Filestore
    // https://docs.microsoft.com/en-us/sql/t-sql/statements/create-columnstore-index-transact-sql?view=azure-sqldw-latest
    private readonly FrozenSet<ColumnType> nonIndexableTypes = FrozenSet.ToFrozenSet(
    [
        ColumnType.VARCHARMAX_mssql,
        ColumnType.VARBINARYMAX_mssql,
        ColumnType.NVARCHARMAX_mssql,
        ColumnType.GEOMETRY,
        ColumnType.IMAGE_mssql,
    ]);
    /// <summary>
    /// Types in this set are reported as non-indexable for this engine. The set is built once per
    /// engine instance and is frozen.
    /// </summary>
    public override FrozenSet<ColumnType> NonIndexableTypes => nonIndexableTypes;

    public override string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType)
    {
        // Arms are tried in order. DATE and DATETIME2 literals that start with
        // V_DEFAULT_DATE_LITERAL are handled first and return the value after its first ten
        // characters. BIT defaults "1" and "0" become true and false before the generic literal
        // rules could return them as numbers.
        var value = defaultValue.LiteralString;
        // A DATE or DATETIME2 literal of 10 or 12 characters that starts with a quote is returned
        // as is. Otherwise the default's Type decides. Quoted text that begins with ' or N' and
        // ends with ' is kept. Text that decimal.TryParse accepts in the invariant culture is kept
        // as a number. Anything else gives null, so N'abc' and 42.5 survive while abc becomes
        // null. MinDate picks the matching minimum-date constant for DATE, DATETIME2, DATETIME or
        // SMALLDATETIME, and null for other columns.
        return columnType switch
        {
            ColumnType.DATE or
            ColumnType.DATETIME2_mssql when defaultValue.IsLiteral && value.StartsWithSimple(Variables.V_DEFAULT_DATE_LITERAL)
                => value.Substring(10),

            ColumnType.BIT when value.EqualsSimple("1") => "true",
            ColumnType.BIT when value.EqualsSimple("0") => "false",

            ColumnType.DATE or
            ColumnType.DATETIME2_mssql when defaultValue.IsLiteral && value.Length is 10 or 12 && value.StartsWith('\'') => value,
            _ => defaultValue.Type switch
                {
                    DefaultValueType.None => null,

                    DefaultValueType.LiteralString or
                    DefaultValueType.Manual => value.EndsWithSimple("'") && (value.StartsWithSimple("'") || value.StartsWithSimple("N'"))
                        ? // if quoted
                        value
                        : decimal.TryParse(value, NumberStyles.Number, CultureInfo.InvariantCulture, out _)
                            ? value // if number
                            : null,

                    DefaultValueType.MinDate => columnType switch
                    {
                        ColumnType.DATE or
                        ColumnType.DATETIME2_mssql => Variables.V_DEFAULT_MINDATE_DATE,
                        ColumnType.DATETIME => Variables.V_DEFAULT_MINDATE_DATETIME,
                        ColumnType.SMALLDATETIME_mssql => Variables.V_DEFAULT_MINDATE_SMALLDATETIME,
                        _ => null,
                    },

                    _ => null,
                }
        };
    }

    /// <summary>
    /// Only Parquet external tables are affected. Every space, comma, semicolon, brace,
    /// parenthesis, newline, tab and equals sign is removed rather than replaced, so "order id(1)"
    /// becomes "orderid1". Distinct names such as "a b" and "ab" both become "ab". Other storage
    /// formats return the name unchanged.
    /// </summary>
    public static string SanitizeColumnName(string columnName, FileStorage.StorageFormatType storageFormat)
        => storageFormat == FileStorage.StorageFormatType.Parquet
            // https://learn.microsoft.com/en-us/sql/t-sql/statements/create-external-table-as-select-transact-sql?view=azure-sqldw-latest#arguments-2
            // 91301=In the definition of external table 'ext_r82d8db0d39c44e8e9469404c2980b88b_20250214145451', there are one or more column names which contains one of ' ,;{}()\n\t='.
            ? string.Concat(columnName.Where(c => !" ,;{}()\n\t=".Contains(c)))
            : columnName;

    /// <summary>
    /// With a timestamp, NameAppend receives the 14-digit stamp followed by _ext. Without one, it
    /// receives just _ext. Calls with different timestamps therefore give distinct names for the
    /// same table.
    /// </summary>
    public static QualifiedName ExternalTable_GetName(QualifiedName tableName, DateTime? timestamp = default)
        => timestamp != null
            ? tableName.NameAppend($"{GetTimestampPart(timestamp.Value)}_ext")
            : tableName.NameAppend("_ext");

    /// <summary>
    /// Formats the timestamp as given, with no time-zone conversion, as 14 digits: year, month,
    /// day, 24-hour hour, minute and second.
    /// </summary>
    public static string GetTimestampPart(DateTime timestamp)
        => $"{timestamp:yyyyMMddHHmmss}";
}
