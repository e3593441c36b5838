/*
 * Turns the holder's text into schema SQL for the current database and logs it with zero counts.
 * When empty is allowed it returns Success without executing; otherwise it executes the SQL and
 * returns that result.
 */
namespace FullConvertConsole;

using System.Threading.Tasks;
using Util;

public static class SchemaSqlRunner
{
    public static async Task<ResultTuple> RunSchemaSql(WorkItemExecutor service, TextHolder p, NameOptions options)
    {
        var sql = service.CurrentDatabase.SchemaSql(p.GetText());

        service.LogRecordCount(sql, 0, 0);

        if (options.GetAllowEmpty())
        {
            return ResultTuple.Success;
        }

        return await service.CurrentDatabase.ExecuteSqlSafeAsync(sql, options.GetMaxLength());
    }
}
