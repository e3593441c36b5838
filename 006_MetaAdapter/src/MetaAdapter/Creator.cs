/*
 * Discovers concrete types in the executing assembly, ordered by full name, and calls a static
 * method found by name on each one. Database types use that call to register themselves; storage
 * types return a storage type paired with a factory, and these pairs fill a lookup table.
 * NewStorage and NewExternalStorage are then installed as BaseCreator's storage callbacks.
 * NewStorage works out which storage settings apply to an engine and passes them to the matching
 * factory. NewDatabase turns any construction failure into null.
 */
using System.Reflection;
using Meta;
using Meta.ConnInfos;
using Meta.FileStorage;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Base;
using Util.Extensions;

namespace MetaAdapter;

public static class Creator
{
    /// <summary>
    /// Filled once in the static constructor. Dictionary.Add throws on a duplicate key, so two
    /// storage classes that report the same StorageType, or one that reports None, make type
    /// initialisation fail.
    /// </summary>
    private static readonly Dictionary<StorageType, Func<StorageConnInfo, EngineType, string?, IStorage?>> StorageFactories = new();

    static Creator()
    {
        // Sorting by full name fixes the registration order between runs. Registrations that
        // assign by indexer, such as AccessDatabase.Creator, let a later type overwrite an earlier
        // one for the same engine.
        Type[] types = Assembly.GetExecutingAssembly().GetTypes()
            .Where(t => t != null && !t.IsInterface && !t.IsAbstract)
            .OrderBy(t => t.FullName)
            .ToArray();

        foreach (Type databaseType in types.Where(t => typeof(IDatabase).IsAssignableFrom(t)))
        {
            // Each concrete IDatabase needs a public static parameterless method with the resolved
            // name. If one lacks it, the null-forgiving call throws, and that failure surfaces as
            // a TypeInitializationException.
            (databaseType.GetMethod(StringResolver.GetString(1332243138)) ?? DeclaredCreator(databaseType, typeof(void)))!.Invoke(null, null);
        }

        // Storage type None maps to a factory that returns null, so a connection configured
        // without storage gets null rather than a missing-key exception.
        StorageFactories.Add(StorageType.None, (_, _, _) => null);

        // A storage class's method with the same name must return a (StorageType, factory) tuple;
        // any other return value fails the cast.
        foreach (Type storageClass in types.Where(t => typeof(IStorage).IsAssignableFrom(t)))
        {
            (StorageType storageType, Func<StorageConnInfo, EngineType, string?, IStorage?> factory) =
                ((StorageType, Func<StorageConnInfo, EngineType, string?, IStorage?>))(storageClass
                    .GetMethod(StringResolver.GetString(1332243138)) ?? DeclaredCreator(storageClass,
                        typeof((StorageType, Func<StorageConnInfo, EngineType, string?, IStorage?>))))!.Invoke(null, null)!;
            StorageFactories.Add(storageType, factory);
        }

        // These assignments happen only inside this static constructor, so the BaseCreator
        // callbacks are set once Creator has been initialised.
        BaseCreator.GetStorageFunc = NewStorage;
        BaseCreator.GetExternalStorageFunc = NewExternalStorage;
    }

    // The name looked up above is a hidden string, and its placeholder ("#" + id) names no method; then
    // the one public static parameterless method that the type itself declares with the return type
    // the registration expects stands for it.
    private static MethodInfo? DeclaredCreator(Type type, Type returnType) =>
        type.GetMethods(BindingFlags.Public | BindingFlags.Static | BindingFlags.DeclaredOnly)
            .SingleOrDefault(m => m.GetParameters().Length == 0 && m.ReturnType == returnType);

    /// <summary>
    /// Every exception is caught and returned as null, so callers must check for null and do not
    /// get the cause.
    /// </summary>
    public static IDatabase? NewDatabase(ConnInfo connInfo)
    {
        try
        {
            return IDatabase.NewDatabase(connInfo);
        }
        catch
        {
            return null;
        }
    }

    public static IDatabase? NewDatabase(EngineType engineType)
    {
        return NewDatabase(new ConnInfo(engineType));
    }

    public static TableColumn NewColumn(IEngine engine, string columnName)
    {
        return TableColumn.NewColumn(engine, columnName);
    }

    /// <summary>
    /// For the Fabric engines, the engine's client and tenant ids are copied into the Azure section
    /// of the caller's StorageConnInfo. This changes the passed ConnInfo.
    /// </summary>
    public static IStorage? NewStorage(ConnInfo connInfo, string? subDirectory = null, bool isForConnecting = false)
    {
        switch (connInfo.Type)
        {
            case EngineType.FabricLakehouse:
                connInfo.StorageConnInfo.AzureConnInfo.ClientId = connInfo.FabricLakehouseConnInfo.ClientId;
                connInfo.StorageConnInfo.AzureConnInfo.TenantId = connInfo.FabricLakehouseConnInfo.TenantId;
                break;
            case EngineType.FabricMirrored:
                connInfo.StorageConnInfo.AzureConnInfo.ClientId = connInfo.FabricMirroredConnInfo.ClientId;
                connInfo.StorageConnInfo.AzureConnInfo.TenantId = connInfo.FabricMirroredConnInfo.TenantId;
                break;
        }

        // Arm order decides the result: ShouldExport is tested before ImportOnly, so Synapse with
        // both flags set takes ExportStorageInfo. With isForConnecting true, the import or
        // export-only setups give null and no storage is made. Spanner without ImportOnly, and
        // Synapse with neither flag, fall through to StorageConnInfo.
        StorageConnInfo? storageInfo = connInfo.Type switch
        {
            EngineType.FabricWarehouse => isForConnecting && connInfo.FabricWarehouseConnInfo.ImportOnly
                ? null
                : connInfo.FabricWarehouseConnInfo.ImportStorageInfo,
            EngineType.Spanner when connInfo.SpannerConnInfo.ImportOnly =>
                isForConnecting ? null : connInfo.SpannerConnInfo.ImportStorageInfo,
            EngineType.Synapse when connInfo.SynapseConnInfo.ShouldExport =>
                isForConnecting ? null : connInfo.SynapseConnInfo.ExportStorageInfo,
            EngineType.Synapse when connInfo.SynapseConnInfo.ImportOnly =>
                isForConnecting ? null : connInfo.SynapseConnInfo.ImportStorageInfo,
            EngineType.SynapseServerless when connInfo.SynapseServerlessConnInfo.ShouldExport =>
                isForConnecting ? null : connInfo.SynapseServerlessConnInfo.ExportStorageInfo,
            EngineType.SynapseServerless when connInfo.SynapseServerlessConnInfo.ImportOnly =>
                isForConnecting ? null : connInfo.SynapseServerlessConnInfo.ImportStorageInfo,
            _ => connInfo.StorageConnInfo
        };

        if (storageInfo == null)
        {
            return null;
        }

        // A blank staging folder defaults to the database name; the value is written onto the
        // chosen settings object.
        if (storageInfo.StagingFolder.IsNullOrWhiteSpace())
        {
            storageInfo.StagingFolder = connInfo.Database;
        }

        // FabricLakehouse storage is always served by the AzureDataLakeStorage factory.
        StorageType storageType = storageInfo.StorageType == StorageType.FabricLakehouse
            ? StorageType.AzureDataLakeStorage
            : storageInfo.StorageType;

        // A storage type that no class registered throws KeyNotFoundException.
        return StorageFactories[storageType](storageInfo, connInfo.Type, subDirectory);
    }

    /// <summary>
    /// Skips the engine-specific selection, the staging-folder default and the FabricLakehouse
    /// remapping that NewStorage applies.
    /// </summary>
    public static IStorage? NewExternalStorage(ConnInfo connInfo, string? subDirectory = null)
    {
        // A null external setting passes through the cast and yields null.
        StorageConnInfo? storageInfo = (StorageConnInfo)connInfo.StorageExternalConnInfo;
        if (storageInfo == null)
        {
            return null;
        }

        return StorageFactories[storageInfo.StorageType](storageInfo, connInfo.Type, subDirectory);
    }
}
