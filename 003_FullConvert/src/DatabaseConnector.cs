/*
 * Checks that the source databases and the target can be connected, runs a storage validation on
 * each one that connects, and only when every required check passes enqueues a Connect work item
 * carrying the source aliases and connection info, then waits for the context to finish it.
 * ConnectAndReplicateAsync drives the flow, and the two option flags decide which side is checked.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.FileStorage;
using Meta.Interfaces;
using ReplicationEngine.WorkItems;
using Util;

internal static class DatabaseConnector
{
  public static async Task<ResultTuple> ConnectAndReplicateAsync(
    IDatabase[] databases,
    IDatabase targetDatabase,
    ExecutionOptions options,
    ExportContext context)
  {
    // With both flags set, this returns success at once: nothing is connected, validated or
    // queued.
    if (options != null && options.Verbose && options.SkipValidation)
      return (ResultTuple) Result.Successful;
    Result result = await DatabaseConnector.ConnectDatabasesAsync(databases, targetDatabase, options);
    if (result.IsSuccess)
      await DatabaseConnector.NotifyConnectAsync(databases, targetDatabase, context);
    return (ResultTuple) result;
  }

  private static async Task<Result> ConnectDatabasesAsync(
    IDatabase[] databases,
    IDatabase targetDatabase,
    ExecutionOptions options)
  {
    if (!options.Verbose)
    {
      // Sources are tried in array order, and the first failure returns, so later sources are
      // neither connected nor validated.
      foreach (IDatabase database in databases)
      {
        Result connectResult = (Result) await database.TryConnectAsync();
        if (!(bool) connectResult)
          return Result.Failure($"Database connection failed for `{database.Name}`.{Environment.NewLine}{connectResult.Message}", StringResources.GetString(-1029179662));
        await DatabaseConnector.ValidateStorageAsync(database);
      }
    }
    // This runs after all source checks, including when Verbose skipped them.
    if (!options.SkipValidation)
    {
      Result connectResult = (Result) await targetDatabase.TryConnectAsync();
      if (!(bool) connectResult)
        return Result.Failure(StringResources.GetString(-1029181156) + Environment.NewLine + connectResult.Message, StringResources.GetString(-1029179662));
      await DatabaseConnector.ValidateStorageAsync(targetDatabase);
    }
    return Result.Successful;
  }

  private static async Task NotifyConnectAsync(
    IDatabase[] databases,
    IDatabase targetDatabase,
    ExportContext context)
  {
    ConnectRequest request = new ConnectRequest()
    {
      SourceAliases = databases.Select<IDatabase, string>(a => a.Name.DatabaseAlias).ToArray<string>(),
      SourceConnections = databases.Select<IDatabase, ConnInfo>(a => a.Info).ToArray<ConnInfo>(),
      TargetConnection = targetDatabase.Info
    };
    WorkItem2 workItem = new WorkItem2() { Type = WorkItemType.Connect };
    workItem.SetSchedule(request);
    context.EnqueueWorkItem(workItem);
    await context.WaitForIdleAsync();
  }

  internal static async ValueTask ValidateStorageAsync(IDatabase database)
  {
    try
    {
      using (IStorage storage = MetaAdapter.Creator.NewStorage(database.Info, (string) null, true))
      {
        if (storage != null)
          await ((IConnValidation) storage).Validate(ConnectionSide.Target, false);
      }
    }
    catch
    {
    }
  }
}
