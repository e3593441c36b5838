/*
 * Splits one table read into several WHERE filters so rows can be read in parallel.
 * GetPartitionFilters first caps the slice count by data size. It then resolves the source or
 * target table and the split column through FindTableFor, and picks PartitionNumeric,
 * PartitionDateTime or PartitionText by the column's type. The numeric and date paths ask
 * GetBounds for the column's two extremes when no boundaries are passed, then divide that span
 * into equal ranges. The text path emits one filter per character of a resource string plus one
 * combined filter. Every failure, or a span too small to split, yields emptyResult, and failures
 * go to the optional report callback.
 */
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Model;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using Util.Extensions;

/// <summary>
///     テーブルの読み取りを、列の値の範囲ごとに複数のWHERE条件へ分割します。
/// </summary>
public sealed class PartitionedWhereBuilder(IDatabase database, ReplicationTable options, string where, long? total, int partitionMegabytes, int timeout, Action<int?, string>? error = null)
{
    private readonly IDatabase db = database;
    private readonly ReplicationTable replication = options;
    private readonly string whereClause = where;
    /// <summary>
    /// Total data size in bytes, since LimitPartitionCount divides it by 1024 twice before
    /// comparing it with megabytes.
    /// </summary>
    private readonly long? totalSize = total;
    private readonly int megabytesPerPartition = partitionMegabytes;
    private readonly int commandTimeout = timeout;
    /// <summary>
    /// Called with the value of replication.GetId() and a message; when null, failures still fall
    /// back to emptyResult but are not reported.
    /// </summary>
    private readonly Action<int?, string>? report = error;
    /// <summary>
    /// Holds the caller's WHERE clause as the only filter. This same array instance is returned on
    /// every fallback, so callers must not modify its contents.
    /// </summary>
    public readonly string[] emptyResult = [where];

    /// <summary>
    /// Returns several filters only for a relational database whose capped slice count exceeds one;
    /// a null column means the replication's configured slice column.
    /// </summary>
    public string[] GetPartitionFilters(bool isSource, string column)
    {
        string[] whereConditions = emptyResult;
        // Example: 8 configured slices with 300 MB of data at 100 MB per partition gives min(8, 3)
        // = 3.
        int count = LimitPartitionCount(replication.GetSliceCount());

        if (count > 1 && db.IsRelational)
        {
            // FindTableFor may fill a null column from the settings; the null check still covers
            // the case where that also yields null.
            if (FindTableFor(isSource, ref column) is { } table && column is not null)
            {
                // The source side looks the column up by its own name. The target side first maps
                // it through FindColumnMapping, then falls back to the target column of the mapping with that target name.
                var tableColumn = isSource
                    ? table.FindColumn(column)
                    : table.FindColumn(replication.FindColumnMapping(column)?.GetDataType()) ?? replication.FindColumnByTargetName(column)?.TargetColumn2;
                // A column missing from the metadata is treated as an ANSI string column, so it
                // takes the text path.
                if (tableColumn is null)
                {
                    tableColumn = MetaAdapter.Creator.NewColumn(db.Engine, column);
                    tableColumn.DataType = new ColumnDataType(db.Engine.Type, new SimpleDataType(ColumnType.VARCHAR));
                }
                ColumnType firstColumnType = tableColumn.DataType.ColumnType;

                // Types that are neither number, date/time nor text leave emptyResult in place.
                if (firstColumnType.IsNumber())
                    whereConditions = PartitionNumeric(table.Name, tableColumn, count, null, null);
                else if (firstColumnType.IsDateTime())
                    whereConditions = PartitionDateTime(table.Name, tableColumn, count, null, null);
                else if (firstColumnType.IsText())
                    whereConditions = PartitionText(table.Name, tableColumn.Name);
            }
            else
            {
                // Reached when the table is not found or no column could be determined; the
                // message names the source or target table depending on isSource.
                report?.Invoke(replication.GetRunId(), $"{ResourceStrings.GetString(-1948842398)}{(isSource ? ResourceStrings.GetString(-1948805062) : ResourceStrings.GetString(-1948841013))}{ResourceStrings.GetString(-1948842495)}{(isSource ? replication.GetSourceName() : replication.GetTargetName())}{ResourceStrings.GetString(-1948805368)}");
            }
        }
        return whereConditions;
    }

    /// <summary>
    ///     ソースまたはターゲットのテーブルを取得します。
    ///     列が指定されていない場合は、レプリケーション設定の分割列を使用します。
    /// </summary>
    public Table? FindTableFor(bool isSource, ref string column)
    {
        Table? table = isSource
            ? db.FindTable(replication.GetSourceName())
            : db.FindTable(replication.GetTargetName());

        // Assigns only when column is null, and does so even if the table lookup returned null.
        column ??= replication.GetSliceColumnOrDefault(table);

        return table;
    }

    /// <summary>
    ///     データ全体のサイズとパーティションあたりのサイズ（MB）から、パーティション数の上限を計算します。
    /// </summary>
    private int LimitPartitionCount(int count)
    {
        // The cap applies only with a positive partition size and a known positive total;
        // otherwise the configured count stands.
        if (megabytesPerPartition > 0 && totalSize is > 0)
        {
            // Integer division truncates: 250 MB at 100 MB gives 2, and less than one partition's
            // worth gives 0, which stops GetPartitionFilters from splitting.
            long size = totalSize.Value / 1024 / 1024 / megabytesPerPartition;
            count = (int)Math.Min(count, size);
        }
        return count;
    }

    /// <summary>
    ///     数値列の最小値と最大値の範囲を等分し、各範囲のWHERE条件を生成します。
    /// </summary>
    public string[] PartitionNumeric(QualifiedName table, TableColumn columnDefinition, int count, object? lowerBoundary, object? upperBoundary)
    {
        try
        {
            // Bounds are queried only when either passed boundary is missing.
            if (lowerBoundary.IsDbNull() || upperBoundary.IsDbNull())
            {
                (lowerBoundary, upperBoundary) = GetBounds(table, columnDefinition.Name);
            }
            // The bounds can still be missing, for example when the table has no rows; nothing is
            // split then.
            if (lowerBoundary.IsDbNull() || upperBoundary.IsDbNull())
                return emptyResult;

            decimal min = lowerBoundary.ToDecimal();
            // Counts integer values inclusively: 1 to 100 gives a range of 100.
            decimal range = upperBoundary.ToDecimal() - min + 1;
            // Never more partitions than whole values in the range, so a range of 1..1 drops count
            // to 1 and returns unsplit.
            count = (int)Math.Min(count, Math.Floor(range));
            if (count < 2) return emptyResult;
            // Trace with 1..100 and count 4: append is 25 and the first bound is 25. The middle
            // filters cover 26–50 and 51–75, and the last filter uses 75.
            decimal append = range / count;
            decimal max = min + append - 1;
            // Rounding away from zero keeps the bounds whole for fractional steps. For 0..9 and
            // count 4, the range is 10 and append is 2.5, so the first bound is 1.5 rounded to 2
            // and the step becomes 3.
            max = max < 0 ? Math.Floor(max) : Math.Ceiling(max);
            append = append < 0 ? Math.Floor(append) : Math.Ceiling(append);

            string expanded = db.Expanded(columnDefinition.Name);
            // Only nullable columns get this extra condition, and only the first filter carries
            // it.
            string? prefix = columnDefinition.NotNull ? null : expanded + ResourceStrings.GetString(-1948842448);
            List<string> filters = [Database.CombineWhere(whereClause, $"{prefix}{expanded}{ResourceStrings.GetString(-1948842461)}{max}")];
            // Runs count − 2 times, each filter spanning values above max through max + append.
            for (int iter = 1; iter < count - 1; iter++)
            {
                filters.Add(Database.CombineWhere(whereClause, $"{expanded}{ResourceStrings.GetString(-1948843326)}{max}{ResourceStrings.GetString(-1948792759)}{expanded}{ResourceStrings.GetString(-1948842461)}{max + append}"));
                max += append;
            }
            if (count > 1)
            {
                filters.Add(Database.CombineWhere(whereClause, $"{expanded}{ResourceStrings.GetString(-1948843326)}{max}"));
            }
            return filters.ToArray();
        }
        catch (Exception ex)
        {
            // Any failure, including value conversion, is reported and turned into the unsplit
            // result.
            return ReportFallback(ex, table, columnDefinition.Name);
        }
    }

    /// <summary>
    ///     日時列の最小値と最大値の期間を等分し、各期間のWHERE条件を生成します。
    /// </summary>
    public string[] PartitionDateTime(QualifiedName table, TableColumn columnDefinition, int count, object? lowerBoundary, object? upperBoundary)
    {
        List<string> filters = new(count);
        try
        {
            if (lowerBoundary.IsDbNull() || upperBoundary.IsDbNull())
            {
                (lowerBoundary, upperBoundary) = GetBounds(table, columnDefinition.Name);
            }
            if (lowerBoundary.IsDbNull() || upperBoundary.IsDbNull())
                return emptyResult;
            DateTime min = lowerBoundary.ToDateTime();
            DateTime max = upperBoundary.ToDateTime();

            string expanded = db.Expanded(columnDefinition.Name);
            // The span is divided into equal parts without rounding. A four-hour span with count 4
            // gives hourly bounds: first up to min + 1h, then two middle filters, and the last
            // filter from min + 3h.
            TimeSpan range = max - min;
            TimeSpan append = range / count;
            // A single distinct value has no span to divide. Unlike the numeric path, count is not
            // reduced by the size of the range.
            if (range != TimeSpan.Zero)
            {
                DateTime middle = min + append;
                // As in the numeric path, only nullable columns add this condition to the first
                // filter.
                string? prefix = columnDefinition.NotNull ? null : expanded + ResourceStrings.GetString(-1948842448);
                filters.Add(Database.CombineWhere(whereClause, prefix + expanded + ResourceStrings.GetString(-1948842461) + FormatDate(middle, columnDefinition)));
                for (int iter = 0; iter < count - 2; iter++)
                {
                    filters.Add(Database.CombineWhere(whereClause, $"{expanded}{ResourceStrings.GetString(-1948843326)}{FormatDate(middle, columnDefinition)}{ResourceStrings.GetString(-1948792759)}{expanded}{ResourceStrings.GetString(-1948842461)}{FormatDate(middle + append, columnDefinition)}"));
                    middle += append;
                }
                filters.Add(Database.CombineWhere(whereClause, expanded + ResourceStrings.GetString(-1948843326) + FormatDate(middle, columnDefinition)));
            }
            else
                return emptyResult;
        }
        catch (Exception ex)
        {
            return ReportFallback(ex, table, columnDefinition.Name);
        }
        return filters.ToArray();
    }

    /// <summary>
    ///     テキスト列を先頭文字ごとのWHERE条件に分割します。
    /// </summary>
    public string[] PartitionText(QualifiedName table, string column)
    {
        List<string> groups = new(64);
        try
        {
            string expanded = db.Expanded(column);

            // Both calls use the same character set, giving one filter per character followed by
            // one combined filter, so the result has one more entry than the string has
            // characters.
            AddPrefixFilters(ResourceStrings.GetString(-1948842042), ref groups, expanded);
            AddCombinedFilter(ResourceStrings.GetString(-1948842042), ref groups, expanded);
        }
        catch (Exception ex)
        {
            return ReportFallback(ex, table, column);
        }
        return [.. groups];
    }

    /// <summary>
    ///     対象テーブルの列の最小値と最大値を取得します。
    /// </summary>
    private (object? Lower, object? Upper) GetBounds(QualifiedName table, string column)
    {
        // These stay null when the query fails or returns no row.
        object? min = null;
        object? max = null;

        try
        {
            string expanded = db.Expanded(table);
            string escapedColumn = db.Expanded(column);
            // The caller's WHERE clause, when present, limits the bounds to the rows the filters
            // will cover.
            string? condition = whereClause.HasContent() ? ResourceStrings.GetString(-1948792741) + whereClause : null;

            string statisticCommand =
                $"{ResourceStrings.GetString(-1948842087)}{escapedColumn}{ResourceStrings.GetString(-1948842101)}{escapedColumn}{ResourceStrings.GetString(-1948840442)}{expanded}{condition}";

            using IDataReader reader = db.GetReader(statisticCommand, commandTimeout);
            // The first two result columns are read as lower and upper bound.
            if (reader.Read())
            {
                min = reader[0];
                max = reader[1];
            }
        }
        catch (Exception ex)
        {
            // Errors are reported rather than thrown, so callers see missing bounds and return
            // unsplit.
            report?.Invoke(replication.GetRunId(), $"{ResourceStrings.GetString(-1948842055)}{column}{ResourceStrings.GetString(-1948795075)}{table}{ResourceStrings.GetString(-1948843824)}{ex.Message}{ResourceStrings.GetString(-1948809089)}");
        }

        return (min, max);
    }

    /// <summary>
    ///     例外を報告し、分割しない既定の条件を返します。
    /// </summary>
    private string[] ReportFallback(Exception ex, QualifiedName table, string column)
    {
        report?.Invoke(replication.GetRunId(), $"{ResourceStrings.GetString(-1948842118)}{column}{ResourceStrings.GetString(-1948795075)}{table}{ResourceStrings.GetString(-1948843824)}{ex.Message}{ResourceStrings.GetString(-1948809089)}");
        return emptyResult;
    }

    /// <summary>
    ///     日時を列の型に応じたSQLの値として整形します。
    /// </summary>
    private string FormatDate(DateTime date, TableColumn column)
    {
        // db.SqlValue receives the column so the literal can follow its type and the engine.
        return db.SqlValue(column, date);
    }

    private void AddPrefixFilters(string text, ref List<string> groups, string column)
    {
        foreach (char item in text)
        {
            // Each per-character condition is combined with the caller's WHERE clause separately.
            groups.Add(Database.CombineWhere(whereClause, $"{column}{ResourceStrings.GetString(-1948842226)}{item}{ResourceStrings.GetString(-1948842180)}"));
        }
    }

    private void AddCombinedFilter(string text, ref List<string> groups, string column)
    {
        StringBuilder builder = new(1024);

        // Only this first line goes through CombineWhere. The per-character lines and the closing
        // text after it are appended as they are, one line each.
        builder.AppendLine(Database.CombineWhere(whereClause, ResourceStrings.GetString(-1948807403) + column + ResourceStrings.GetString(-1948842187)));

        foreach (char item in text)
        {
            builder.AppendLine($"{ResourceStrings.GetString(-1948842788)}{column}{ResourceStrings.GetString(-1948842793)}{item}{ResourceStrings.GetString(-1948842180)}");
        }
        builder.Append(ResourceStrings.GetString(-1948842815));

        groups.Add(builder.ToString());
    }
}
