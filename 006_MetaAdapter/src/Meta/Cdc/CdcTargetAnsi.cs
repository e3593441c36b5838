/*
 * Turns captured row changes into SQL text for a target database and runs it in batches, each in
 * its own transaction. ProcessEvents passes each change to BuildStatement, which finds the table's
 * target info and calls the insert, update, delete or truncate builder. Every builder appends to
 * one shared StringBuilder. When ShouldRunScript allows, RunScript executes the buffer and commits
 * or rolls back, and the buffer is then cleared for the next batch.
 */
using Meta.Cdc.Event;
using Meta.Interfaces;
using System.Collections.Frozen;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.Json;
using Util;
using Util.Extensions;

namespace Meta.Cdc;

public class CdcTargetAnsi : ICdcTarget
{
    private IDatabase db;
    /// <summary>
    /// Target table info, keyed by table name; changes for tables missing here produce no SQL.
    /// </summary>
    private readonly FrozenDictionary<ObjectName, CdcTargetTableInfo> _tables;

    public CdcTargetAnsi(IDatabase db, CdcTargetTableInfo[] targetTableInfos)
    {
        this.db = db;
        _tables = targetTableInfos.ToFrozenDictionary(a => (ObjectName)a.TableName, a => a);
    }

    /// <summary>
    /// A batch runs once the script passes 64000 characters or holds more than 100 statements; for
    /// example, the 101st small change gives a count of 101 and triggers a run.
    /// </summary>
    protected virtual bool ShouldRunScript(int statementCount, long scriptLength) => scriptLength > 0 && ( scriptLength > 64000 || statementCount > 100);

    protected virtual void ScriptFinalize(StringBuilder script) { }

    protected virtual async Task<Result> RunScript(StringBuilder script)
    {
        ScriptFinalize(script);

        var res = (Result)await db.ExecuteSqlSafeAsync(script.ToString());
        // Success commits, and the commit result is returned. Failure rolls back and returns the
        // execution failure, so the transaction the caller opened is closed either way.
        if (res)
            res = db.TransactionFinish();
        else
            db.TransactionRollback();
        return res;
    }

    protected virtual string statementDelimiter => db.Engine.StatementDelimiter;


    protected virtual void BuildStatement(StringBuilder script, CdcChangedEvent change, bool isStartResume)
    {
        // A change for a table without target info is skipped silently, and the script stays
        // unchanged.
        if (_tables.TryGetValue(change.Table, out var tableInfo))
        {
           
            switch (change.ChangeType)
            {
                case CdcChangeType.Insert:
                    BuildInsert(script, tableInfo, change.InsertedRow, isStartResume);
                    break;
                case CdcChangeType.Update:
                    BuildUpdate(script, tableInfo, change.UpdatedRow);
                    break;
                case CdcChangeType.Delete:
                    BuildDelete(script, tableInfo, change.DeletedRow);
                    break;
                case CdcChangeType.Truncate:
                    BuildTruncate(script, tableInfo);
                    break;
                default:
                    throw new SwitchExpressionException(change.ChangeType);
            }
        }
    }

    /// <summary>
    /// Pairs each captured column with its target column info and drops columns the target table
    /// lacks.
    /// </summary>
    static IEnumerable<(ColumnData Data, CdcTargetColumnInfo? ColInfo)> cdcDataMapping(CdcTargetTableInfo a, IReadOnlyCollection<ColumnData> b) 
        => b.Select(d => (Data: d, ColInfo: GetColumnLookup(a, d.ColumnName))).Where(a => a.ColInfo != null);

    protected virtual StringBuilder BuildInsert(StringBuilder script, CdcTargetTableInfo table, IReadOnlyCollection<ColumnData>? data, bool isStartResume)
    {
        if (data == null || data.Count == 0)
            return null;

        // Materialized once, so the column list and the value list are enumerated in the same
        // order.
        var newRowData = cdcDataMapping(table, data).ToArray();

        if (table.SqlBeforeLoad.HasContent())
            script.AppendLine(table.SqlBeforeLoad);

        //specify columns to insert
        script.Append($"INSERT INTO {table.TargetNameExp} (")
            .AppendJoin(',', newRowData.Select(a => a.ColInfo!.NameExp))
            .Append($") ");

        // For a start or resume on a keyed table, the values follow a SELECT whose NOT EXISTS
        // condition is built below from the key columns. Otherwise they form a plain VALUES list.
        var identityColumnInsertClause = isStartResume && table.HasKey ? $"SELECT " : $"VALUES(";
        script.Append(identityColumnInsertClause);

        IEnumerable<string> values = newRowData.Select(a => sqlValue(a.ColInfo!, a.Data.Value));

        //Database prefixes text values with N, which explodes for params as they are limited to 2000 chars
        if (db.Engine.Type.IsOracleEngine())
            values = values.Select(a => a.Replace("'", "_^APOS^_").Replace("N_^APOS^_", "'"));

        script.AppendJoin(',',values);
         
        if (isStartResume && table.HasKey)
        {
            // Each key column is compared with = and its formatted value, or with IS NULL when the
            // captured value is null.
            var whereKeyData = newRowData.Where(a => a.ColInfo!.InKey).Select(sqlForWhereClause);
            script.Append($" WHERE NOT EXISTS (SELECT 1 FROM ");
            script.Append(table.TargetNameExp);
            script.Append(" WHERE ");
            script.AppendJoin(" AND ", whereKeyData);
        }

        script.AppendLine($"){statementDelimiter}");

        if (table.SqlAfterLoad.HasContent())
            script.AppendLine(table.SqlAfterLoad);

        return script;
    }

    static object? toNetType(JsonElement j) => j.ValueKind switch
    {
        JsonValueKind.String => j.GetString(),
        JsonValueKind.Number => j.GetDouble(),
        JsonValueKind.True => true,
        JsonValueKind.False => false,
        JsonValueKind.Null => null,
        _ => j.GetString(),
    };


    protected virtual StringBuilder BuildUpdate(StringBuilder script, CdcTargetTableInfo table, IReadOnlyCollection<ColumnDataChange>? data)
    {
        if (data == null || data.Count == 0)
            return null;

        // This query is lazy and is evaluated again by the count check and by both clause builds
        // below. Columns unknown to the target are dropped.
        var newValuesMapped = data.Select(a => (a, GetColumnLookup(table, a.ColumnName)))
            .Where(a => a.Item2 != null);

        if (newValuesMapped.Count() == 0)
            return null;

        // The predicate keeps columns that are not incrementing and are either outside the key or
        // have a new value unequal to the old one. table.HasKey is passed with it.
        var setData = newValuesMapped
            .WhereOrFalse(a => !a.Item2!.IsIncrementing && (!a.Item2!.InKey || a.Item1.NewValue != a.Item1.OldValue), table.HasKey)

            .Select(a =>
            {
                var val = $"={sqlValue(a.Item2!, a.Item1!.NewValue)}";
                return $"{a.Item2!.NameExp}{val}";
            });


        script.Append($"UPDATE {table.TargetNameExp} SET ").AppendJoin(',', setData);


        // The WHERE clause uses key columns with a non-null old value and matches the row as it
        // was before the change.
        var whereData = newValuesMapped.WhereOrFalse(a => a.Item2!.InKey, table.HasKey)
            .Where(a => a.Item1.OldValue != null)
            .Select(a =>
            {
                var val = a.Item1.OldValue != null ? "=" + sqlValue(a.Item2!, a.Item1!.OldValue) : " IS NULL";
                return $"{a.Item2!.NameExp}{val}";
            });
        script.Append(" WHERE ")
              .AppendJoin(" AND ", whereData);

        script.AppendLine(statementDelimiter);

        return script;
    }

    protected virtual StringBuilder BuildDelete(StringBuilder script, CdcTargetTableInfo table, IReadOnlyCollection<ColumnData>? data)
    {

        if (data == null || data.Count == 0)
            return null;

        // Key columns of the deleted row form the WHERE clause, each as = value or IS NULL.
        var whereData = cdcDataMapping(table, data)
            .WhereOrFalse(a => a.ColInfo!.InKey, table.HasKey)
            .Select(sqlForWhereClause);

        script.Append($"DELETE FROM {table.TargetNameExp} WHERE ")
              .AppendJoin(" AND ", whereData);


        script.AppendLine(statementDelimiter);

        return script;
    }

    protected virtual StringBuilder BuildTruncate(StringBuilder script, CdcTargetTableInfo table)
    {
        script.Append($"TRUNCATE TABLE {table.TargetNameExp}")
              .AppendLine(statementDelimiter);

        return script;
    }

    /// <summary>
    /// Returns null when the target table has no column with this name, and callers then drop that
    /// column.
    /// </summary>
    protected static CdcTargetColumnInfo? GetColumnLookup(CdcTargetTableInfo table, string columnName)
        => table.Columns.TryGetValue(columnName, out var val) ? val : null;

    /// <summary>
    /// JSON elements are first turned into strings, doubles, booleans or null, so the database
    /// formatter gets plain values together with the column type and nullability.
    /// </summary>
    string sqlValue(CdcTargetColumnInfo col, object? val)
        => val is JsonElement element ? db.SqlValue(col.DataType, col.NotNull, toNetType(element)) : db.SqlValue(col.DataType, col.NotNull, val);

    string sqlForWhereClause((ColumnData Data, CdcTargetColumnInfo? ColInfo) a)
    {

        var val = a.Data.Value != null ? "=" + sqlValue(a.ColInfo!, a.Data.Value) : " IS NULL";
        return $"{a.ColInfo!.NameExp}{val}";
    }

    public static ICdcTarget GetNew(IDatabase db, Meta.Cdc.CdcTargetTableInfo[] tableInfo)
        => new CdcTargetAnsi(db, tableInfo);

    public virtual async Task<Result> ProcessEvents(Meta.Cdc.Event.CdcChangedEvent[] changes, bool isStartResume)
    {
        //we'll return the last results if we didn't throw
        var result = Result.Successful;

        // An empty batch returns success without connecting or opening a transaction.
        if (changes.Length == 0)
            return result;
        try
        {
            await db.ConnectAsync();
            db.TransactionBegin();

            var count = 0;
            //reuse same buffer across statements
            var script = new StringBuilder(1024);

            foreach (var change in changes)
            {
                BuildStatement(script, change, isStartResume);

                if (ShouldRunScript(++count, script.Length))
                {
                    result = await RunScript(script);
                    count = 0;
                    script.Clear(); //reuse same buffer
                    // RunScript has already committed or rolled back, so a new transaction is
                    // opened for the next batch. After a failure the loop stops, and the remaining
                    // changes are not applied.
                    if (result)
                        db.TransactionBegin();
                    else
                        break;
                }
            }

            // Statements left below the batch threshold run as a final batch. After a failed batch
            // the buffer was cleared, so this step is skipped.
            if (script.Length > 0)
                result = await RunScript(script);
            else if (result)
                result = db.TransactionFinish();

            return result;
        }
        catch (Exception ex)
        {
            // Any exception from connecting, building or executing becomes a failure result that
            // carries the exception report and is not rethrown.
            db.TransactionRollback();
            return Result.Failure("Failed while executing copy script:" + Environment.NewLine + ex.ToReport(), nameof(CdcTargetAnsi) + "-" + nameof(ProcessEvents));
        }
    }
}
