/*
 * Produces an array of WHERE clauses that divide a table's rows on one column, so the slices can
 * be loaded by separate threads. BuildFilters caps the configured slice count by table size,
 * resolves the table and split column, and then picks SplitNumeric, SplitDateTime or SplitText by
 * column type. The numeric and date splitters read the column's MIN and MAX through GetMinMax,
 * with the base filter applied, and cut that range into equal steps. Each slice is combined with
 * the base filter. A failure is logged through the optional callback and yields emptyResult, so
 * callers always get at least one filter.
 */
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Model;
using System;
using System.Buffers;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Text;
using Util.Extensions;

/// <summary>
/// Generates multiple SQL filters to get an approximate uniform distribution of table values,
/// which can be distributed among several threads when loading a table.
/// </summary>
public sealed class RelationSplitter
{
    private IDatabase database;
    private TableReplicationConfig config;
    private string filter;
    private long? tableSize;
    private int mbPerSlice;
    private int commandTimeout;
    private Action<int?, string> log;
    /// <summary>
    /// One-element array holding the base filter, returned whenever the table is not split so the
    /// whole table is read as a single slice.
    /// </summary>
    public readonly string[] emptyResult;

    public RelationSplitter(IDatabase database, TableReplicationConfig config, string filter, long? tableSize, int mbPerSlice, int commandTimeout, Action<int?, string> log = null)
    {
        this.database = database;
        this.config = config;
        this.filter = filter;
        this.tableSize = tableSize;
        this.mbPerSlice = mbPerSlice;
        this.commandTimeout = commandTimeout;
        this.log = log;
        emptyResult = new string[1] { this.filter };
    }

    /// <summary>
    /// Returns emptyResult unless more than one slice is allowed and the database is relational. A
    /// missing table or split column is logged, not thrown.
    /// </summary>
    public string[] BuildFilters(bool isSource, string columnName)
    {
        string[] result = emptyResult;
        int count = LimitSliceCount(config.GetSliceCount());
        if (count > 1 && database.IsRelational)
        {
            Table table = FindTable(isSource, ref columnName);
            if (table != null && columnName != null)
            {
                // On the target side the name is mapped through the configuration to its target
                // column, falling back to the pcc of a column configured with that target name. On
                // the source side the name is looked up directly.
                TableColumn column = (!isSource) ? table.FindColumn(config.FindColumnByName(columnName)?.TargetName) ?? config.FindColumnByTargetName(columnName)?.TargetColumn : table.FindColumn(columnName);
                if (column == null)
                {
                    // With no matching column, an Int column of that name is created so the
                    // numeric split is used.
                    column = MetaAdapter.Creator.NewColumn(database.Engine, columnName);
                    column.DataType = new ColumnDataType(database.Engine.Type, new SimpleDataType(ColumnType.I4));
                }
                ColumnType type = column.DataType.ColumnType;
                if (type.IsNumber())
                    result = SplitNumeric(table.Name, column, count, null, null);
                else if (type.IsDateTime())
                    result = SplitDateTime(table.Name, column, count, null, null);
                else if (type.IsText())
                    result = SplitText(table.Name, column.Name);
            }
            else
                log?.Invoke(config.GetRetryCount(), $"Cannot estimate {(isSource ? "source" : "target")} ranges of identity {(isSource ? config.Name : config.TargetName)} in procedure");
        }
        return result;
    }

    /// <summary>
    /// Finds the table by source or target name. When no column was given, columnName is filled
    /// from the configured slice column for that table, which is why it is passed by ref.
    /// </summary>
    public Table FindTable(bool isSource, ref string columnName)
    {
        Table table = (isSource ? database.FindTable(config.Name) : database.FindTable(config.TargetName));
        if (columnName == null)
            columnName = config.ResolveSliceColumn(table);
        return table;
    }

    private int LimitSliceCount(int count)
    {
        if (mbPerSlice > 0 && tableSize > 0)
        {
            // Bytes are converted to whole megabytes and divided by the slice size, for example
            // 1073741824 bytes is 1024 MB, and with 256 MB per slice the count is capped at 4. A
            // table smaller than one slice gives 0, so BuildFilters does not split it.
            long num = tableSize.Value / 1024 / 1024 / mbPerSlice;
            count = (int)Math.Min(count, num);
        }
        return count;
    }

    public string[] SplitNumeric(QualifiedName tableName, TableColumn column, int count, object min, object max)
    {
        decimal upper, step;
        List<string> filters = new List<string>();
        string name;
        try
        {
            // Bounds supplied by the caller are used as given. When either counts as a database
            // null, both are queried. They can still be null afterwards, for example from MIN and
            // MAX over no rows, and then the table stays unsplit.
            if (min.IsDbNull() || max.IsDbNull())
                (min, max) = GetMinMax(tableName, column.Name);
            if (min.IsDbNull() || max.IsDbNull())
                return emptyResult;
            decimal first = min.ToDecimal();
            decimal range = max.ToDecimal() - first + decimal.One;
            // Range counts whole values inclusively, and the count is capped so that no slice is
            // narrower than one value. For example, min 1 and max 3 give a range of 3, so a count
            // of 8 becomes 3.
            count = (int)Math.Min(count, Math.Floor(range));
            if (count < 2)
                return emptyResult;
            // Trace for min 1, max 100 and count 4: step 25, upper 25, so the filters are <=25,
            // BETWEEN 26 AND 50, BETWEEN 51 AND 75 and >75. Rounding away from zero keeps the
            // bounds whole, and each slice starts one above the previous upper.
            step = range / count;
            upper = first + step - 1m;
            upper = (upper < decimal.Zero) ? Math.Floor(upper) : Math.Ceiling(upper);
            step = (step < decimal.Zero) ? Math.Floor(step) : Math.Ceiling(step);
            name = database.Expanded(column.Name);
            // Nullable columns put NULL rows into the first slice, because no range comparison
            // matches them.
            string nullCondition = (!column.NotNull) ? name + " IS NULL OR " : null;
            string value = $"{nullCondition}{name}<={upper}";
            filters.Add(Database.CombineWhere(filter, value));
            for (int i = 1; i < count - 1; i++)
            {
                filters.Add(Database.CombineWhere(filter, $"{name} BETWEEN {upper + decimal.One} AND {upper + step}"));
                upper += step;
            }
            if (count > 1)
                filters.Add(Database.CombineWhere(filter, $"{name}>{upper}"));
        }
        catch (Exception ex)
        {
            return LogFailure(ex, tableName, column.Name);
        }
        return filters.ToArray();
    }

    public string[] SplitDateTime(QualifiedName tableName, TableColumn column, int count, object min, object max)
    {
        DateTime upper;
        string name;
        List<string> filters = new List<string>(count);
        try
        {
            if (min.IsDbNull() || max.IsDbNull())
                (min, max) = GetMinMax(tableName, column.Name);
            if (min.IsDbNull() || max.IsDbNull())
                return emptyResult;
            DateTime first = min.ToDateTime();
            DateTime last = max.ToDateTime();
            name = database.Expanded(column.Name);
            TimeSpan range = last - first;
            // Unlike the numeric split, the count is not capped here. For example, a 30-hour range
            // with count 3 gives a 10-hour step.
            TimeSpan step = range / (double)count;
            if (range != TimeSpan.Zero)
            {
                upper = first + step;
                string nullCondition = (!column.NotNull) ? name + " IS NULL OR " : null;
                filters.Add(Database.CombineWhere(filter, nullCondition + name + "<=" + FormatDate(upper)));
                // Runs count-2 times between the first and last filters, so count n yields n
                // filters when n is at least 2. In the 30-hour example that is one middle slice,
                // from first+10h to first+20h.
                for (int i = 0; i < count - 2; i++)
                {
                    filters.Add(Database.CombineWhere(filter, $"{name}>{FormatDate(upper)} AND {name}<={FormatDate(upper + step)}"));
                    upper += step;
                }
                filters.Add(Database.CombineWhere(filter, name + $">{FormatDate(upper)}"));
            }
            else
                return emptyResult;
        }
        catch (Exception ex)
        {
            return LogFailure(ex, tableName, column.Name);
        }
        return filters.ToArray();

        // Renders the date as a SQL literal for this column through the database, so boundaries
        // match the column's type.
        string FormatDate(DateTime value)
        {
            return database.SqlValue(column, value);
        }
    }

    public string[] SplitText(QualifiedName tableName, string columnName)
    {
        List<string> results = new List<string>(64);
        try
        {
            string expandedName = database.Expanded(columnName);
            // Adds one filter per letter, each taking values from the previous letter up to that
            // letter, then one entry for values from the last letter on and for NULLs.
            AddPrefixFilters("abcdefghijklmnopqrstuvwxyz");
            AddRemainderFilter("abcdefghijklmnopqrstuvwxyz");

            void AddPrefixFilters(string letters)
            {
                string lower = null;
                foreach (char letter in letters)
                {
                    string range = (lower == null) ? $"{expandedName}<'{letter}'" : $"{expandedName}>='{lower}' AND {expandedName}<'{letter}'";
                    string condition = Database.CombineWhere(filter, range);
                    results.Add(condition);
                    lower = letter.ToString();
                }
            }

            void AddRemainderFilter(string letters)
            {
                StringBuilder stringBuilder = new StringBuilder(1024);
                string value = Database.CombineWhere(filter, $"{expandedName} IS NULL OR {expandedName}>='{letters[letters.Length - 1]}'");
                stringBuilder.Append(value);
                results.Add(stringBuilder.ToString());
            }
        }
        catch (Exception e)
        {
            return LogFailure(e, tableName, columnName);
        }
        return results.ToArray();
    }

    private (object MinDbVal, object MaxDbVal) GetMinMax(QualifiedName tableName, string columnName)
    {
        IDataReader reader;
        object min = null;
        object max = null;
        try
        {
            string name;
            string table = database.Expanded(tableName);
            name = database.Expanded(columnName);
            // The MIN/MAX query applies the same base filter as the slices, so the range covers
            // only the rows being loaded.
            string where = (filter.HasContent() ? " WHERE " + filter : null);
            string sql = $"SELECT MIN({name}) AS MIN, MAX({name}) AS MAX FROM {table}{where}";
            reader = database.GetReader(sql, commandTimeout);
            try
            {
                if (reader.Read())
                {
                    min = reader[0];
                    max = reader[1];
                }
            }
            finally
            {
                // Disposes the reader even when Read throws.
                reader?.Dispose();
            }
        }
        catch (Exception ex)
        {
            // Errors are logged and swallowed, so the caller sees null bounds and falls back to
            // emptyResult.
            log?.Invoke(config.GetRetryCount(), $"Cannot estimate ranges of column {columnName} in procedure {tableName}: {ex.Message}");
        }
        return (min, max);
    }

    private string[] LogFailure(Exception ex, QualifiedName tableName, string columnName)
    {
        // Shared by all three splitters, so any exception while building slices leaves one unsplit
        // filter.
        log?.Invoke(config.GetRetryCount(), $"Cannot estimate ranges of column {columnName} in procedure {tableName}: {ex.Message}");
        return emptyResult;
    }
}
