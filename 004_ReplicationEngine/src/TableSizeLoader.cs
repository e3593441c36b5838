/*
 * Looks up the database registered under the table's alias, reads approximate sizes for the
 * table's columns with its logger suspended, prefixes each size name with that alias and passes
 * the list to the writer.
 */
using System.Threading.Tasks;
using Util;
using Util.Extensions;

public static class TableSizeLoader
{
    public static async Task<ResultTuple>
        LoadTableSizesAsync(WorkItemExecutor executor,
           TableReference  table,
           ChangeWriter  writer)
    {
        var alias = table.Name;
        var database = executor.GetDatabaseByAlias(alias);
        using var _h = database.Logger.Suspend();
        (bool _, var sizes) = await database.GetApproximateTableSizesAsync(table.Columns);
        (sizes ?? []).ForEach(size => size.Name = size.Name.WithDatabaseAlias(alias));
        await writer.WriteTableSizesAsync(new TableSizeList(sizes ?? []));
        return ResultTuple.Success;
    }
}
