/*
 * Reads up to two SQL script files and queues each non-empty one as a RunScript work item, first
 * the non-target script and then the target script. useAltPaths chooses which plan getters supply
 * the paths, and plan flags can turn each step off. context.WaitForIdleAsync is awaited after each step.
 * Missing or empty files are reported through context.ReportMessage and are not queued. A worker carries out
 * a queued script with RunScriptAsync.
 */
using Meta.Interfaces;
using ReplicationEngine.WorkItems;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Util;
using Util.Extensions;

internal static class ScriptRunner
{
    internal static async Task<ResultTuple> RunScriptsAsync(bool useAltPaths, ReplicationOptionsViewModel plan, ExportContext context)
    {
        bool forceRefresh = plan.GetForceRefresh();
        // The first script is skipped when existing tables are used.
        if (!plan.GetUseExistingTables())
        {
            await LoadScriptAsync(useAltPaths ? plan.GetLoginName() : plan.GetServer(), false, forceRefresh, context);
        }

        // Awaited whether or not a script was queued, before the second step starts.
        await context.WaitForIdleAsync.Invoke();
        if (!plan.GetAllowAnonymous())
        {
            await LoadScriptAsync(useAltPaths ? plan.GetPassword() : plan.GetDatabase(), true, forceRefresh, context);
        }

        await context.WaitForIdleAsync.Invoke();
        return Util.Result.Successful;
    }

    private static async Task LoadScriptAsync(string path, bool isTarget, bool isSecondary, ExportContext context)
    {
        // A blank path means there is nothing to run, and no message is raised.
        if (path.IsNullOrWhiteSpace())
        {
            return;
        }

        string message = null;
        if (!File.Exists(path))
        {
            message = StringResources.GetString(-1029181340) + path + StringResources.GetString(-1029181253);
        }
        else
        {
            // Content is trimmed, so a file holding only whitespace counts as empty and is
            // reported.
            string a = (await File.ReadAllTextAsync(path))?.Trim();
            if (a.HasContent())
            {
                var payload = new ScriptPayload();
                payload.IsTarget = isTarget;
                payload.Text = a;
                payload.Message = StringResources.GetString(-1029181359) + (isTarget ? StringResources.GetString(-1029266640) : StringResources.GetString(-1029260617)) + StringResources.GetString(-1029181323);
                ScriptPayload payload2 = payload;
                var workItem = new WorkItem2();
                workItem.Type = WorkItemType.RunScript;
                workItem.SetTransfer(payload2);
                WorkItem2 workItem2 = workItem;
                // isSecondary carries the plan's ForceRefresh and routes the item to EnqueueSecondaryWorkItem instead
                // of EnqueueWorkItem; both are called without a null check, so each must be set.
                if (isSecondary)
                {
                    context.EnqueueSecondaryWorkItem(workItem2);
                }
                else
                {
                    context.EnqueueWorkItem(workItem2);
                }
            }
            else
            {
                message = StringResources.GetString(-1029181340) + path + StringResources.GetString(-1029181303);
            }
        }

        // At most one message per call; ReportMessage receives null as its first argument.
        if (message.HasContent())
        {
            context.ReportMessage(null, message);
        }
    }

    /// <summary>
    /// The RunScript item of a worker (DataContext): the script runs on the target, or on each
    /// source; the first database that fails it ends the item with that failure.
    /// </summary>
    internal static async Task<ResultTuple> RunScriptAsync(DataContext context, ScriptPayload script, ExecutionOptions options)
    {
        IDatabase[] databases = script.IsTarget ? [context.TargetDatabase] : context.GetSourceDatabases().ToArray();
        foreach (IDatabase database in databases)
        {
            context.LogStatement(script.Text, 0, 0);
            ResultTuple result = options.SkipValidation ? ResultTuple.Success : await database.ExecuteSqlSafeAsync(script.Text);
            if (result.Failed)
            {
                return result;
            }
        }

        return ResultTuple.Success;
    }
}
