/*
 * Checks that a conversion job can reach its source databases and its target database, then gives
 * the job a connect work item. ConnectAsync calls TryConnectAll, which connects every database
 * that the name options don't exempt and validates its storage. SendConnectWork, which queues the
 * item and drains the queue, runs only when that result succeeds.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using Util;

using ReplicationEngine.WorkItems;
using Meta;
using Meta.Interfaces;
using MetaAdapter;

internal static class DatabaseConnector
{
    public static async Task<ResultTuple> ConnectAsync(
          IDatabase[] prodDatabases,
          IDatabase bkpDatabase,
          NameOptions nameOptions,
          ExportOptions exportOptions
    )
    {
        // When both flags are set, TryConnectAll would skip every database. Success is therefore
        // returned at once, and no connect work item is sent.
        if (nameOptions is not null
            && nameOptions.GetAllowNull()
            && nameOptions.GetAllowEmpty()
        ) { return (ResultTuple)Result.Successful; }

        Result connectResult = await TryConnectAll(prodDatabases, bkpDatabase, nameOptions);

        if (connectResult.IsSuccess)
        {
            await SendConnectWork(prodDatabases, bkpDatabase, exportOptions);
        }

        return (ResultTuple)connectResult;
    }

    private static async Task<Result> TryConnectAll(
          IDatabase[] prodDatabases,
          IDatabase bkpDatabase,
          NameOptions nameOptions
    )
    {
        // Sources are checked when the options are null or the flag is false; only an explicit
        // true skips them.
        if (nameOptions?.GetAllowNull() != true)
        {
            for (int i = 0; i < prodDatabases.Length; i++)
            {
                var prodDb = prodDatabases[i];

                var prodConnResult = (Result)await prodDb.TryConnectAsync();

                // The first source that fails ends the method, so later sources and the target are
                // never tried. Sources before it have already been validated.
                if ((bool)prodConnResult)
                {
                    await ValidateStorageAsync(prodDb);
                    continue;
                }
                else
                {
                    return Result.Failure(
                          $"Failed to connect to database: \"{prodDb.Name}\"{System.Environment.NewLine}{prodConnResult.Message}",
                          "Unsuccessful connection"
                    );
                }
            }
        }

        // GetAllowEmpty does for the target what GetAllowNull does for the sources.
        if (nameOptions?.GetAllowEmpty() != true)
        {
            var bkpConnResult = (Result)await bkpDatabase.TryConnectAsync();

            if ((bool)bkpConnResult)
            {
                await ValidateStorageAsync(bkpDatabase);
            }
            else
            {
                return Result.Failure(
                      ResourceStrings.GetString(-1948781209) + System.Environment.NewLine + bkpConnResult.Message,
                      "Unsuccessful connection"
                );
            }
        }

        return Result.Successful;
    }

    private static async Task SendConnectWork(
          IDatabase[] prodDatabases,
          IDatabase bkpDatabase,
          ExportOptions exportOptions
    )
    {
        // Aliases and connection infos come from the same array in the same order, so index i in
        // each describes the same source.
        var tableMap = new ConnInfoSet
        {
            TableNames = prodDatabases.Select(db => db.Name.DatabaseAlias).ToArray(),
            ConnInfos = prodDatabases.Select(db => db.Info).ToArray(),
            TargetConnection = bkpDatabase.Info
        };

        var workItem = new WorkItemState();
        workItem.SetWorkItemType(WorkItemType.Connect);
        workItem.SetTableMap(tableMap);

        // The item is queued before the drain so that the drain includes it.
        exportOptions.OnImportItem.Invoke(workItem);
        await exportOptions.DrainAsync.Invoke();
    }

    internal static async ValueTask ValidateStorageAsync(IDatabase database)
    {
        try
        {
            // A null storage means there is nothing to validate. Any exception is caught, so
            // storage checks never change the connection result.
            using var storage = Creator.NewStorage(database.Info, null, true);

            if (storage is null) { return; }

            await storage.Validate(
                    ConnectionSide.Backup,
                    false
            );
        }
        catch { return; }
    }
}
