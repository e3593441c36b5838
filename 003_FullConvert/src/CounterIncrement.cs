/*
 * Reads the counter's current value with a scalar query, adds one, and builds an update statement
 * from resource strings and the expanded table and column names. The statement goes to
 * context.LogStatement, and is then executed unless validation is skipped. When validation is skipped, both
 * the read and the execution are bypassed, so the statement always carries the value 1.
 */
using System;
using System.Globalization;
using System.Threading.Tasks;
using Util;
using Util.Extensions;

public static class CounterIncrement
{
    public static async Task<ResultTuple> IncrementCounterAsync(DataContext context, TableReference table, ExecutionOptions options)
    {
        var columnName = context.TargetDatabase.Expanded(table.Hash);
        var tableName = context.TargetDatabase.Expanded(table.InstanceName);

        var query = StringResources.GetString(-1029182447) + columnName + StringResources.GetString(-1029182461) + tableName;

        var current = options.SkipValidation
            ? null
            : await context.TargetDatabase.ExecuteScalarAsync(query, options.MaxRetries);

        // Convert.ToDecimal(null) is 0, so a null read yields 1 on either branch; a stored 41
        // yields 42.
        var nextValue = ObjectExtensions.IsDbNull(current) ? decimal.One : Convert.ToDecimal(current) + decimal.One;

        var sql = $"{StringResources.GetString(-1029182231)}{tableName}{StringResources.GetString(-1029181670)}{columnName}{StringResources.GetString(-1029182701)}{nextValue.ToString(CultureInfo.InvariantCulture)}";

        context.LogStatement(sql, 0, 0);

        var result = options.SkipValidation
            ? ResultTuple.Success
            : await context.TargetDatabase.ExecuteSqlSafeAsync(sql, options.MaxRetries);

        if (result.Failed)
        {
            context.ReportError($"{StringResources.GetString(-1029182658)}{tableName}{StringResources.GetString(-1029177472)}{columnName}{StringResources.GetString(-1029182643)}{result.ErrorMessage}", null);
        }

        return ResultTuple.Success;
    }
}
