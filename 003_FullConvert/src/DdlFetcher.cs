/*
 * For every database that can parse DDL, queues one schema-fetch job per DDL kind. It then flushes
 * the context's queue and waits for it.
 */
using static Meta.Interfaces.IDatabase;
using Meta;
using Meta.Interfaces;
using ReplicationEngine.WorkItems;
using ReplicationEngine.WorkItems.Metadata;
using Util;
using Util.Extensions;
using Helper = Util.Helper;

internal static class DdlFetcher
{
    internal static async Task<ResultTuple> FetchAllDdlAsync(IDatabase[] databases, ExportContext context)
    {
        // Each database is handled on its own, so a failure for one is logged and the rest are
        // still queued.
        databases.ForEach(database => CreateFetchDdlItems(database, context));
        await context.pfp();

        // Success is returned no matter what was skipped or logged above.
        return ResultTuple.Success;
    }

    private static void CreateFetchDdlItems(IDatabase database, ExportContext context)
    {
        try
        {
            if(database is not IParsingDatabase db)
            {
                // Databases that cannot parse DDL are reported through the status callback, if one
                // is set, and produce no jobs.
                context.pfr?.Invoke(default, $"Database {database.Name} isn't {nameof(IParsingDatabase)} ({database.Name.AliasedName})");
                return;
            }

            // A database whose alias equals the empty name's alias is marked as the target.
            var isTarget = db.Name.DatabaseAlias == QualifiedName.Empty.DatabaseAlias;
            foreach(var ddlType in EnumExtensions.Values<DdlType>())
            {
                var key = new DdlTargetKey
                            { DdlType = ddlType, IsTarget = isTarget, Label = db.Name.DatabaseAlias };
                var workItem = new WorkItem2 { Type = WorkItemType.FetchDdl, DdlFetch = key };
                context.pfl(workItem);
            }
        }
        catch(Exception e)
        {
            Helper.DebugLog(e, null, $"[{nameof(CreateFetchDdlItems)}]");
        }
    }
}
