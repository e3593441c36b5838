/*
 * Describes what a random-value generator needs for one column: type, precision, scale, optional
 * index, table and column names, engine and XML collections. Both constructors are private, so
 * instances come only from the static Build overloads or from with-expressions.
 */
using System.Collections.Generic;

namespace Meta.Seeder.Generator;

public sealed record RandValueContext
{
    public ColumnType ColumnType { get; init; }
    public int Precision { get; init; }
    public int Scale { get; init; }
    public int? Index { get; init; }
    public QualifiedName? TableName { get; init; }
    public string? ColumnName { get; init; }
    public EngineType EngineType { get; init; }
    /// <summary>
    /// Starts as an empty list, so overloads that never set it still give callers a non-null
    /// collection.
    /// </summary>
    public IReadOnlyList<SeederXmlCollection> XmlCollections { get; init; } = [];
    RandValueContext() { }
    /// <summary>
    /// The record's clone and with-expressions use this copy constructor, so any added property
    /// must be copied here or clones silently get its default.
    /// </summary>
    RandValueContext(RandValueContext original)
    {
        ColumnType = original.ColumnType;
        Precision = original.Precision;
        Scale = original.Scale;
        Index = original.Index;
        TableName = original.TableName;
        ColumnName = original.ColumnName;
        EngineType = original.EngineType;
        XmlCollections = original.XmlCollections;
    }

    /// <summary>
    /// Type-only context: Index, TableName and ColumnName stay null, and XmlCollections stays
    /// empty.
    /// </summary>
    public static RandValueContext Build(EngineType engineType, ColumnType type, int precision, int scale) =>
    new()
    {
        ColumnType = type,
        Precision = precision,
        Scale = scale,
        EngineType = engineType
    };
    /// <summary>
    /// ColumnType and Scale come from dt, but precision comes from the separate argument, so it can
    /// differ from dt's. Index is null when omitted.
    /// </summary>
    public static RandValueContext Build(EngineType engineType, IReadOnlyList<SeederXmlCollection> xmlCollections, QualifiedName tableName, string columnName, ColumnDataType dt, int precision, int? index = null) =>
    new()
    {
        ColumnType = dt.ColumnType,
        Precision = precision,
        Scale = dt.Scale,
        Index = index,
        TableName = tableName,
        ColumnName = columnName,
        EngineType = engineType,
        XmlCollections = xmlCollections
    };
    /// <summary>
    /// Sets only the engine and XML collections; ColumnType keeps its default, and Precision and
    /// Scale are 0.
    /// </summary>
    public static RandValueContext Build(EngineType engineType, IReadOnlyList<SeederXmlCollection> xmlCollections) =>
    new()
    {
        EngineType = engineType,
        XmlCollections = xmlCollections
    };
}
