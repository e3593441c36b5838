/*
 * Builds one SQL text from a fixed prefix, the mapped target expanded by the database, a second
 * fixed fragment and the mapping's expression when it has content, then runs it on a relational
 * database.
 */
using System;
using System.Threading.Tasks;
using Meta.Interfaces;
using Util;
using Util.Extensions;

/// <summary>
/// Runs a query for a mapped object on the current relational database.
/// </summary>
public static class RelationalQueryRunner
{
    /// <summary>
    /// Builds the query for the mapping's target and executes it.
    /// </summary>
    /// <param name="executor">The executor holding the current database.</param>
    /// <param name="mapping">The mapping whose target and expression are used.</param>
    /// <param name="options">Options controlling the execution.</param>
    /// <returns>A successful result once the query has run.</returns>
    public static async Task<ResultTuple> ExecuteRelationalQueryAsync(WorkItemExecutor executor, QualifiedNameMapping mapping, NameOptions options)
    {
        var db = executor.CurrentDatabase;
        if (!db.IsRelational)
            return ResultTuple.Success;

        var target = db.Expanded(mapping.GetTarget());
        // A null expression adds nothing to the concatenation, so for a mapping without an
        // expression the SQL ends after the second fragment.
        var expression = mapping.Expression.HasContent() ? ResourceStrings.GetString(-1948792759) + mapping.Expression : null;
        var sql = ResourceStrings.GetString(-1948844003) + target + ResourceStrings.GetString(-1948843899) + expression;

        // The returned value is not inspected; success is reported whenever the call completes,
        // and any exception reaches the caller.
        await db.ExecuteSqlAsync(sql, options.GetMaxLength());

        return ResultTuple.Success;
    }
}
