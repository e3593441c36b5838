/*
 * Counts a source table's records on the database that owns that table, writes the count out, and
 * returns success; any failure in the lookup, count or write surfaces as an exception instead.
 */
using System.Threading.Tasks;

public static class TableRecordCounter2 {
	public static async Task<Util.ResultTuple> CountTableRecordsAsync(WorkItemExecutor database, SourceTableDescriptor request, NameOptions options, ChangeWriter executor) {
		Meta.Interfaces.IDatabase sourceDatabase = database.GetDatabaseFor(request.GetSourceTableName());
		long recordCount = await sourceDatabase.GetTableRecordCountAsync(request.GetSourceTableName(), request.Label, options.GetMaxLength());
		// The key range written here pairs the table name and retry count with the count just
		// fetched.
		await executor.WriteKeyRangeAsync(new KeyRange(request.GetSourceTableName(), request.GetRetryCount(), recordCount));
		return Util.ResultTuple.Success;
	}
}
