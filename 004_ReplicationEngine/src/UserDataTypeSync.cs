/*
 * Gathers every non-null user data type from all source databases, queues one create work item per
 * type, waits for the queue to drain, then merges the types into the target. The merge either
 * rewrites the target's type list directly or queues a flagged metadata read of just the user data
 * types section and drains again. Nothing is queued unless every source and the target support
 * user data types. Errors are logged, and the method still reports success.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

using Meta.Interfaces;
using Meta.Model;

using MetaAdapter.Base.Model;

using ReplicationEngine.WorkItems;
using ReplicationEngine.WorkItems.Metadata;

using Util;
using Util.Extensions;

internal static class UserDataTypeSync
{
    /// <summary>
    /// Wraps the type in a CreateUserDataType work item and passes it to OnExportItem without
    /// waiting for it. The cast throws if the type is not a UserDataTypeModel.
    /// </summary>
    private static void CreateUserDataType(UserDataType databaseUserDataType, ExportOptions exportOptions)
    {
        var data = new UserDataTypeRef { UserDataType = (UserDataTypeModel)databaseUserDataType };

        var workItem = new WorkItemState();
        workItem.SetWorkItemType(WorkItemType.CreateUserDataType);
        workItem.SetUserTypeDefinition(data);

        exportOptions.OnExportItem(workItem);
    }

    /// <summary>
    /// When the flag is true, the target's list is replaced in memory and nothing is queued.
    /// Otherwise one ReadMetadata item limited to the UserDataTypes section is queued, and the
    /// returned task ends when the queue drains.
    /// </summary>
    private static Task MergeUserDataTypes(IDatabase targetDatabase, IEnumerable<UserDataType> userDataTypes, bool processingComplete, ExportOptions exportOptions)
    {
        if(processingComplete is true)
        {
            targetDatabase.ClearUserDataTypes();
            userDataTypes.ForEach(targetDatabase.AddUserDataType);
            return Task.CompletedTask;
        }

        var justUserDataTypesdata = new SectionReference();
        justUserDataTypesdata.SetIsFlagged(true);
        justUserDataTypesdata.SetSection(MetadataSection.UserDataTypes);

        var workItem = new WorkItemState();
        workItem.SetWorkItemType(WorkItemType.ReadMetadata);
        workItem.SetMetadataReadInfo(justUserDataTypesdata);

        exportOptions.OnExportItem(workItem);

        return exportOptions.DrainAsync();
    }

    public static async Task<ResultTuple> SyncUserDataTypesAsync(IDatabase[] sourceDatabases, IDatabase targetDatabase, NameOptions nameOptions, ExportOptions exportOptions)
    {
        // With an empty source array, Any is false, so only the target check decides.
        if(sourceDatabases.Any(a => a.SupportsUserDataTypes is false) || targetDatabase.SupportsUserDataTypes is false) { return ResultTuple.Success; }

        try
        {
            // ToArray enumerates once, so the count and both later uses see the same set. For
            // example, sources with 3 and 2 types, one of them null, give 4.
            var databaseUserDataTypes = sourceDatabases
                .SelectMany(db => db.UserDataTypes)
                .ExceptNull()
                .ToArray();

            exportOptions.Source.SetTotalCount(databaseUserDataTypes.Length);

            foreach(var databaseUserDataType in databaseUserDataTypes)
            { CreateUserDataType(databaseUserDataType, exportOptions); }

            await exportOptions.DrainAsync();

            // Runs only after every create item has drained.
            await MergeUserDataTypes(targetDatabase, databaseUserDataTypes, nameOptions.GetAllowEmpty(), exportOptions);
        }
        catch(Exception e)
        {
            exportOptions.ErrorLogger(null, ResourceStrings.GetString(-1948799225), e);
        }

        return ResultTuple.Success;
    }
}
