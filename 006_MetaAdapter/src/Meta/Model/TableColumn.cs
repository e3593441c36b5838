/*
 * Describes one table column for schema work and converts its type between text, the ColumnType
 * enum and .NET types. Derived per-engine classes register a factory in the shared Creator map,
 * and NewColumn looks it up by the engine's type; the dictionary indexer throws
 * KeyNotFoundException for an engine type with no entry. Type text goes through ParseTypeNameExt,
 * which moves any bracketed precision and scale into DataType, then through ParseTypeName or
 * SetDataType to DataType.FindDefinition, which decides DataType.ColumnType. StrColumnType and
 * StrToColumnType translate ColumnType to and from resolved strings. StrToColumnType narrows by
 * string length and one character position before a full comparison, and throws
 * SwitchExpressionException for null or unmatched text. DataTypesCompatible tests type pairs
 * against the static ImmutableHashSet groups, and Ddl joins name, type, nullability and default
 * into one definition line.
 */
using Meta.Interfaces;
using System.Collections.Immutable;
using System.Runtime.CompilerServices;
using System.Text;
using Util.Extensions;

namespace Meta.Model;

/// <summary>
/// Class keeps relevant information relating to column defintions
/// </summary>
public abstract class TableColumn
{
    /// <summary>
    /// Dictionary for column entity mapping, in the form of EngineType : delegate constructor with two parameters.
    /// </summary>
    public static readonly Dictionary<EngineType, Func<IEngine, string, TableColumn>> Creator = [];

    /// <summary>
    /// Constructor, initializes a blank column
    /// </summary>
    protected TableColumn() => DataType = new ColumnDataType();

    /// <summary>
    /// Constructor, initializes a blank column with default data for a given engine.
    /// </summary>
    /// <param name="engine">The database engine.</param>
    protected TableColumn(IEngine engine)
    {
        // Engine is get-only and is assigned only here. Columns built with the parameterless
        // constructor keep a null Engine and a null Default for their whole life.
        Engine = engine;
        // DataType is built from engine.Type. ParseTypeName and SetDataType later resolve names
        // through this instance's FindDefinition, so type lookups run against the ColumnDataType
        // created here.
        DataType = new ColumnDataType(engine.Type);
        // Default starts as an engine-bound DefaultValue rather than null. For every engine-built
        // column, DefaultClause and HasDefault therefore pass their null checks and rely on the
        // value's own LiteralString, IsLiteral and Empty state.
        Default = new DefaultValue(engine);
    }

    /// <summary>
    /// Constructor, initializes a named column with default data for a given engine.
    /// </summary>
    /// <param name="name">The name of the column.</param>
    /// <param name="engine">The database engine.</param>
    protected TableColumn(string name, IEngine engine) : this(engine) => Name = name;

    /// <summary>
    /// Creates a new column object using the supplied engine type.
    /// </summary>
    /// <param name="engine">The database engine which contains the column.</param>
    /// <param name="columnName">The name of the column.</param>
    /// <returns>An instance of a class that derives from TableColumn.</returns>
    public static TableColumn NewColumn(IEngine engine, string columnName) => Creator[engine.Type](engine, columnName);

    /// <summary>
    /// The data type of the column
    /// </summary>
    public ColumnDataType DataType { get; set; }

    /// <summary>
    /// Eventual data type of the column after ETL processing.
    /// </summary>
    public ColumnDataType? DataTypeEventual { get; set; }

    /// <summary>
    /// Enumerated type of the column after ETL processing.
    /// </summary>
    public ColumnType EventualFinalType { get; set; }

    /// <summary>
    /// Determines the underlying system type for a given enumerated column type.
    /// </summary>
    /// <param name="type">The column type.</param>
    /// <returns>The type for the Standard C# datatype that binds to it.</returns>
    /// <exception cref="SwitchExpressionException">Thrown in the case of an unknown ColumnType.</exception>
    public static Type GetSystemType(ColumnType type) => type switch
        {
            ColumnType.UI1                  => typeof(byte),
            ColumnType.I1                   => typeof(sbyte),
            ColumnType.I2                   => typeof(short),
            ColumnType.UI2                  => typeof(ushort),
            ColumnType.I3                   => typeof(int),
            ColumnType.UI3                  => typeof(uint),
            ColumnType.I4                   => typeof(int),
            ColumnType.UI4                  => typeof(uint),
            ColumnType.I8                   => typeof(long),
            ColumnType.UI8                  => typeof(ulong),
            ColumnType.FLOAT                => typeof(float),
            ColumnType.DOUBLE               => typeof(double),
            ColumnType.DECIMAL              => typeof(decimal),
            ColumnType.DATE                 => typeof(DateTime),
            ColumnType.DATETIME             => typeof(DateTime),
            ColumnType.TIME                 => typeof(DateTime),
            ColumnType.TIMESTAMP            => typeof(DateTime),
            ColumnType.TIMESTAMP_BIN        => typeof(Array),
            ColumnType.YEAR                 => typeof(short),
            ColumnType.CHAR                 => typeof(string),
            ColumnType.VARCHAR              => typeof(string),
            ColumnType.NCHAR                => typeof(string),
            ColumnType.NVARCHAR             => typeof(string),
            ColumnType.BIT                  => typeof(bool),
            ColumnType.BOOLEAN              => typeof(bool),
            ColumnType.BINARY               => typeof(Array),
            ColumnType.VARBINARY            => typeof(Array),
            ColumnType.TEXT                 => typeof(string),
            ColumnType.TINYBLOB_mysql       => typeof(Array),
            ColumnType.TINYTEXT_mysql       => typeof(string),
            ColumnType.MEDIUMBLOB_mysql     => typeof(Array),
            ColumnType.MEDIUMTEXT_mysql     => typeof(string),
            ColumnType.LONGBLOB_mysql       => typeof(Array),
            ColumnType.LONGTEXT_mysql       => typeof(string),
            ColumnType.BLOB                 => typeof(Array),
            ColumnType.GUID                 => typeof(Guid),
            ColumnType.MONEY_FRAC4          => typeof(decimal),
            ColumnType.MONEY_FRAC2          => typeof(decimal),
            ColumnType.SMALLMONEY_mssql     => typeof(decimal),
            ColumnType.NTEXT                => typeof(string),
            ColumnType.IMAGE_mssql          => typeof(Array),
            ColumnType.SMALLDATETIME_mssql  => typeof(DateTime),
            ColumnType.SQLVARIANT           => typeof(object),
            ColumnType.DATETIME2_mssql      => typeof(DateTime),
            ColumnType.HIERARCHYID          => typeof(object),
            ColumnType.GEOGRAPHY            => typeof(object),
            ColumnType.GEOMETRY             => typeof(object),
            ColumnType.VARBINARYMAX_mssql   => typeof(Array),
            ColumnType.NVARCHARMAX_mssql    => typeof(string),
            ColumnType.VARCHARMAX_mssql     => typeof(string),
            ColumnType.XML                  => typeof(string),
            ColumnType.ARRAY                => typeof(Array),
            ColumnType.ENUM                 => typeof(Array),
            ColumnType.SET_mysql            => typeof(Array),
            ColumnType.LONG_ora             => typeof(Array),
            ColumnType.RAW_ora              => typeof(string),
            ColumnType.LONG_RAW_ora         => typeof(string),
            ColumnType.INTERVAL_YEAR_MONTH  => typeof(object),
            ColumnType.INTERVAL_DAY_SECOND  => typeof(object),
            ColumnType.BFILE_ora            => typeof(object),
            ColumnType.TIMESTAMP_WITH_TZ    => typeof(DateTime),
            ColumnType.TIMESPAN             => typeof(object),
            ColumnType.ROWID_ora            => typeof(object),
            ColumnType.UROWID_ora           => typeof(object),
            ColumnType.INTERVAL             => typeof(object),
            ColumnType.CIDR_pg              => typeof(string),
            ColumnType.CITEXT               => typeof(string),
            ColumnType.HSTORE_pg            => typeof(string),
            ColumnType.INET_pg              => typeof(string),
            ColumnType.MACADDR_pg           => typeof(string),
            ColumnType.OID_pg               => typeof(Array),
            ColumnType.JSON                 => typeof(string),
            ColumnType.JSONB                => typeof(string),
            ColumnType.AssemblyType         => typeof(object),
            ColumnType.FLOAT_binprecision   => typeof(float),
            _ => throw new SwitchExpressionException(type)
        };

    /// <summary>
    /// Collects the names of the data types from a set of columns.
    /// </summary>
    /// <param name="types">The array of column data types.</param>
    /// <returns>An array of string values representing the data type names associated with the provided columns.</returns>
    protected static string[] GetDataTypeNames(ColumnDataTypeDef[] types)
    {
        // Only the Name of each definition is kept and the input array is not modified. An empty
        // input array gives an empty result.
        var typeNames = types.Select(t => t.Name).ToList();

        // List.Sort on strings uses the default comparer, which is culture-sensitive. The order
        // can therefore differ from an ordinal sort for names that differ in case or accents.
        typeNames.Sort();

        // The collection expression copies the sorted list into a new array, so the caller owns
        // the result and can change it without affecting anything else.
        return [.. typeNames];
    }

    /// <summary>
    /// Parses the type name to replace the enumerated type for this column.
    /// </summary>
    /// <param name="typeName">The string representation of the type name.</param>
    /// <returns>An enumerated value representing the column type.</returns>
    public virtual ColumnType ParseTypeName(string? typeName)
    {
        // A null name and a name with no matching definition both end as ColumnType.Unknown. The
        // field is overwritten in every case, so a failed parse replaces any type the column held
        // before instead of keeping it.
        DataType.ColumnType = typeName is not null
                            ? DataType.FindDefinition(typeName)?.ColumnType ?? ColumnType.Unknown
                            : ColumnType.Unknown;

        // Returns the value just stored, so the result always equals DataType.ColumnType right
        // after the call.
        return DataType.ColumnType;
    }

    /// <summary>
    /// Parses the supplied string representation of a database type.
    /// </summary>
    /// <param name="typeString">The string which contains the type to be parsed.</param>
    /// <returns>An enumerated value representing the column type.</returns>
    public ColumnType ParseTypeNameExt(string? typeString)
    {
        // Null returns Unknown at once. Unlike ParseTypeName, this path leaves DataType completely
        // untouched, including its precision, scale and ColumnType.
        if (typeString == null) { return ColumnType.Unknown; }

        // Trimming first keeps the bracket index found below consistent with the string that is
        // later cut. Leading and trailing spaces never reach the name passed on.
        typeString = typeString.Trim();

        // When the trimmed text contains the resolved marker string, bracket parsing is skipped.
        // The whole text, brackets included, then goes to ParseTypeName, and precision and scale
        // keep their earlier values.
        if (!typeString.ContainsSimple(StringResolver.GetString(1332257361)))
        {
            // Only the first opening bracket matters for where the name ends; everything before it
            // is the candidate type name.
            var bracketIndex = typeString.IndexOfSimple('(');

            // Text without any opening bracket skips this block entirely. Precision and scale then
            // keep whatever they held before the call, and the text is looked up unchanged.
            if (bracketIndex > -1)
            {
                // Both start at -1, meaning not given. They stay -1 when the bracketed part has an
                // unexpected shape, such as three comma-separated values or a second opening
                // bracket.
                var precision = -1;
                var scale = -1;

                // The text is split on every opening bracket. Nested or repeated brackets give
                // more than two pieces, fail the length check below and leave both values at -1.
                var start = typeString.Split('(');

                // Example: DECIMAL(10,2) splits into DECIMAL and 10,2) while VARCHAR(50) splits
                // into VARCHAR and 50), both passing this check with exactly two pieces.
                if (start.Length == 2)
                {
                    // The comma count chooses the case: 10,2) gives two pieces and 50) gives one.
                    // Any other count matches no case and keeps the -1 defaults.
                    var subparts = start[1].Split(',');

                    switch (subparts.Length)
                    {
                        case 1:
                            // A single value is a precision: 50) loses its closing bracket and
                            // spaces and parses to 50. int.TryParse writes 0 to its out variable
                            // when parsing fails, so non-numeric text inside the brackets gives
                            // precision 0, not -1.
                            int.TryParse(subparts[0].Trim(')')
                                                     .Trim()
                                                     .ToLowerInvariant(), out precision);

                            scale = -1; // Since there wasn't a value specified
                            break;
                        case 2:
                            // Two values give precision and scale: 10 parses directly, and 2) has
                            // its bracket trimmed before parsing to 2. Default integer parsing
                            // accepts leading and trailing spaces, so 10, 2) also yields 10 and 2,
                            // while an unparsable piece stores 0.
                            int.TryParse(subparts[0],                  out precision);
                            int.TryParse(subparts[1].Trim(')'), out scale );
                            break;
                    }
                }

                // Precision and scale are written whenever a bracket was found, even if nothing
                // parsed. Earlier values are replaced by -1, by 0 from a failed parse, or by the
                // parsed numbers.
                DataType.Precision = precision;
                DataType.Scale     = scale;
                // Cutting at the bracket index leaves the bare name, so DECIMAL(10,2) becomes
                // DECIMAL. There is no second trim, so a space written before the bracket stays at
                // the end of the name handed to ParseTypeName.
                typeString         = typeString[..bracketIndex];
            }
        }

        // The stripped name goes through ParseTypeName, which sets DataType.ColumnType and returns
        // it. Precision and scale have already been stored at this point, even if the name is not
        // recognised.
        return ParseTypeName(typeString);
    }

    /// <summary>
    /// Initializes this object's column type from the type's string value.
    /// </summary>
    /// <param name="typeName">The string which represents the database type.</param>
    /// <returns>The definition for the column data type from this class's instance, if any was found.</returns>
    /// <remarks>If the supplied typeName is null, then the column type is set to Unknown.</remarks>
    public ColumnDataTypeDef? SetDataType(string? typeName)
    {
        // Null is handled before any lookup, so FindDefinition is never called with a null name
        // and the column type is reset to Unknown.
        if (typeName is null)
        {
            DataType.ColumnType = ColumnType.Unknown;
            return null;
        }

        // This is the same lookup as ParseTypeName, but the whole definition is kept so the caller
        // can read more from it than the enumerated type.
        var typeDef = DataType.FindDefinition(typeName);

        // A name with no definition sets Unknown and returns null. Callers must check the returned
        // definition for null in both the null-name case and the unmatched-name case.
        DataType.ColumnType = typeDef?.ColumnType ?? ColumnType.Unknown;
        return typeDef;
    }

    /// <summary>
    /// True if an auto incrementing identity column.
    /// </summary>
    public bool Incrementing { get; set; }

    /// <summary>
    /// A flag, if set then the auto incrementing identity column also has an accompanying sequence.
    /// </summary>
    public bool IncrementingSequence { get; set; }
    /// <summary>
    /// The initial value of an identity column.
    /// </summary>
    public long IncrementingSeed { get; set; }
    /// <summary>
    /// The amount to increment by per record.
    /// </summary>
    public long IncrementingIncrement { get; set; }

    /// <summary>
    /// The default value for the column.
    /// </summary>
    public IDefaultValue? Default { get; set; }

    /// <summary>
    /// Constructs a string representation of the default clause for the column, using the supplied database to
    /// resolve any matching constant value, using nomenclature for the database engine.
    /// </summary>
    /// <param name="db">The database object.</param>
    /// <param name="transformDefault">If true then allow for constants as defaults.</param>
    /// <returns>The default clause for the column.</returns>
    public string? DefaultClause(IDatabase db, bool transformDefault)
    {
        // A null Default yields null, so the caller writes no default clause for the column at
        // all.
        if (Default is { } defaultValue)
        {
            // Without transformation, only the literal text is used. A default that has no literal
            // string produces null, whatever else it holds.
            if (transformDefault == false)
            {
                // The resolved prefix string is joined directly to the literal with nothing in
                // between, so any spacing or keyword before the value must come from that prefix.
                return defaultValue.LiteralString is { } literal
                     ? StringResolver.GetString(1332257381) + literal
                     : null;
            }

            // With transformation, literal defaults are written as they are. Non-literal ones are
            // rendered by the target database engine's DefaultValueString for this column's type,
            // so the same default can produce different text for different target engines.
            return defaultValue.IsLiteral
                 ? defaultValue.LiteralString is { } literalString
                    ? StringResolver.GetString(1332257381) + literalString
                    : null
                 : StringResolver.GetString(1332257381) + db.Engine.DefaultValueString(defaultValue, DataType.ColumnType);
        }

        return null;
    }

    /// <summary>
    /// Determines if a default value was provided for the column.
    /// </summary>
    /// <param name="engine">The database engine this column is bound to.</param>
    /// <param name="type">The column type</param>
    /// <returns>True if a non-empty default value has been specified, otherwise false</returns>
    public bool HasDefault(IEngine engine, ColumnType type) => Default?.Empty == false && engine.DefaultValueString(Default, type).HasContent();

    /// <summary>
    /// Determines if the column expression is considered to be computed.
    /// </summary>
    public bool IsComputed { get; set; }

    /// <summary>
    /// The text of the computed expression.
    /// </summary>
    public string? ComputeExpression { get; set; }

    /// <summary>
    /// Constraints are keyed by name, so a name can occur only once per column. The field is
    /// readonly and created here; ClearConstraints empties it but never replaces it, and the
    /// Constraints property copies the values into a new array on each read.
    /// </summary>
    private readonly IDictionary<string, Constraint> _constraints = new Dictionary<string, Constraint>();

    /// <summary>
    /// Returns an array of constraints that are associated with this column.
    /// </summary>
    public Constraint[] Constraints => _constraints.Values.ToArray();

    /// <summary>
    /// Adds a named constraint to this column.
    /// </summary>
    /// <param name="cname">The name of the constraint.</param>
    /// <returns>The newly created <c>Constraint</c> object which was added to this column.</returns>
    /// <exception cref="Exception">If the cname parameter is NULL, or the object is in an invalid state.</exception>
    public Constraint AddConstraint(string cname)
    {
        // A null name is rejected with a plain Exception carrying a resolved message, before the
        // name can reach the dictionary.
        if (cname is null)
        {
            throw new Exception(StringResolver.GetString(1332257397));
        }

        if (_constraints is null)
        {
            throw new Exception(StringResolver.GetString(1332257313));
        }

        // The constraint is created before insertion. If the insertion below throws, the new
        // object is dropped and the column's constraints are unchanged.
        var constraint = new Constraint(cname);

        // Dictionary.Add throws ArgumentException when a constraint with the same name already
        // exists. Adding a name a second time therefore needs ClearConstraints first, which
        // removes every constraint.
        _constraints.Add(cname, constraint);

        return constraint;
    }

    /// <summary>
    /// Clears all defined constraints for this column.
    /// </summary>
    public void ClearConstraints() => _constraints.Clear();

    /// <summary>
    /// Creates a string representation of the given column type.
    /// </summary>
    /// <param name="type">The column type enumerated value.</param>
    /// <returns>A string representation of the column type.</returns>
    /// <exception cref="SwitchExpressionException">If an unknown type is otherwise provided.</exception>
    public static string StrColumnType(ColumnType type) => type switch
    {
        ColumnType.Unknown              => StringResolver.GetString(1332257517),
        ColumnType.UI1                  => StringResolver.GetString(1332265856),
        ColumnType.I1                   => StringResolver.GetString(1332280825),
        ColumnType.I2                   => StringResolver.GetString(1332280818),
        ColumnType.UI2                  => StringResolver.GetString(1332265882),
        ColumnType.I3                   => StringResolver.GetString(1332280715),
        ColumnType.UI3                  => StringResolver.GetString(1332265900),
        ColumnType.I4                   => StringResolver.GetString(1332280732),
        ColumnType.UI4                  => StringResolver.GetString(1332265894),
        ColumnType.I8                   => StringResolver.GetString(1332280725),
        ColumnType.UI8                  => StringResolver.GetString(1332265912),
        ColumnType.FLOAT                => StringResolver.GetString(1332318734),
        ColumnType.FLOAT_binprecision   => StringResolver.GetString(1332280774),
        ColumnType.DOUBLE               => StringResolver.GetString(1332317694),
        ColumnType.DECIMAL              => StringResolver.GetString(1332317505),
        ColumnType.DATE                 => StringResolver.GetString(1332317342),
        ColumnType.DATETIME             => StringResolver.GetString(1332320923),
        ColumnType.TIME                 => StringResolver.GetString(1332317707),
        ColumnType.TIMESTAMP            => StringResolver.GetString(1332332874),
        ColumnType.TIMESTAMP_BIN        => StringResolver.GetString(1332265786),
        ColumnType.YEAR                 => StringResolver.GetString(1332319676),
        ColumnType.CHAR                 => StringResolver.GetString(1332318170),
        ColumnType.VARCHAR              => StringResolver.GetString(1332319530),
        ColumnType.NCHAR                => StringResolver.GetString(1332318220),
        ColumnType.NVARCHAR             => StringResolver.GetString(1332312389),
        ColumnType.BIT                  => StringResolver.GetString(1332318048),
        ColumnType.BOOLEAN              => StringResolver.GetString(1332320651),
        ColumnType.BINARY               => StringResolver.GetString(1332320778),
        ColumnType.VARBINARY            => StringResolver.GetString(1332320519),
        ColumnType.TEXT                 => StringResolver.GetString(1332320401),
        ColumnType.TINYBLOB_mysql       => StringResolver.GetString(1332265966),
        ColumnType.TINYTEXT_mysql       => StringResolver.GetString(1332265979),
        ColumnType.MEDIUMBLOB_mysql     => StringResolver.GetString(1332265511),
        ColumnType.MEDIUMTEXT_mysql     => StringResolver.GetString(1332265678),
        ColumnType.LONGBLOB_mysql       => StringResolver.GetString(1332265596),
        ColumnType.LONGTEXT_mysql       => StringResolver.GetString(1332265481),
        ColumnType.BLOB                 => StringResolver.GetString(1332320752),
        ColumnType.GUID                 => StringResolver.GetString(1332321144),
        ColumnType.MONEY_FRAC2          => StringResolver.GetString(1332276899),
        ColumnType.MONEY_FRAC4          => StringResolver.GetString(1332257507),
        ColumnType.SMALLMONEY_mssql     => StringResolver.GetString(1332265843),
        ColumnType.NTEXT                => StringResolver.GetString(1332265721),
        ColumnType.IMAGE_mssql          => StringResolver.GetString(1332280750),
        ColumnType.SMALLDATETIME_mssql  => StringResolver.GetString(1332265833),
        ColumnType.SQLVARIANT           => StringResolver.GetString(1332265754),
        ColumnType.DATETIME2_mssql      => StringResolver.GetString(1332280632),
        ColumnType.HIERARCHYID          => StringResolver.GetString(1332280815),
        ColumnType.GEOGRAPHY            => StringResolver.GetString(1332280460),
        ColumnType.GEOMETRY             => StringResolver.GetString(1332301090),
        ColumnType.VARBINARYMAX_mssql   => StringResolver.GetString(1332265048),
        ColumnType.VARCHARMAX_mssql     => StringResolver.GetString(1332265057),
        ColumnType.NVARCHARMAX_mssql    => StringResolver.GetString(1332265613),
        ColumnType.XML                  => StringResolver.GetString(1332305324),
        ColumnType.ARRAY                => StringResolver.GetString(1332316070),
        ColumnType.ENUM                 => StringResolver.GetString(1332315327),
        ColumnType.SET_mysql            => StringResolver.GetString(1332265817),
        ColumnType.LONG_ora             => StringResolver.GetString(1332265538),
        ColumnType.RAW_ora              => StringResolver.GetString(1332265642),
        ColumnType.LONG_RAW_ora         => StringResolver.GetString(1332265553),
        ColumnType.INTERVAL_YEAR_MONTH  => StringResolver.GetString(1332257421),
        ColumnType.INTERVAL_DAY_SECOND  => StringResolver.GetString(1332257431),
        ColumnType.BFILE_ora            => StringResolver.GetString(1332280698),
        ColumnType.TIMESTAMP_WITH_TZ    => StringResolver.GetString(1332265926),
        ColumnType.TIMESPAN             => StringResolver.GetString(1332265771),
        ColumnType.ROWID_ora            => StringResolver.GetString(1332265656),
        ColumnType.UROWID_ora           => StringResolver.GetString(1332265800),
        ColumnType.INTERVAL             => StringResolver.GetString(1332333388),
        ColumnType.CIDR_pg              => StringResolver.GetString(1332280586),
        ColumnType.CITEXT               => StringResolver.GetString(1332257465),
        ColumnType.HSTORE_pg            => StringResolver.GetString(1332280616),
        ColumnType.INET_pg              => StringResolver.GetString(1332280760),
        ColumnType.MACADDR_pg           => StringResolver.GetString(1332265494),
        ColumnType.OID_pg               => StringResolver.GetString(1332265621),
        ColumnType.JSON                 => StringResolver.GetString(1332346577),
        ColumnType.JSONB                => StringResolver.GetString(1332265550),
        ColumnType.TABLE                => StringResolver.GetString(1332317815),
        ColumnType.AssemblyType         => StringResolver.GetString(1332290156),
        ColumnType.CSTRING              => StringResolver.GetString(1332306599),
        _                               => throw new SwitchExpressionException(type)
    };

    /// <summary>
    /// Converts a string to a column type. <br/>
    /// Throws <c>SwitchExpressionException</c> if the provided <paramref name="strType"/> is unknown.
    /// </summary>
    /// <param name="strType">The string value to convert.</param>
    /// <returns>An enumerated value representing the column type.</returns>
    /// <exception cref="SwitchExpressionException">If the string does not name a known column type.</exception>
    public static ColumnType StrToColumnType(string? strType) => strType switch
    {
        not null when strType.Length == 7   => strType[0] switch {
            'B' => strType == StringResolver.GetString(1332320651) ? ColumnType.BOOLEAN : throw new SwitchExpressionException(strType),
            'C' => strType == StringResolver.GetString(1332280586) ? ColumnType.CIDR_pg : throw new SwitchExpressionException(strType),
            'U' => strType == StringResolver.GetString(1332257517) ? ColumnType.Unknown : throw new SwitchExpressionException(strType),
            'D' => strType == StringResolver.GetString(1332317505) ? ColumnType.DECIMAL : throw new SwitchExpressionException(strType),
            'V' => strType == StringResolver.GetString(1332319530) ? ColumnType.VARCHAR : throw new SwitchExpressionException(strType),
            'R' => strType == StringResolver.GetString(1332265642) ? ColumnType.RAW_ora : throw new SwitchExpressionException(strType),
            'I' => strType == StringResolver.GetString(1332280760) ? ColumnType.INET_pg : throw new SwitchExpressionException(strType),
            'J' => strType == StringResolver.GetString(1332257614) ? ColumnType.JSON : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 3   => strType[2] switch {
            '1' => strType == StringResolver.GetString(1332265856) ? ColumnType.UI1 : throw new SwitchExpressionException(strType),
            '2' => strType == StringResolver.GetString(1332265882) ? ColumnType.UI2 : throw new SwitchExpressionException(strType),
            '3' => strType == StringResolver.GetString(1332265900) ? ColumnType.UI3 : throw new SwitchExpressionException(strType),
            '4' => strType == StringResolver.GetString(1332265894) ? ColumnType.UI4 : throw new SwitchExpressionException(strType),
            '8' => strType == StringResolver.GetString(1332265912) ? ColumnType.UI8 : throw new SwitchExpressionException(strType),
            'T' => strType == StringResolver.GetString(1332318048) ? ColumnType.BIT : throw new SwitchExpressionException(strType),
            'L' => strType == StringResolver.GetString(1332305324) ? ColumnType.XML : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 2   => strType[1] switch {
            '1' => strType == StringResolver.GetString(1332280825) ? ColumnType.I1 : throw new SwitchExpressionException(strType),
            '2' => strType == StringResolver.GetString(1332280818) ? ColumnType.I2 : throw new SwitchExpressionException(strType),
            '3' => strType == StringResolver.GetString(1332280715) ? ColumnType.I3 : throw new SwitchExpressionException(strType),
            '4' => strType == StringResolver.GetString(1332280732) ? ColumnType.I4 : throw new SwitchExpressionException(strType),
            '8' => strType == StringResolver.GetString(1332280725) ? ColumnType.I8 : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 5   => strType[1] switch {
            'L' => strType == StringResolver.GetString(1332318734) ? ColumnType.FLOAT : throw new SwitchExpressionException(strType),
            'C' => strType == StringResolver.GetString(1332318220) ? ColumnType.NCHAR : throw new SwitchExpressionException(strType),
            'T' => strType == StringResolver.GetString(1332265721) ? ColumnType.NTEXT : throw new SwitchExpressionException(strType),
            'O' => strType == StringResolver.GetString(1332320322) ? ColumnType.MONEY_FRAC2 : throw new SwitchExpressionException(strType),
            'R' => strType == StringResolver.GetString(1332316070) ? ColumnType.ARRAY : throw new SwitchExpressionException(strType),
            'S' => strType == StringResolver.GetString(1332265550) ? ColumnType.JSONB : throw new SwitchExpressionException(strType),
            'A' => strType == StringResolver.GetString(1332317815)  ? ColumnType.TABLE : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 18  => strType[0] switch {
            'F' => strType == StringResolver.GetString(1332280774) ? ColumnType.FLOAT_binprecision : throw new SwitchExpressionException(strType),
            'V' => strType == StringResolver.GetString(1332265048) ? ColumnType.VARBINARYMAX_mssql : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 6  => strType[0] switch
        {
            'D' => strType == StringResolver.GetString(1332317694) ? ColumnType.DOUBLE : throw new SwitchExpressionException(strType),
            'B' => strType == StringResolver.GetString(1332320778) ? ColumnType.BINARY : throw new SwitchExpressionException(strType),
            'C' => strType == StringResolver.GetString(1332257465) ? ColumnType.CITEXT : throw new SwitchExpressionException(strType),
            'O' => strType == StringResolver.GetString(1332265621) ? ColumnType.OID_pg : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 4  => strType[0] switch {
            'D' => strType == StringResolver.GetString(1332317342) ? ColumnType.DATE : throw new SwitchExpressionException(strType),
            'T' => strType == StringResolver.GetString(1332317707) ? ColumnType.TIME : strType == StringResolver.GetString(1332320401) ? ColumnType.TEXT : throw new SwitchExpressionException(strType),
            'Y' => strType == StringResolver.GetString(1332319676) ? ColumnType.YEAR : throw new SwitchExpressionException(strType),
            'C' => strType == StringResolver.GetString(1332318170) ? ColumnType.CHAR : throw new SwitchExpressionException(strType),
            'B' => strType == StringResolver.GetString(1332320752) ? ColumnType.BLOB : throw new SwitchExpressionException(strType),
            'E' => strType == StringResolver.GetString(1332315327) ? ColumnType.ENUM : throw new SwitchExpressionException(strType),
            'G' => strType == StringResolver.GetString(1332321144) ? ColumnType.GUID : throw new SwitchExpressionException(strType),
            'J' => strType == StringResolver.GetString(1332346577) ? ColumnType.JSON : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 8  => strType[0] switch {
            'A' => strType == StringResolver.GetString(1332290156) ? ColumnType.AssemblyType : throw new SwitchExpressionException(strType),
            'D' => strType == StringResolver.GetString(1332320923) ? ColumnType.DATETIME : throw new SwitchExpressionException(strType),
            'N' => strType == StringResolver.GetString(1332312389) ? ColumnType.NVARCHAR : throw new SwitchExpressionException(strType),
            'F' => throw new SwitchExpressionException(strType),
            'G' => strType == StringResolver.GetString(1332301090) ? ColumnType.GEOMETRY : throw new SwitchExpressionException(strType),
            'H' => throw new SwitchExpressionException(strType),
            'I' => strType == StringResolver.GetString(1332333388) ? ColumnType.INTERVAL : throw new SwitchExpressionException(strType),
            'J' => strType == StringResolver.GetString(1332257628) ? ColumnType.JSONB : throw new SwitchExpressionException(strType),
            'K' => throw new SwitchExpressionException(strType),
            'L' => strType == StringResolver.GetString(1332265538) ? ColumnType.LONG_ora : throw new SwitchExpressionException(strType),
            'M' => throw new SwitchExpressionException(strType),
            'T' => strType == StringResolver.GetString(1332265771) ? ColumnType.TIMESPAN : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 9  => strType[0] switch {
            'B' => strType == StringResolver.GetString(1332280698) ? ColumnType.BFILE_ora : throw new SwitchExpressionException(strType),
            'C'  => strType == StringResolver.GetString(1332280600) ? ColumnType.CITEXT : throw new SwitchExpressionException(strType),
            'G' => strType == StringResolver.GetString(1332280460) ? ColumnType.GEOGRAPHY : throw new SwitchExpressionException(strType),
            'R' => strType == StringResolver.GetString(1332265656) ? ColumnType.ROWID_ora : throw new SwitchExpressionException(strType),
            'H' => strType == StringResolver.GetString(1332280616) ? ColumnType.HSTORE_pg : throw new SwitchExpressionException(strType),
            'T' => strType == StringResolver.GetString(1332332874) ? ColumnType.TIMESTAMP : throw new SwitchExpressionException(strType),
            'S' => strType == StringResolver.GetString(1332265817) ? ColumnType.SET_mysql : throw new SwitchExpressionException(strType),
            'V' => strType == StringResolver.GetString(1332320519) ? ColumnType.VARBINARY : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 14  => strType[0] switch {
            'T' => strType == StringResolver.GetString(1332265966) ? ColumnType.TINYBLOB_mysql : strType == StringResolver.GetString(1332265979) ? ColumnType.TINYTEXT_mysql : throw new SwitchExpressionException(strType),
            'L' => strType == StringResolver.GetString(1332265596) ? ColumnType.LONGBLOB_mysql : strType == StringResolver.GetString(1332265481) ? ColumnType.LONGTEXT_mysql : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 16 => strType[6] switch { 
            'B' => strType == StringResolver.GetString(1332265511) ? ColumnType.MEDIUMBLOB_mysql : throw new SwitchExpressionException(strType),
            'T' => strType == StringResolver.GetString(1332265678) ? ColumnType.MEDIUMTEXT_mysql : throw new SwitchExpressionException(strType),
            'O' => strType == StringResolver.GetString(1332265843) ? ColumnType.SMALLMONEY_mssql : throw new SwitchExpressionException(strType),
            'I' => strType == StringResolver.GetString(1332257619) ? ColumnType.SQLVARIANT : throw new SwitchExpressionException(strType),
            'A' => strType == StringResolver.GetString(1332257658) ? ColumnType.INTERVAL_DAY_SECOND : throw new SwitchExpressionException(strType),
            'R' => strType == StringResolver.GetString(1332265057) ? ColumnType.VARCHARMAX_mssql : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 11 => strType[10] switch {
            '2' => strType == StringResolver.GetString(1332276899) ? ColumnType.MONEY_FRAC2 : throw new SwitchExpressionException(strType),
            '4' => strType == StringResolver.GetString(1332257507) ? ColumnType.MONEY_FRAC4 : throw new SwitchExpressionException(strType),
            'l' => strType == StringResolver.GetString(1332280750) ? ColumnType.IMAGE_mssql : throw new SwitchExpressionException(strType),
            'D' => strType == StringResolver.GetString(1332280815) ? ColumnType.HIERARCHYID : throw new SwitchExpressionException(strType),
            'g' => strType == StringResolver.GetString(1332257537) ? ColumnType.INTERVAL : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 19  => strType[9] switch {
            'T' => strType == StringResolver.GetString(1332265833) ? ColumnType.SMALLDATETIME_mssql : throw new SwitchExpressionException(strType),
            'Y' => strType == StringResolver.GetString(1332257421) ? ColumnType.INTERVAL_YEAR_MONTH : throw new SwitchExpressionException(strType),
            'D' => strType == StringResolver.GetString(1332257431) ? ColumnType.INTERVAL_DAY_SECOND : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 10 => strType[0] switch {
            'E' => strType == StringResolver.GetString(1332257555) ? ColumnType.ENUM : throw new SwitchExpressionException(strType),
            'U' => strType == StringResolver.GetString(1332265800) ? ColumnType.UROWID_ora : throw new SwitchExpressionException(strType),
            'M' => strType == StringResolver.GetString(1332265494) ? ColumnType.MACADDR_pg : throw new SwitchExpressionException(strType),
            'S' => strType == StringResolver.GetString(1332265754) ? ColumnType.SQLVARIANT : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 17  => strType[0] switch {
            'I' => strType == StringResolver.GetString(1332257596) ? ColumnType.INTERVAL_YEAR_MONTH : throw new SwitchExpressionException(strType),
            'N' => strType == StringResolver.GetString(1332265613) ? ColumnType.NVARCHARMAX_mssql : throw new SwitchExpressionException(strType),
            'T' => strType == StringResolver.GetString(1332265926) ? ColumnType.TIMESTAMP_WITH_TZ : throw new SwitchExpressionException(strType),
            _ => throw new SwitchExpressionException(strType)
        },
        not null when strType.Length == 13  => strType == StringResolver.GetString(1332265786) ? ColumnType.TIMESTAMP_BIN : throw new SwitchExpressionException(strType),
        not null when strType.Length == 15  => strType == StringResolver.GetString(1332280632) ? ColumnType.DATETIME2_mssql : throw new SwitchExpressionException(strType),
        not null when strType.Length == 12  => strType == StringResolver.GetString(1332265553) ? ColumnType.LONG_RAW_ora : throw new SwitchExpressionException(strType),
        _ => throw new SwitchExpressionException(strType)
    };

    /// <summary>
    /// A collection of column data types which represent integer values
    /// </summary>
    public static ImmutableHashSet<ColumnType> IntegerTypes { get; } =
    [
            ColumnType.I8, ColumnType.I3, ColumnType.I4, ColumnType.I2, ColumnType.I1,
            ColumnType.UI8, ColumnType.UI4, ColumnType.UI3, ColumnType.UI2, ColumnType.UI1
        ];

    /// <summary>
    /// A collection of column data types which represent decimal values
    /// </summary>
    public static ImmutableHashSet<ColumnType> DecimalTypes { get; } =
    [
            ColumnType.DECIMAL, ColumnType.DOUBLE, ColumnType.FLOAT, ColumnType.MONEY_FRAC4, ColumnType.MONEY_FRAC2, ColumnType.SMALLMONEY_mssql
        ];

    /// <summary>
    /// A collection of column data types which represent decimal values without exact precision
    /// </summary>
    public static ImmutableHashSet<ColumnType> ImpreciseDecimalTypes { get; } =
    [
            ColumnType.FLOAT, ColumnType.DOUBLE
        ];

    /// <summary>
    /// A collection of column data types which represent date time values
    /// </summary>
    public static ImmutableHashSet<ColumnType> DateTimeTypes { get; } =
    [
            ColumnType.DATE, ColumnType.DATETIME, ColumnType.TIME, ColumnType.TIMESTAMP,
            ColumnType.SMALLDATETIME_mssql, ColumnType.DATETIME2_mssql, ColumnType.TIMESTAMP_WITH_TZ, ColumnType.INTERVAL,
            ColumnType.INTERVAL_DAY_SECOND, ColumnType.INTERVAL_YEAR_MONTH, ColumnType.TIMESPAN, ColumnType.YEAR
        ];

    /// <summary>
    /// A collection of column data types which represent text values
    /// </summary>
    public static ImmutableHashSet<ColumnType> TextTypes { get; } =
    [
            ColumnType.CHAR, ColumnType.NCHAR, ColumnType.TEXT, ColumnType.VARCHAR, ColumnType.NTEXT, ColumnType.NVARCHAR, ColumnType.CITEXT,
            ColumnType.CIDR_pg, ColumnType.MACADDR_pg, ColumnType.INET_pg, ColumnType.TINYTEXT_mysql, ColumnType.MEDIUMTEXT_mysql, ColumnType.LONGTEXT_mysql,
            ColumnType.VARCHARMAX_mssql, ColumnType.NVARCHARMAX_mssql, ColumnType.XML, ColumnType.SERIAL_MSACCESS, ColumnType.GUID, ColumnType.ENUM, ColumnType.SET_mysql,
            ColumnType.LONG_raw_mssql, ColumnType.RAW_ora, ColumnType.ROWID_ora,
            ColumnType.BFILE_ora, ColumnType.HSTORE_pg, ColumnType.LONG_RAW_ora, ColumnType.LONG_ora, ColumnType.UROWID_ora,
            ColumnType.INTERVAL_DAY_SECOND, ColumnType.INTERVAL_YEAR_MONTH, ColumnType.INTERVAL, ColumnType.NROWTEXT_advantage,
            ColumnType.JSON, ColumnType.JSONB,
            ColumnType.ZONEDDATETIME_advantage, ColumnType.ZONEDTIME_advantage, ColumnType.CSTRING, ColumnType.SOUNDEX_advantage, 
            ColumnType.CISTRING, ColumnType.GeometryCollection_clickhouse, ColumnType.Enum16_clickhouse, ColumnType.MULTILINESTRING, ColumnType.SERIAL8_informix
        ];

    /// <summary>
    /// A collection of column data types which represent binary data
    /// </summary>
    public static ImmutableHashSet<ColumnType> BinaryTypes { get; } =
    [
            ColumnType.BINARY, ColumnType.BLOB, ColumnType.IMAGE_mssql, ColumnType.VARBINARY, ColumnType.VARBINARYMAX_mssql,
            ColumnType.TINYBLOB_mysql, ColumnType.MEDIUMBLOB_mysql, ColumnType.LONGBLOB_mysql
        ];

    /// <summary>
    /// A collection of column data types which represent geolocation ( geography and geometry ) data
    /// </summary>
    public static ImmutableHashSet<ColumnType> GeoTypes { get; } =
    [
            ColumnType.GEOGRAPHY, ColumnType.GEOMETRY
        ];

    /// <summary>
    /// A collection of column data types which represent boolean data
    /// </summary>
    public static ImmutableHashSet<ColumnType> BooleanTypes { get; } =
    [
            ColumnType.BIT, ColumnType.BOOLEAN
        ];

    /// <summary>
    /// A collection of column data types which represent boolean data or are compatible with boolean data in some way
    /// </summary>
    public static ImmutableHashSet<ColumnType> BooleanCompatibleTypes { get; } =
    [
            ColumnType.BIT, ColumnType.BOOLEAN, ColumnType.YEAR
        ];

    /// <summary>
    /// A collection of column data types which represent geographic data
    /// </summary>
    public static ImmutableHashSet<ColumnType> GeoCompatibleTypes { get; } =
    [
            ColumnType.GEOGRAPHY, ColumnType.GEOMETRY, ColumnType.CIDR_pg, ColumnType.MACADDR_pg, ColumnType.INET_pg,
            ColumnType.HSTORE_pg
        ];

    /// <summary>
    /// A collection of column data types which represent unique identifier type data
    /// </summary>
    public static ImmutableHashSet<ColumnType> GuidCompatibleTypes { get; } =
    [
            ColumnType.GEOGRAPHY, ColumnType.GEOMETRY, ColumnType.CIDR_pg, ColumnType.MACADDR_pg, ColumnType.INET_pg,
            ColumnType.HSTORE_pg, ColumnType.CHAR, ColumnType.VARCHAR, ColumnType.SERIAL_MSACCESS, ColumnType.VARCHARMAX_mssql
        ];

    /// <summary>
    /// A collection of column data types which represent Microsoft's hierarchyid
    /// </summary>
    public static ImmutableHashSet<ColumnType> HierarchyIdCompatibleTypes { get; } =
    [
            ColumnType.HIERARCHYID, ColumnType.TEXT, ColumnType.VARCHARMAX_mssql, ColumnType.VARCHAR, ColumnType.CHAR, ColumnType.NVARCHAR,
            ColumnType.NCHAR, ColumnType.CITEXT, ColumnType.NVARCHARMAX_mssql, ColumnType.NTEXT
        ];

    /// <summary>
    /// Determines whether two columns with data types are compatible with one another for evaluation in the database
    /// </summary>
    /// <param name="typeA">The first column definition</param>
    /// <param name="typeB">The second column definition</param>
    /// <returns>True if the two data types are compatible, otherwise false</returns>
    public static bool DataTypesCompatible(ColumnDataType typeA, ColumnDataType typeB)
    {
        // Only the enumerated types decide the result, except in IsDecimalZeroScale, which also
        // reads Scale. Precision, length and all other ColumnDataType details are ignored.
        var tA = typeA.ColumnType;
        var tB = typeB.ColumnType;

        //both are the same, easy 
        if (tA == tB)
            return true;

        // Any two integer widths match, signed or unsigned. For example, I1 with UI8 returns true
        // here even though their value ranges differ.
        if (IntegerTypes.Contains(tA) && IntegerTypes.Contains(tB))
            return true;

        // Any two members of DecimalTypes match, including a floating type with a money type. For
        // example, FLOAT with MONEY_FRAC4 returns true.
        if (DecimalTypes.Contains(tA) && DecimalTypes.Contains(tB))
            return true;

        // An integer matches only a decimal type outside ImpreciseDecimalTypes. I4 with DECIMAL
        // returns true here, but I4 with FLOAT skips this check. Traced through the rest of the
        // method, I4 with FLOAT ends as false.
        if (IntegerTypes.Contains(tA) && DecimalTypes.Contains(tB) && !ImpreciseDecimalTypes.Contains(tB))
            return true;

        // Mirrors the previous check with the arguments swapped. Together they make
        // integer-decimal matching independent of argument order, so DECIMAL with I4 is also true.
        if (DecimalTypes.Contains(tA) && !ImpreciseDecimalTypes.Contains(tA) && IntegerTypes.Contains(tB))
            return true;

        // YEAR is in DateTimeTypes and also in BooleanCompatibleTypes, so it matches DATE here and
        // BIT further down. The INTERVAL types are in both DateTimeTypes and TextTypes.
        if (DateTimeTypes.Contains(tA) && DateTimeTypes.Contains(tB))
            return true;

        // TextTypes is broad. Besides character types it holds GUID, ENUM, JSON, JSONB,
        // network-address, Oracle rowid and several engine-specific types, so GUID with VARCHAR or
        // JSON with NTEXT returns true here.
        if (TextTypes.Contains(tA) && TextTypes.Contains(tB))
            return true;

        // Binary types match only each other. TIMESTAMP_BIN and OID_pg map to Array in
        // GetSystemType but belong to no group, so they fall through every group check and match
        // only their own type.
        if (BinaryTypes.Contains(tA) && BinaryTypes.Contains(tB))
            return true;

        // Groups GEOGRAPHY and GEOMETRY with the PostgreSQL network and hstore types, so GEOMETRY
        // with INET_pg returns true.
        if (GeoCompatibleTypes.Contains(tA) && GeoCompatibleTypes.Contains(tB))
            return true;

        // HIERARCHYID matches any of the listed character types, such as NVARCHAR or NTEXT, in
        // either argument order.
        if (HierarchyIdCompatibleTypes.Contains(tA) && HierarchyIdCompatibleTypes.Contains(tB))
            return true;

        // BIT, BOOLEAN and YEAR all match one another here, including YEAR with BOOLEAN.
        if (BooleanCompatibleTypes.Contains(tA) && BooleanCompatibleTypes.Contains(tB))
            return true;

        // Identical types and decimal pairs have already returned, so this only adds a DECIMAL
        // with scale 0 paired with BIT, BOOLEAN or YEAR. DECIMAL(1,0) with BIT is true,
        // DECIMAL(5,2) with BIT is false, and the -1 scale that ParseTypeNameExt stores when none
        // is given does not count as zero.
        if (IsDecimalZeroScale(typeA) && IsDecimalZeroScale(typeB))
            return true;

        // GuidCompatibleTypes contains the geo and network types plus CHAR, VARCHAR,
        // SERIAL_MSACCESS and VARCHARMAX_mssql, so GEOGRAPHY with VARCHAR returns true. GUID
        // itself matches text types through TextTypes instead.
        if (GuidCompatibleTypes.Contains(tA) && GuidCompatibleTypes.Contains(tB))
            return true;

        // Both types go into a small array so that one pair of Contains calls can test the I1 and
        // BIT pairing in either argument order.
        ColumnType[] typesToTest = [tA, tB];

        // I1 and BIT share no group above, and IsDecimalZeroScale is false for I1, so this is the
        // only path by which they match.
        if (typesToTest.Contains(ColumnType.I1) && typesToTest.Contains(ColumnType.BIT))
            return true;

        // Any pair outside every group above is incompatible. This includes Unknown with any other
        // type, while Unknown with Unknown already returned true through the equality check.
        return false;
    }

    /// <summary>
    /// Subroutine to check for a decimal type that has zero scale.
    /// </summary>
    /// <param name="columnType">The column's enumerated value.</param>
    /// <returns>True if the column is equivalent to a decimal type with zero scale.</returns>
    private static bool IsDecimalZeroScale(ColumnDataType columnType)
    {
        // BIT, BOOLEAN and YEAR count as zero-scale decimals without any look at Scale. Only a
        // real DECIMAL must have Scale exactly 0 to qualify.
        return BooleanCompatibleTypes.Contains(columnType.ColumnType) || (columnType.ColumnType == ColumnType.DECIMAL && columnType.Scale == 0);
    }

    /// <summary>
    /// A column's collation.
    /// </summary>
    public string? Collation
    {
        get => _collation;
        set
        {
            // String inequality here is ordinal. Assigning the same text again does not call
            // BuildCollation, but a change in letter case alone does.
            if (_collation != value)
            {
                _collation = value;
                // BuildCollation runs after the field is updated, so an override that reads
                // Collation, CaseSpecific or CharacterSet sees the new value.
                BuildCollation();
            }
        }
    }
    private string? _collation;

    /// <summary>
    /// Determines if this column is case sensitive.
    /// </summary>
    public bool? CaseSpecific
    {
        get => _caseSpecific;
        set
        {
            // Null, true and false are three distinct states. Moving between any two of them,
            // including from null to false, triggers BuildCollation.
            if (_caseSpecific != value)
            {
                _caseSpecific = value;
                BuildCollation();
            }
        }
    }
    private bool? _caseSpecific;

    /// <summary>
    /// The associated character set.
    /// </summary>
    public string? CharacterSet
    {
        get => _characterSet;
        set
        {
            if (_characterSet != value)
            {
                _characterSet = value;
                // Collation, CaseSpecific and CharacterSet all call the same hook. An override
                // sees all three current values but is not told which one changed, and the base
                // hook does nothing.
                BuildCollation();
            }
        }
    }
    private string? _characterSet;

    /// <summary>
    /// Providing a derived class an overridable method to do some work.
    /// </summary>
    protected virtual void BuildCollation() { }

    /// <summary>
    /// A string representation of the array definition, if any.
    /// </summary>
    protected virtual string arrayStr
    {
        // Returns the backing field, which stays null until something assigns arrayStr. The
        // null-forgiving operator affects only compile-time nullability checks, not the value
        // returned.
        get => _arrayStr!;
        set => _arrayStr = value;
    }
    private string? _arrayStr;

    /// <summary>
    /// Dimensions of the column array, if any
    /// </summary>
    public struct ArrayBounds
    {
        /// <summary>
        /// Lower bounds of the given dimension
        /// </summary>
        public int LowerBound { readonly get => _lowerBound; set => _lowerBound = value; }

        /// <summary>
        /// ArrayBounds is a value type, so an entry read from ColumnArray is a copy. To change
        /// bounds, assign a whole ArrayBounds back under its dimension key. A new instance has both
        /// bounds set to 0.
        /// </summary>
        private int _lowerBound;

        /// <summary>
        /// Upper bounds of the given dimension
        /// </summary>
        public int UpperBound { readonly get => _upperBound; set => _upperBound = value; }

        private int _upperBound;
    }

    /// <summary>
    /// A dictionary of columns arrays where the first index is the array dimension and the value is the array bounds
    /// </summary>
    public Dictionary<int, ArrayBounds> ColumnArray { get; set; } = [];

    /// <summary>
    /// The number of dimensions of this column array
    /// </summary>
    public int Dimensions { get; set; }

    /// <summary>
    /// An array of values to check for an enumerated list, such as Enum
    /// </summary>
    public string[] Values { get; set; } = [];

    /// <summary>
    /// Determines if this column exists in any primary or unique key for an index
    /// </summary>
    /// <param name="indexes">An array of indexes to test</param>
    /// <returns>True if this column is in any primary or unique key, otherwise false</returns>
    public bool InAnyPrimaryOrUniqueKey(Index[] indexes) =>
        indexes.AnySimple(i => (i.IsPrimary || i.IsUnique) && i.Columns.Any(x => x.Name == Name));

    /// <summary>
    /// Determines if this column exists in any primary key
    /// </summary>
    /// <param name="indexes">An array of indexes to test</param>
    /// <param name="tableName">The name of the table to test indexes against</param>
    /// <returns>True if this column is in any primary key, otherwise false</returns>
    public bool InAnyPrimaryKey(Index[] indexes, string tableName) => indexes.AnySimple(i => i.IsPrimary && i.TableName.Name.ToString() == tableName && i.Columns.Any(x => x.Name == Name));

    /// <summary>
    /// Determines if this column exists in any unique key
    /// </summary>
    /// <param name="indexes">An array of indexes to test</param>
    /// <param name="tableName">The name of the table to test indexes against</param>
    /// <returns>The first unique key containing this column, otherwise null</returns>
    public Index? InAnyUniqueKey(Index[] indexes, string tableName) =>
        indexes.FirstOrDefault(i => i != null && !i.IsPrimary && i.IsUnique
                                                           && i.TableName.ToString() == tableName
                                                           && i.Columns.Any(x => x.Name == Name));

    /// <summary>
    /// The database engine to which this column is associated.
    /// </summary>
    public IEngine? Engine { get; }

    /// <summary>
    /// The column name
    /// </summary>
    public string ColumnName => Name;

    /// <summary>
    /// The column name
    /// </summary>
    public string? Name { get; set; }

    /// <summary>
    /// The ordinal column id
    /// </summary>
    public int ColumnId { get; set; }

    /// <summary>
    /// Determines if this column is not null
    /// </summary>
    public bool NotNull { get; set; }

    /// <summary>
    /// If set, then the column is persisted.
    /// </summary>
    public bool IsPersisted { get; set; }

    /// <summary>
    /// A comment for this column
    /// </summary>
    public string? Comment { get; set; }

    /// <summary>
    /// Builds the column definition for the supplied database.
    /// </summary>
    /// <param name="db">The database to which this column applies.</param>
    /// <param name="transformDefault">A flag if the column's default should be transformed, default is false.</param>
    /// <returns>A DDL string representation of the column.</returns>
    public virtual string Ddl(IDatabase db, bool transformDefault = false)
    {
        // The definition line has the shape tab, name, space, type, nullability text and an
        // optional default. Each part is appended in that order, and nothing follows the default.
        var sb = new StringBuilder();

        sb.Append('\t');
        // The name appears in whatever form db.Expanded returns for the target database, not
        // necessarily the raw Name.
        sb.Append(db.Expanded(Name));
        sb.Append(' ');
        // StringBuilder.Append(object) writes DataType.ToString(), so the type text, including any
        // precision or scale, comes entirely from ColumnDataType.
        sb.Append(DataType);
        // A NOT NULL column always gets one resolved string. A nullable column gets another,
        // except on GuptaSqlBase, where null is appended and StringBuilder adds nothing.
        sb.Append(NotNull
                    ? StringResolver.GetString(1332257752) : (db.Engine.Type != EngineType.GuptaSqlBase   ? StringResolver.GetString(1332257732) : null));

        // The default is written only when HasDefault reports a non-empty default for the column's
        // own Engine and Default.ToString() has content. The value is appended through
        // Default.ToString() after the resolved prefix, not through DefaultClause.
        if (HasDefault(Engine, DataType.ColumnType) && Default?.ToString().HasContent() == true)
            sb.Append(StringResolver.GetString(1332257381) + Default);

        // The TrimEnd extension is applied to the builder before it is turned into the string that
        // is returned.
        return sb.TrimEnd().ToString();
    }

    /// <summary>
    /// Compares two columns to determine if they are equal.
    /// </summary>
    /// <param name="wrkColumn">The column to which this one should be tested against.</param>
    /// <param name="includeDefault">A <b>true</b> value will compare column default values.</param>
    /// <returns>A <b>true</b> if the two columns are identical, otherwise <b>false</b>.</returns>
    public bool EqualTo(TableColumn? wrkColumn, bool includeDefault)
    {
        // A null argument is treated as unequal and does not throw.
        if (wrkColumn == null) { return false; }
        // Names are compared through the EqualsSimple extension. The remaining fields are checked
        // only after the names match, and each mismatch returns at once.
        if (Name.EqualsSimple(wrkColumn.Name) == false) { return false; }

        // Data types are compared by value. Two columns pass this step when their enumerated type,
        // precision and scale all match, even if the ColumnDataType instances differ.
        if (DataType.ColumnType != wrkColumn.DataType.ColumnType
            || DataType.Precision != wrkColumn.DataType.Precision
            || DataType.Scale != wrkColumn.DataType.Scale) { return false; }
        // Defaults are compared by reference, and only when includeDefault is true. Two null
        // Defaults count as the same.
        if (includeDefault && ReferenceEquals(Default, wrkColumn.Default) == false) { return false; }
        // Nullability is the last scalar field compared. Identity settings, computed expression,
        // collation, comment and constraints do not take part in this comparison.
        if (NotNull  != wrkColumn.NotNull)  { return false; }

        // The dimension counts must match before any bounds are compared, so a one-dimensional
        // column never equals a two-dimensional one.
        if (ColumnArray.Count != wrkColumn.ColumnArray.Count) { return false; }

        // The loop reads keys 0 through Count-1 from both dictionaries, so ColumnArray is expected
        // to be keyed from 0 without gaps. The dictionary indexer throws KeyNotFoundException for
        // a missing key.
        for (var i = 0; i < ColumnArray.Count; i++)
        {
            // Both bounds of each dimension must be identical. With dimension 0 set to 1..10 on
            // one side and 0..10 on the other, the upper bounds pass and the lower-bound check
            // returns false.
            if (ColumnArray[i].UpperBound != wrkColumn.ColumnArray[i].UpperBound) { return false; }
            if (ColumnArray[i].LowerBound != wrkColumn.ColumnArray[i].LowerBound) { return false; }
        }

        // Values are compared only when this column has any. If this column's Values is empty, the
        // check is skipped whatever the other column holds.
        if (Values.Length > 0)
        {
            // The lengths must match first. Each value is then compared by position with ordinal
            // string equality, so the same values in a different order are unequal.
            if (Values.Length != wrkColumn.Values.Length) { return false; }
            for (var gg = 0; gg < Values.Length; gg++)
                if (Values[gg] != wrkColumn.Values[gg]) { return false; }
        }

        return true;
    }

    /// <summary>
    /// Returns this column's name, concatenating the word 'identity' if the column specified is an auto incrementing identity column.
    /// </summary>
    /// <returns>The column name</returns>
    public override string ToString() => Name + (Incrementing ? StringResolver.GetString(1332257768) : null);
}
