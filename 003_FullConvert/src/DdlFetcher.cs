/*
 * For every database that can parse DDL, queues one schema-fetch job per DDL kind. It then flushes
 * the context's queue and waits for it. A worker carries out a job with FetchDdlAsync.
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
        await context.WaitForIdleAsync();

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
                context.ReportMessage?.Invoke(default, $"Database {database.Name} isn't {nameof(IParsingDatabase)} ({database.Name.AliasedName})");
                return;
            }

            // A database whose alias equals the empty name's alias is marked as the target.
            var isTarget = db.Name.DatabaseAlias == QualifiedName.Empty.DatabaseAlias;
            foreach(var ddlType in EnumExtensions.Values<DdlType>())
            {
                var key = new DdlTargetKey
                            { DdlType = ddlType, IsTarget = isTarget, Label = db.Name.DatabaseAlias };
                var workItem = new WorkItem2 { Type = WorkItemType.FetchDdl, DdlFetch = key };
                context.EnqueueWorkItem(workItem);
            }
        }
        catch(Exception e)
        {
            Helper.DebugLog(e, null, $"[{nameof(CreateFetchDdlItems)}]");
        }
    }

    /// <summary>
    /// The FetchDdl item of a worker (DataContext): the views, procedures or functions of the
    /// worker's connection to the database the key names are read with their DDL and handed to the
    /// run, which puts them on the project's database (ReplicationRunner.ApplyDdl). Tables have no
    /// DDL fetch of their own (the metadata read carries them).
    /// </summary>
    internal static async Task<ResultTuple> FetchDdlAsync(DataContext context, DdlTargetKey key, StoreGateway gateway)
    {
        IDatabase database = key.IsTarget ? context.TargetDatabase : context.GetSourceDatabase(key.Label);
        if(database is not IParsingDatabase db)
        {
            return ResultTuple.Failure($"Database {database?.Name} isn't {nameof(IParsingDatabase)}", nameof(FetchDdlAsync));
        }

        var request = new ValidationRequest { IsTarget = key.IsTarget };
        request.SetDatabaseName(key.Label);
        request.SetDdlType(key.DdlType);
        switch(key.DdlType)
        {
            case DdlType.Views:
                await db.FetchViewsDdl();
                request.SetViews(db.Views.Select(static view => (MetaAdapter.Base.Model.ViewModel)view).ToArray());
                break;
            case DdlType.Procedures:
                await db.FetchProceduresDdl();
                request.SetProcedures(db.Procedures.Select(static procedure => (MetaAdapter.Base.Model.ProcedureModel)procedure).ToArray());
                break;
            case DdlType.Functions:
                await db.FetchFunctionsDdl();
                request.SetFunctions(db.Functions.Select(static function => (MetaAdapter.Base.Model.FunctionModel)function).ToArray());
                break;
            default:
                return ResultTuple.Success;
        }

        await gateway.ApplyDdl(request);
        return ResultTuple.Success;
    }
}
