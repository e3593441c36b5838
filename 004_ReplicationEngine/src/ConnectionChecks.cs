/*
 * Creates the source and destination databases for a connection set and starts each one's logger.
 * It connects them concurrently unless the options in s turn that off, passes them to the executor
 * and returns a message naming the connections that failed.
 */
using System.Text;
using Meta;
using Meta.Interfaces;
using MetaAdapter;
using Util;
using Util.Extensions;
using Helper = Util.Helper;

public static class ConnectionChecks
{
	public static async Task<ResultTuple> ValidateConnectionsAsync(WorkItemExecutor pw, ConnInfoSet j, NameOptions s)
	{
		var list = new List<Task<ResultTuple>>();
		// The command timeout comes from the current work item's options, or 0 if there is no work
		// item.
		var num = pw.CurrentWorkItem?.Connection.GetMaxLength() ?? 0;
		pw.SetReconnectNeeded(!s.GetAllowNull());
		pw.SetCancelling(!s.GetAllowEmpty());
		var list2 = new List<IDatabase>();
		for (var i = 0; i < j.ConnInfos.Length; i++)
		{
			var database = Creator.NewDatabase(FixConnInfo(j.ConnInfos[i]));
			// The alias comes from TableNames at the same index, so TableNames must be at least as
			// long as ConnInfos.
			database.Name = database.Name.WithDatabaseAlias(j.TableNames[i]);
			database.ParentServer.Connection.CommandTimeoutSeconds = num;
			database.DryRun = s.GetAllowNull();
			LogDbInfo(database, dest: false, pw);
			list2.Add(database);
			if (!s.GetAllowNull())
			{
				list.Add(database.ConnectAsync());
			}
		}

		var dest = Creator.NewDatabase(FixConnInfo(j.TargetConnection));
		dest.ParentServer.Connection.CommandTimeoutSeconds = num;
		dest.DryRun = s.GetAllowEmpty();
		LogDbInfo(dest, dest: true, pw);
		if (!s.GetAllowEmpty())
		{
			list.Add(dest.ConnectAsync());
		}

		// The connections run in parallel. If any ConnectAsync faults, this await throws and the
		// databases are never handed to pw.
		await Task.WhenAll(list);
		list2.ForEach(delegate(IDatabase a)
		{
			a.ShouldFixConnection = a.Connected;
		});
		dest.ShouldFixConnection = dest.Connected;
		pw.SetDatabases(list2, dest);
		var stringBuilder = new StringBuilder();
		if (!s.GetAllowNull())
		{
			// For example, if unconnected sources have aliases A and B, this builds "A, B".
			var text = string.Join(", ", from a in list2
				where !a.Connected
				select a.Name.AliasedName);
			if (text.HasContent())
			{
				stringBuilder.AppendLine($"Source not connected!: {text}");
			}
		}

		if (!s.GetAllowEmpty() && !dest.Connected)
		{
			stringBuilder.AppendLine("Destination not connected!");
		}

		return ResultTuple.FromMessage(stringBuilder);
	}

	/// <summary>
	/// SSH connections get a copy with a local forwarding port from Helper.FreeTcpPort. Other
	/// connections are returned unchanged.
	/// </summary>
	private static ConnInfo FixConnInfo(ConnInfo c)
	{
		if (!c.UseSsh)
		{
			return c;
		}

		return c with { SshLocalForwardingPort = Helper.FreeTcpPort() };
	}

	private static void LogDbInfo(IDatabase a, bool dest, WorkItemExecutor pw)
	{
		// Trace messages are tagged with the shortened worker id. Errors go to LogRecordCount with
		// zero counts.
		a.Logger.Start(dest ? "Destination" : a.Name.AliasOrName, (delegate((string fieldName, string message) b)
		{
			pw.LogTrace(b.fieldName, $"{b.message} [{Helper.Shortened(pw.GetWorkerId())}]");
		}), delegate(string error)
		{
			pw.LogRecordCount(error, 0, 0);
		}, delegate((string fieldName, string message) b)
		{
			pw.LogInfo(b.fieldName, b.message);
		});
	}
}
