/*
 * What an engine's type mapping may know about the target: the target database
 * (its version and capabilities), the source engine, the staging ("intermediate") route and the
 * storage of a data warehouse. DatabaseAttributes.New builds it from the target database.
 */
using Meta.ConnInfos;
using Meta.Engines;
using Meta.Interfaces;

namespace Meta;

public class DatabaseAttributes
{
    public Database? TargetDb { get; init; }
    public EngineType? SourceEngineType { get; init; }
    public IntermediateDatabaseAttributes? Intermediate { get; init; }

    /// <summary>The staging storage of the target, for warehouses that load through files.</summary>
    public StorageConnInfo? DataWarehouse { get; init; }

    public string? Version => TargetDb?.Version;

    public int? MajorVersion => TargetDb?.MajorVersion;

    public bool VersionAtLeast(string required) => TargetDb?.VersionAtLeast(required) == true;

    public static DatabaseAttributes New(IDatabase? target, EngineType? sourceEngineType, ColumnType? eventualFinalType = null)
    {
        var db = target as Database;
        return new DatabaseAttributes
        {
            TargetDb = db,
            SourceEngineType = sourceEngineType,
            DataWarehouse = db?.Info?.StorageConnInfo,
            Intermediate = new IntermediateDatabaseAttributes
            {
                EngineTypeIntermediate = target?.Engine.Type,
                EventualFinalType = eventualFinalType
            }
        };
    }
}
