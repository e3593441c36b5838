/*
 * Reads one value from a target table column and formats it as a SQL literal for both the target
 * and the source column types. It then hands the source table and the two assignments to the
 * ChangeWriter.
 */
using System;
using System.Threading.Tasks;
using Meta;
using Util;
using Util.Extensions;

internal sealed class DateRangeSyncer
{
    public DateRangeSyncer()
    {
    }

    public static async Task<ResultTuple> SyncDateRangeAsync(
        WorkItemExecutor executor,
        ColumnMapping mapping,
        NameOptions options,
        ChangeWriter writer)
    {
        var db = executor.CurrentDatabase;
        var targetTable = db.Expanded((QualifiedName)mapping.TargetTable);
        var targetColumn = db.Expanded(mapping.TargetColumn);
        // Without an alias this is null and adds nothing to the interpolated query.
        var alias = mapping.Alias.HasContent() ? ResourceStrings.GetString(-1948792741) + mapping.Alias : null;

        var query = $"{ResourceStrings.GetString(-1948840428)}{targetColumn}{ResourceStrings.GetString(-1948840442)}{targetTable}{alias}{db.Engine.StatementDelimiter}";

        DateTime? maxValue = null;

        using (var reader = await db.GetReaderAsync(query, options.GetMaxLength(), null, default))
        {
            // Only the first column of the first row is read; an empty result leaves maxValue
            // null, which is still formatted and written.
            if (reader.Read())
                maxValue = reader[0].ToNullableDateTime();
        }

        var targetValue = db.Engine.SqlValue(new SimpleDataType(new ColumnDataType(db.Engine.Type, mapping.TargetType), default(ColumnType)), false, maxValue);
        var targetAssignment = targetColumn + ResourceStrings.GetString(-1948798415) + targetValue;

        var sourceDb = executor.GetDatabaseFor((QualifiedName)mapping.SourceTable);
        // The source side also expands mapping.TargetColumn, so both assignments name the same
        // column, each quoted for its own database.
        var sourceColumn = sourceDb.Expanded(mapping.TargetColumn);
        var sourceValue = sourceDb.Engine.SqlValue(new SimpleDataType(new ColumnDataType(sourceDb.Engine.Type, mapping.SourceType), default(ColumnType)), false, maxValue);
        var sourceAssignment = sourceColumn + ResourceStrings.GetString(-1948798415) + sourceValue;

        await writer.WriteTableReferenceAsync(new TableReference3(mapping.SourceTable, sourceAssignment, targetAssignment)).ConfigureAwait(false);

        return ResultTuple.Success;
    }
}
