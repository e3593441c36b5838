/*
 * Queries the target database for a single date from the mapped column. It then turns that value
 * into two comparison conditions, one rendered for the target engine and one for the source, and
 * passes both to the change writer as a filter on the source table. The target is the executor's
 * current database; the source is looked up by the mapping's source table.
 */
using System.Data;
using Meta;
using Meta.Interfaces;
using Util;
using Util.Extensions;

internal sealed class DateRangeSynchronizer
{
    public static async Task<ResultTuple> LoadDateRange(WorkItemExecutor executor, ColumnMapping mapping, NameOptions options, ChangeWriter writer)
    {
        IDatabase targetDatabase = executor.CurrentDatabase;
        string targetTable = targetDatabase.Expanded((QualifiedName)mapping.TargetTable);
        string targetColumn = targetDatabase.Expanded(mapping.TargetColumn);
        // The alias is appended only when the mapping has one, with a resource fragment placed
        // before it.
        string? alias = mapping.Alias.HasContent() ? ResourceStrings.GetString(-1948792741) + mapping.Alias : null;
        string query = $"{ResourceStrings.GetString(-1948840428)}{targetColumn}{ResourceStrings.GetString(-1948840442)}{targetTable}{alias}{targetDatabase.Engine.StatementDelimiter}";

        DateTime? latestValue = null;
        using (IDataReader reader = await targetDatabase.GetReaderAsync(query, options.GetMaxLength(), null, default))
        {
            // Only the first column of the first row is used; an empty result leaves the value
            // null.
            if (reader.Read())
            {
                latestValue = reader[0].ToNullableDateTime();
            }
        }

        // Each engine renders the same value as a literal using that side's column type, so the
        // two conditions can differ in literal syntax.
        string targetValue = targetDatabase.Engine.SqlValue(new SimpleDataType(new ColumnDataType(targetDatabase.Engine.Type, mapping.TargetType), default(ColumnType)), false, latestValue);
        string targetCondition = targetColumn + ResourceStrings.GetString(-1948798415) + targetValue;

        IDatabase sourceDatabase = executor.GetDatabaseFor((QualifiedName)mapping.SourceTable);
        string sourceColumn = sourceDatabase.Expanded(mapping.TargetColumn);
        string sourceValue = sourceDatabase.Engine.SqlValue(new SimpleDataType(new ColumnDataType(sourceDatabase.Engine.Type, mapping.SourceType), default(ColumnType)), false, latestValue);
        string sourceCondition = sourceColumn + ResourceStrings.GetString(-1948798415) + sourceValue;

        await writer.WriteTableReferenceAsync(new TableReference3(mapping.SourceTable, sourceCondition, targetCondition)).ConfigureAwait(false);

        return ResultTuple.Success;
    }
}
