/*
 * The column type descriptor that the engines, adapters and model share. It holds
 * the engine it belongs to, the engine-neutral ColumnType and the sizes (-1 means not given), and
 * looks type names up in that engine's table of definitions (DatabaseTypes). Format is the size
 * format of the type in the engine's table: Unknown when the engine has no such type.
 */
using System.Globalization;
using Meta.Model;

namespace Meta;

public class ColumnDataType
{
    public ColumnDataType() : this(EngineType.Unknown) { }

    public ColumnDataType(EngineType engineType) => EngineType = engineType;

    public ColumnDataType(EngineType engineType, ColumnType columnType) : this(engineType)
    {
        ColumnType = columnType;
        UnderlyingType = columnType;
    }

    public ColumnDataType(EngineType engineType, SimpleDataType dataType) : this(engineType, dataType.Type)
    {
        Precision = dataType.Precision;
        Scale = dataType.Scale;
        TypeName = dataType.TypeName;
    }

    public ColumnDataType(EngineType engineType, ColumnDataType dataType) : this(engineType) => Use(dataType);

    /// <summary>The engine whose type names and size rules apply.</summary>
    public EngineType EngineType { get; private set; }

    public ColumnType ColumnType { get; set; }

    /// <summary>Same as ColumnType.</summary>
    public ColumnType Type { get => ColumnType; set => ColumnType = value; }

    /// <summary>The type a domain, interval or user type stands on.</summary>
    public ColumnType UnderlyingType { get; set; }

    public int Precision { get; set; } = -1;
    public int Scale { get; set; } = -1;

    /// <summary>The type name as the source wrote it, when it was read from one.</summary>
    public string? TypeName { get; set; }
    public string? Charset { get; set; }
    public QualifiedName? UserTypeName { get; set; }
    public ColumnDataType? ArrayElementType { get; set; }

    /// <summary>The members of an ENUM or SET type.</summary>
    public string[] Values { get; set; } = [];

    /// <summary>A default value that comes with the type (a domain's); engines clear it where the target has none.</summary>
    public Meta.Interfaces.IDefaultValue? DefaultValue { get; set; }

    public Type SystemType => ColumnType == ColumnType.Unknown ? typeof(object) : TableColumn.GetSystemType(ColumnType);

    public bool IsUnknown => ColumnType == ColumnType.Unknown;

    public bool Valid => !IsUnknown;

    public DataTypeSizeFormat Format => ColumnDataTypeDef.FindDefinition(ColumnType, DatabaseTypes.Get(EngineType))?.Format ?? DataTypeSizeFormat.Unknown;

    /// <summary>Finds the definition of a type name in this engine's table; null when there is none.</summary>
    public ColumnDataTypeDef? FindDefinition(string typeName) => ColumnDataTypeDef.FindDefinition(typeName, DatabaseTypes.Get(EngineType));

    public ColumnDataTypeDef? FindDefinition(ColumnType columnType) => ColumnDataTypeDef.FindDefinition(columnType, DatabaseTypes.Get(EngineType));

    /// <summary>Copies type, sizes and names from another descriptor, keeping this one's engine.</summary>
    public ColumnDataType Use(ColumnDataType? other)
    {
        if (other is null) return this;
        ColumnType = other.ColumnType;
        UnderlyingType = other.UnderlyingType;
        Precision = other.Precision;
        Scale = other.Scale;
        TypeName = other.TypeName;
        Charset = other.Charset;
        UserTypeName = other.UserTypeName;
        ArrayElementType = other.ArrayElementType?.Clone();
        Values = [.. other.Values];
        return this;
    }

    public ColumnDataType Clone() => new ColumnDataType(EngineType).Use(this);

    public ColumnDataType CloneAs(EngineType engineType) => new ColumnDataType(engineType).Use(this);

    public void ClearSizes()
    {
        Precision = -1;
        Scale = -1;
    }

    public void ClearScale() => Scale = -1;

    public void SetSizes(int precision, int scale)
    {
        Precision = precision;
        Scale = scale;
    }

    public bool PrecisionIsLarger(int value) => Precision > value;

    /// <summary>Caps a given precision at max.</summary>
    public void PrecisionLimit(int max)
    {
        if (Precision > max) Precision = max;
    }

    /// <summary>
    /// Keeps a given precision within [min, max]; a precision that is not given takes
    /// defaultValue when one is passed, else stays not given.
    /// </summary>
    public void PrecisionLimit(int min, int max, int defaultValue = -1)
    {
        if (Precision < 0)
        {
            if (defaultValue >= 0) Precision = defaultValue;
            return;
        }
        Precision = Math.Clamp(Precision, min, max);
    }

    public void ScaleLimit(int max)
    {
        if (Scale > max) Scale = max;
    }

    public void ScaleLimit(int min, int max)
    {
        if (Scale >= 0) Scale = Math.Clamp(Scale, min, Math.Max(min, max));
    }

    public void ScaleLimitToPrecision()
    {
        if (Precision >= 0 && Scale > Precision) Scale = Precision;
    }

    /// <summary>Keeps a given scale within [min, max] and not above the precision.</summary>
    public void ScaleLimitToPrecision(int min, int max)
    {
        ScaleLimit(min, max);
        ScaleLimitToPrecision();
    }

    public object DefaultNotNullExpression(EngineType engineType) => new SimpleDataType(ColumnType).DefaultNotNullExpression(engineType);

    /// <summary>The type as the engine writes it in DDL, with the sizes its format carries.</summary>
    public override string ToString()
    {
        var def = FindDefinition(ColumnType);
        var name = def?.Name ?? TypeName ?? ColumnType.ToString();
        var format = def?.Format ?? DataTypeSizeFormat.Unknown;
        var inv = CultureInfo.InvariantCulture;
        if (format == DataTypeSizeFormat.PrecisionScale && Precision >= 0)
            return Scale >= 0 ? string.Format(inv, "{0}({1},{2})", name, Precision, Scale) : string.Format(inv, "{0}({1})", name, Precision);
        if (format is DataTypeSizeFormat.Precision or DataTypeSizeFormat.Optional && Precision >= 0)
            return string.Format(inv, "{0}({1})", name, Precision);
        return name;
    }
}

/// <summary>One type of an engine: the name it is written with, its ColumnType and how its size is written.</summary>
public sealed record ColumnDataTypeDef(string Name, ColumnType ColumnType, DataTypeSizeFormat Format = DataTypeSizeFormat.Standalone)
{
    /// <summary>Finds a type name (case-insensitive, without sizes) in a table; null when it has none.</summary>
    public static ColumnDataTypeDef? FindDefinition(string? typeName, ColumnDataTypeDef[] types)
    {
        if (typeName is null) return null;
        var name = typeName.Trim();
        var bracket = name.IndexOf('(');
        if (bracket > 0) name = name[..bracket].TrimEnd();
        return Array.Find(types, a => string.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase));
    }

    /// <summary>Finds the first definition of a ColumnType in a table; null when it has none.</summary>
    public static ColumnDataTypeDef? FindDefinition(ColumnType columnType, ColumnDataTypeDef[] types) =>
        Array.Find(types, a => a.ColumnType == columnType);
}
