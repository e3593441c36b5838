/*
 * Turns a replication request into one string and writes it to the change sink. A single source
 * table yields a column-and-count summary from one scalar query. Several tables yield a key
 * listing built from the first row of a query generated over all of them. Table and column names
 * always pass through Expanded before they enter query text, and the text between them comes from
 * ResourceStrings.
 */
using System;
using System.Data;
using System.Text;
using System.Threading.Tasks;
using Util;
using Util.Extensions;

public static class DatabaseReplicator
{
	/// <summary>
	/// Exactly one table name picks the count path, and zero or several pick the script path.
	/// Either string is wrapped with the source table and written to the sink, including a null
	/// script when the query returns no row. Success is returned whenever nothing throws.
	/// </summary>
	public static async Task <ResultTuple> ReplicateAsync (WorkItemExecutor connection, ReplicationRequest request, NameOptions options, ChangeWriter sink)
	{
		if (request.GetTableNames ().Length == 1)
		{
			String summary = await DatabaseReplicator.CountRowsAsync (connection, request, options).ConfigureAwait (false);

			await sink.WriteTableReferenceAsync (new TableReference3 (request.GetSourceTable (), summary, null)).ConfigureAwait (false);
		}
		else
		{
			String script = await DatabaseReplicator.BuildCopyScriptAsync (connection, request, options, sink).ConfigureAwait (false);

			await sink.WriteTableReferenceAsync (new TableReference3 (request.GetSourceTable (), script, null)).ConfigureAwait (false);
		}

		return ResultTuple.Success;
	}


	/// <summary>
	/// Table names are expanded by CurrentDatabase, but the column is expanded by the database for
	/// the source table, so the two may differ. A null scalar counts as 0, and the default limit
	/// here is 0. Example: column c with a scalar of 42 gives c, a fragment, then 42.
	/// </summary>
	private static async Task <String> CountRowsAsync (WorkItemExecutor connection, ReplicationRequest request, NameOptions options)
	{
		String target = connection.CurrentDatabase.Expanded (request.GetTargetTable ());

		String source = connection.CurrentDatabase.Expanded (request.GetTableNames () [0]);

		String query = ResourceStrings.GetString (-1948840428) + source + ResourceStrings.GetString (-1948840442) + target;

		Int64 count = (await connection.CurrentDatabase.ExecuteScalarAsync (query, options?.GetMaxLength () ?? 0)).ToNullableLong () ?? 0;

		String column = connection.GetDatabaseFor (request.GetSourceTable ()).Expanded (request.GetColumns () [0]);

		return $"{column}{ResourceStrings.GetString (-1948843326)}{count}";
	}


	private static async Task <String> BuildCopyScriptAsync (WorkItemExecutor connection, ReplicationRequest request, NameOptions options, ChangeWriter sink)
	{
		// The script, selectList and fromList builders are filled in step, one line per table
		// each. Afterwards the script takes the target, then selectList, then fromList. The
		// separator is null for the first table and a fixed fragment after that, so it appears
		// only between entries.
		StringBuilder keys = new StringBuilder (256);
		keys.Append ('(');
		StringBuilder script = new StringBuilder (256);
		StringBuilder selectList = new StringBuilder (64);
		StringBuilder fromList = new StringBuilder (64);
		StringBuilder condition = new StringBuilder (128);
		String separator = null;
		script.AppendLine (ResourceStrings.GetString (-1948840624));
		selectList.AppendLine (ResourceStrings.GetString (-1948840635));
		fromList.AppendLine (ResourceStrings.GetString (-1948840588));
		foreach (String tableName in request.GetTableNames ())
		{
			String table = connection.CurrentDatabase.Expanded (tableName);

			script.AppendLine ($"{separator}{ResourceStrings.GetString (-1948840597)}{table}{ResourceStrings.GetString (-1948807411)}");
			selectList.AppendLine ($"{separator}{ResourceStrings.GetString (-1948785472)}{table}");
			fromList.AppendLine ($"{separator}{ResourceStrings.GetString (-1948785472)}{table}{ResourceStrings.GetString (-1948840673)}");
			separator = ResourceStrings.GetString (-1948797320);
		}

		String target = connection.CurrentDatabase.Expanded (request.GetTargetTable ());

		script.AppendLine (ResourceStrings.GetString (-1948840685));
		script.AppendLine ($"{ResourceStrings.GetString (-1948785472)}{target}");
		script.Append (selectList);
		script.Append (fromList);
		// There is one slot per table, and the column loop below reads slot i for column i, so
		// there must be no more columns than tables.
		Object[] values = new Object[request.GetTableNames ().Length];
		// Only the first row is read; if there is no row, a message is logged and null is
		// returned.
		using (IDataReader reader = await connection.CurrentDatabase.GetReaderAsync (script.ToString (), options?.GetMaxLength () ?? 30))
		{
			if (reader.Read ())
				reader.GetValues (values);
			else
			{
				connection.LogMessage (ResourceStrings.GetString (-1948840698), null);
				return null;
			}
		}

		separator = ResourceStrings.GetString (-1948785472);
		// Each key line carries the conditions on all earlier columns plus column i, because
		// condition grows only after a line is written. Example with columns a and b and values 5
		// and 7: the first line holds only a and 5, and the second holds a and 5, then b and 7.
		for (int index = 0; index < request.GetColumns ().Length; index++)
		{
			// A DBNull slot makes Convert.ToInt64 throw.
			Int64 value = Convert.ToInt64 (values [index]);
			String column = connection.GetDatabaseFor (request.GetSourceTable ()).Expanded (request.GetColumns () [index]);

			keys.AppendLine ($"{separator}{ResourceStrings.GetString (-1948843319)}{condition}{column}{ResourceStrings.GetString (-1948843326)}{value}{ResourceStrings.GetString (-1948807411)}");
			condition.Append ($"{column}{ResourceStrings.GetString (-1948804417)}{value}{ResourceStrings.GetString (-1948792759)}");
			separator = ResourceStrings.GetString (-1948843276);
		}

		keys.AppendLine (ResourceStrings.GetString (-1948807411));
		return keys.ToString ();
	}

}
