/*
 * Creates a sequence for a converted table's key column, choosing a PostgreSQL or Oracle path from
 * the target engine and doing nothing for other engines. Each path derives a start value from the
 * column's maximum and checks whether the sequence exists, dropping it if so. It then recreates
 * the sequence and runs a final statement that ties it to the column. Every statement goes to
 * executor.LogRecordCount before it runs; when options.GetAllowEmpty() is true, statements are
 * only logged. The PostgreSQL path ignores the results of its drop and create steps, while the
 * Oracle path stops at the first failure.
 */
using System;
using System.Threading.Tasks;
using Meta;
using Meta.Databases.Postgres;
using Meta.Engines;
using Meta.Interfaces;
using Util;
using Util.Extensions;

/// <summary>
/// Creates and aligns the identity sequence of a converted table on PostgreSQL or Oracle destinations.
/// </summary>
public static class SequenceSetup
{
    /// <summary>
    /// PostgreSQL is checked before Oracle; any other target gets an already completed success, so
    /// callers can await the result for every engine.
    /// </summary>
    public static Task<ResultTuple> EnsureSequence(WorkItemExecutor executor, ObjectReference reference, NameOptions options)
    {
        if (!reference.Engine.IsPostgresEngine())
        {
            if (!reference.Engine.IsOracleEngine())
            {
                return ResultTuple.SuccessTask;
            }
            else
            {
                return EnsureOracleSequenceAsync(executor, reference, options);
            }
        }
        else
        {
            return EnsurePostgresSequenceAsync(executor, reference, options);
        }
    }

    private static async Task<ResultTuple> EnsurePostgresSequenceAsync(WorkItemExecutor executor, ObjectReference reference, NameOptions options)
    {
        IDatabase destDb = executor.CurrentDatabase;
        string tableName = destDb.Expanded(reference.GetPrimaryName());
        string columnName = destDb.Expanded(reference.GetDescription());
        // The sequence name is derived from the table's primary name; its schema and short name
        // are escaped separately for the existence query, while the full name is expanded for the
        // drop, create and link statements.
        QualifiedName sequenceName = PostgresEngine.SequenceName(reference.GetPrimaryName());
        IEngine engine = destDb.Engine;
        string sequenceSchema = engine.Escape(sequenceName.Parent);
        string sequenceShortName = engine.Escape(sequenceName.Name);

        string maxQuery = ResourceStrings.GetString(-1948840428) + columnName + ResourceStrings.GetString(-1948840442) + tableName;
        // When GetAllowEmpty() is true the maximum is not queried, so maxValue stays null and the
        // start is 1; otherwise a maximum of 41 gives 42, and a database null also gives 1.
        object maxValue = options.GetAllowEmpty() ? null : await destDb.ExecuteScalarAsync(maxQuery, options.GetMaxLength());
        decimal nextValue = ObjectExtensions.IsDbNull(maxValue) ? decimal.One : (Convert.ToDecimal(maxValue) + decimal.One);

        string existsQuery = ResourceStrings.GetString(-1948840396) + sequenceSchema + ResourceStrings.GetString(-1948840102) + sequenceShortName + ResourceStrings.GetString(-1948841564);
        // The existence check uses a fixed timeout of 30 rather than options.GetMaxLength() and
        // runs even when statements are only logged; a null count compares false below, so no drop
        // is issued.
        int? count = ObjectExtensions.ToNullableInteger(await destDb.ExecuteScalarAsync(existsQuery, 30));

        string sql;
        if (count > 0)
        {
            sql = ResourceStrings.GetString(-1948841635) + destDb.Expanded(sequenceName);
            executor.LogRecordCount(sql, 0, 0);
            // The drop result is discarded, so a failed drop does not stop the create that
            // follows.
            if (!options.GetAllowEmpty())
            {
                await destDb.ExecuteSqlSafeAsync(sql, options.GetMaxLength());
            }
        }

        // The create result is also discarded; only the outcome of the final statement reaches the
        // caller.
        sql = ResourceStrings.GetString(-1948841706) + destDb.Expanded(sequenceName) + ResourceStrings.GetString(-1948841667) + nextValue;
        executor.LogRecordCount(sql, 0, 0);
        if (!options.GetAllowEmpty())
        {
            await destDb.ExecuteSqlSafeAsync(sql, options.GetMaxLength());
        }

        sql = ResourceStrings.GetString(-1948840084) + tableName + ResourceStrings.GetString(-1948840161) + columnName + ResourceStrings.GetString(-1948840188) + destDb.Expanded(sequenceName) + ResourceStrings.GetString(-1948841564);
        executor.LogRecordCount(sql, 0, 0);
        if (options.GetAllowEmpty())
        {
            return ResultTuple.Success;
        }

        return await destDb.ExecuteSqlSafeAsync(sql, options.GetMaxLength());
    }

    private static async Task<ResultTuple> EnsureOracleSequenceAsync(WorkItemExecutor executor, ObjectReference reference, NameOptions options)
    {
        IDatabase destDb = executor.CurrentDatabase;
        string columnName = destDb.Expanded(reference.GetDescription());
        string tableName = destDb.Expanded(reference.GetPrimaryName());

        string maxQuery = ResourceStrings.GetString(-1948841959) + columnName + ResourceStrings.GetString(-1948841977) + tableName;
        // Unlike the PostgreSQL path, the maximum is queried even when GetAllowEmpty() is true; a
        // maximum of 41 gives a start of 42.
        object maxValue = await destDb.ExecuteScalarAsync(maxQuery, options.GetMaxLength());
        long nextValue = ObjectExtensions.IsDbNull(maxValue) ? 1L : (Convert.ToInt64(maxValue) + 1L);

        // This cast relies on EnsureSequence routing here only when IsOracleEngine() is true; the
        // engine then supplies both the sequence and trigger names from the table's primary name.
        OracleEngine engine = (OracleEngine)destDb.Engine;
        QualifiedName sequenceName = engine.SequenceName(reference.GetPrimaryName());
        QualifiedName triggerName = engine.SequenceTriggerName(reference.GetPrimaryName());
        string expandedSequence = destDb.Expanded(sequenceName);
        string sequenceOwner = engine.Escape(sequenceName.Parent);
        string sequenceShortName = engine.Escape(sequenceName.Name);

        string existsQuery = ResourceStrings.GetString(-1948841936) + sequenceOwner + ResourceStrings.GetString(-1948841578) + sequenceShortName + ResourceStrings.GetString(-1948841564);
        int? count = ObjectExtensions.ToNullableInteger(await destDb.ExecuteScalarAsync(existsQuery, 30));

        ResultTuple r;
        if (count > 0)
        {
            string dropSql = ResourceStrings.GetString(-1948841635) + expandedSequence;
            executor.LogRecordCount(dropSql, 0, 0);
            // When only logging, the drop counts as succeeded; a real failure returns early with
            // the sequence name and error message, so no create or trigger statement is attempted.
            r = options.GetAllowEmpty() ? ResultTuple.Success : await destDb.ExecuteSqlSafeAsync(dropSql, options.GetMaxLength());
            if (r.Failed)
            {
                return ResultTuple.Failure(ResourceStrings.GetString(-1948841654) + sequenceName + ResourceStrings.GetString(-1948801025) + r.ErrorMessage + ResourceStrings.GetString(-1948809089), ResourceStrings.GetString(-1948841619));
            }
        }

        string createSql = ResourceStrings.GetString(-1948841706) + expandedSequence + ResourceStrings.GetString(-1948841667) + nextValue + ResourceStrings.GetString(-1948841688);
        executor.LogRecordCount(createSql, 0, 0);
        // Same pattern as the drop: a failed create ends the method before the trigger statement
        // is built.
        r = options.GetAllowEmpty() ? ResultTuple.Success : await destDb.ExecuteSqlSafeAsync(createSql, options.GetMaxLength());
        if (r.Failed)
        {
            return ResultTuple.Failure(ResourceStrings.GetString(-1948841694) + sequenceName + ResourceStrings.GetString(-1948801025) + r.ErrorMessage + ResourceStrings.GetString(-1948809089), ResourceStrings.GetString(-1948841619));
        }

        // The trigger statement combines the trigger name, table, column, sequence and the column
        // again; its execution result becomes the method's result.
        string triggerSql = ResourceStrings.GetString(-1948840249) + destDb.Expanded(triggerName) + ResourceStrings.GetString(-1948840224) + tableName + ResourceStrings.GetString(-1948840311) + columnName + ResourceStrings.GetString(-1948840278) + expandedSequence + ResourceStrings.GetString(-1948840373) + columnName + ResourceStrings.GetString(-1948840339);
        executor.LogRecordCount(triggerSql, 0, 0);
        if (options.GetAllowEmpty())
        {
            return ResultTuple.Success;
        }

        return await destDb.ExecuteSqlSafeAsync(triggerSql, options.GetMaxLength());
    }
}
