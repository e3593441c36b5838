/*
 * Extension helpers that copy a select statement's FROM-clause table sources into an array, or
 * return the only source and throw a plain Exception when there are zero or several.
 */
using System;
using System.Linq;

internal static class WorkspaceExtensions
{
    internal static TableSourceNode[] ToArray(this SelectStatement statement)
        => Enumerable.ToArray(statement.SelectClause.Body.Query.GroupByClause.TableSources);

    internal static TableSourceNode Single(this SelectStatement statement)
    {
        var sources = ToArray(statement);
        if (sources.Length != 1)
        {
            throw new Exception(StringResolver.GetString(-322563023));
        }

        return sources[0];
    }
}
