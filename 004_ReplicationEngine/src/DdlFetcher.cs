/*
 * For each database, queues one FetchDdl work item per DdlType value, then waits once for all of
 * them to drain. Databases that are not IParsingDatabase are logged by name and alias and skipped.
 * Each item carries the database alias as its script text. It is enabled only when that alias
 * equals the alias of QualifiedName.Empty. An exception in one database is debug-logged and does
 * not stop the others, and the result is always Success.
 */
using System;
using System.Threading.Tasks;

using Meta;
using Meta.Interfaces;

using ReplicationEngine.WorkItems;
using ReplicationEngine.WorkItems.Metadata;

using Util;
using static Util.Extensions.ReadOnlySpanExtensions;
using Helper = Util.Helper;

internal static class DdlFetcher
{
    private static void FetchDdl(IDatabase database, ExportOptions exportOptions)
    {
        try
        {
            if(database is not IParsingDatabase)
            {
                exportOptions.InfoLogger?.Invoke(null, ResourceStrings.GetString(-1948781257) + $"{database.Name}"
                    + ResourceStrings.GetString(-1948805951) + $"{database.Name.AliasedName}"
                    + ResourceStrings.GetString(-1948841266));

                return;
            }

            // Computed once per database and copied into every item for it.
            var databaseAliasIsEmpty = database.Name.DatabaseAlias == QualifiedName.Empty.DatabaseAlias;

            // Queues one item per enum value, so each parsing database yields as many items as
            // DdlType has values.
            foreach(var ddlType in Util.Extensions.EnumExtensions.Values<DdlType>())
            {
                var data = new DdlStatement();
                data.SetOperation(ddlType);
                data.SetIsEnabled(databaseAliasIsEmpty);
                data.SetScriptText(database.Name.DatabaseAlias);

                var workItem = new WorkItemState();
                workItem.SetWorkItemType(WorkItemType.FetchDdl);
                workItem.DdlFetch = data;

                exportOptions.OnExportItem(workItem);
            }

        }
        catch(Exception e)
        { Helper.DebugLog(e, null, ResourceStrings.GetString(-1948841280)); }
    }

    internal static async Task<ResultTuple> FetchAllDdlAsync(IDatabase[] databases, ExportOptions exportOptions)
    {
        // Queuing is synchronous per database, and the single drain afterwards covers every item.
        databases.ForEach(database => FetchDdl(database, exportOptions));

        await exportOptions.DrainAsync();

        return ResultTuple.Success;
    }
}
