/*
 * Creates one target table by running its source schema script, and if that fails, by rebuilding
 * the script from a target schema plus per-column clauses. Every SQL step goes through
 * ExecuteIfAllowedAsync, which runs nothing when the options allow empty. The outcome is then sent
 * to the ChangeWriter as a status record, and a successful create is followed by the storage's
 * scripts. Databases that are not relational take a separate path that uses a direct table writer
 * instead.
 */
using System;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Meta;
using Util;
using Util.Extensions;

public static class TableCreator
{
    public static async Task<ResultTuple> CreateTableAsync(
        WorkItemExecutor executor,
        DiffTableDefinition table,
        NameOptions options,
        ChangeWriter writer)
    {
        var db = executor.CurrentDatabase;
        ResultTuple create;

        // Only relational databases that support table creation run SQL scripts; everything else
        // takes the direct writer branch below.
        if (db is not null && db.SupportsTableCreation && db.IsRelational)
        {
            // Logger output stays suspended through the first attempt and the whole fallback,
            // until the handle from Suspend is disposed.
            using (db.Logger.Suspend())
            {
                create = await ExecuteIfAllowedAsync(executor, table.GetSourceSchema(), options);

                if (create.Ok)
                {
                    executor.LogRecordCount(table.GetSourceSchema(), 0, 0);
                }
                else
                {
                    Util.Helper.DebugLog("CreateTableCommand originalQuery", table.GetSourceSchema(), null);

                    // The first error and script are kept here because create is overwritten by
                    // the fallback attempt, and a fallback failure reports these instead of the
                    // rebuilt script.
                    var createError = create.ErrorMessage;
                    var originalQuery = table.GetSourceSchema();
                    var sbQuery = new StringBuilder();
                    sbQuery.Append(table.GetTargetSchema());
                    bool first = true;
                    var extraCommands = table.ColumnTuples;

                    // Each tuple is (pk, add, use, drop). When pk runs successfully, add follows
                    // and use is appended; when pk is empty or fails, drop is appended instead.
                    // The result of add is ignored.
                    foreach ((string pk, string add, string use, string drop) in extraCommands)
                    {
                        if (first)
                            first = false;
                        else
                            sbQuery.Append(',');

                        if (pk.HasContent())
                        {
                            Util.Helper.DebugLog("CreateTableCommand pkQuery", pk, null);

                            var pkCreate = await ExecuteIfAllowedAsync(executor, pk, options);

                            if (pkCreate.Ok)
                            {
                                await ExecuteIfAllowedAsync(executor, add, options);

                                sbQuery.AppendLine(use);
                            }
                            else
                            {
                                sbQuery.AppendLine(drop);
                            }
                        }
                        else
                        {
                            sbQuery.AppendLine(drop);
                        }
                    }

                    // The script is closed with the source alias and a parenthesis, then the
                    // target alias is added between two resource strings when it has content.
                    sbQuery.Append(table.GetSourceAlias()).Append(')');

                    if (table.GetTargetAlias().HasContent())
                        sbQuery.Append($"{ResourceStrings.GetString(-1948840849)}{table.GetTargetAlias()}{ResourceStrings.GetString(-1948807411)}");

                    create = await ExecuteIfAllowedAsync(executor, sbQuery.ToString(), options);

                    if (create.Ok)
                    {
                        // The rebuilt script is stored on a clone, and the rest of the method,
                        // including the status record, uses that clone.
                        var table2 = table.Clone();
                        table2.SetSourceSchema(sbQuery.ToString());
                        table = table2;

                        executor.LogRecordCount(table.GetSourceSchema(), 0, 0);
                        executor.LogMessage($"{ResourceStrings.GetString(-1948840930)}{table.GetTargetName()}{ResourceStrings.GetString(-1948805368)}", null);
                    }
                    else
                    {
                        executor.LogInfo(originalQuery, createError);

                        create = Util.ResultTuple.Failure(createError + Environment.NewLine + originalQuery, "CreateTableCommand");
                    }
                }
            }
        }
        else
        {
            try
            {
                // No SQL runs here. A direct table writer is opened and disposed with nothing
                // written, and only when empty is not allowed and the engine type check passes.
                if (!options.GetAllowEmpty()
                    && db.SupportsTableCreation
                    && !db.Engine.Type.DontCreateFileTablesEngine())
                {
                    await using (db.GetDirectTableWriter(
                        db.Info,
                        table.GetTargetName(),
                        table.GetLoaderColumns(),
                        null,
                        table.GetStorage().GetCondition()))
                    {
                    }
                }

                // Success is reported even when the writer step was skipped; only an exception
                // turns into a failure carrying the table name and exception message.
                create = ResultTuple.Success;
            }
            catch (Exception e)
            {
                create = ResultTuple.Failure($"{ResourceStrings.GetString(-1948840499)}{table.GetTargetName()}{ResourceStrings.GetString(-1948840466)}{e.Message}", e, "CreateTableCommand");
            }
        }

        // The status record is keyed by source name and is sent whether creation succeeded or not.
        await writer.WriteTableStatusAsync(new TableStatusRecord(table.GetSourceName(), create.Ok ? ReplicationEngine.TableCreationStatus.Created : ReplicationEngine.TableCreationStatus.FailedCreating));

        // comments

        if (create.Ok && db is not null && db.Engine.SupportsCommentsCreation)
        {
            // Follow-up scripts run only after a successful create and on engines that support
            // comments creation.
            await RunScriptsAsync(executor, table.GetStorage(), options);
        }

        return create;
    }

    /// <summary>
    /// Runs the storage's condition as one statement, then each column's non-empty suffix with its
    /// prefix as description. Failures are only logged with the target name, so they never change
    /// the result of CreateTableAsync.
    /// </summary>
    private static async Task RunScriptsAsync(WorkItemExecutor executor, RelationSpec spec, NameOptions options)
    {
        if (spec.GetCondition().HasContent())
            await ExecuteStatementAsync(spec.GetCondition(), null);

        foreach (var file in spec.GetColumns().Where(f => f.GetSuffix().HasContent()))
            await ExecuteStatementAsync(file.GetSuffix(), file.GetPrefix());

        async Task ExecuteStatementAsync(string statement, string? description)
        {
            executor.LogRecordCount(statement, 0, 0);
            var result = await ExecuteIfAllowedAsync(executor, statement, options);
            if (result.Failed)
            {
                var message = !description.IsNullOrEmpty()
                    ? $"{ResourceStrings.GetString(-1948840151)}{description}{ResourceStrings.GetString(-1948840706)}{spec.GetTargetName()}{ResourceStrings.GetString(-1948801025)}{result.ErrorMessage}"
                    : $"{ResourceStrings.GetString(-1948840721)}{spec.GetTargetName()}{ResourceStrings.GetString(-1948801025)}{result.ErrorMessage}";
                executor.LogMessage(message, null);
            }
        }
    }

    /// <summary>
    /// When the options allow empty, no SQL reaches the database and every caller sees success,
    /// including the fallback in CreateTableAsync.
    /// </summary>
    private static Task<ResultTuple> ExecuteIfAllowedAsync(WorkItemExecutor executor, string sql, NameOptions options)
    {
        if (!options.GetAllowEmpty())
            return executor.CurrentDatabase.ExecuteSqlSafeAsync(sql, options.GetMaxLength());

        return ResultTuple.SuccessTask;
    }
}
