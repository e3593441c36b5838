/*
 * Discovers SQL Server instances on the network once per process. The static constructor sends a
 * one-byte request through BroadcastListener on port 1434 with a five-second TimeSpan and parses
 * the text responses into server\instance strings. Any failure leaves Instances as an empty array
 * rather than throwing to callers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using Util.Extensions;

namespace MetaAdapter.Dbs.SqlServer;

#pragma warning disable CA1810

/// <summary>
/// Manages a query of the local network for SQL Server instances, using sqlServerBrowser service.
/// Use Instances property of this class to get an array of strings, which are instance names.
/// </summary>
public static class SqlServerServerBrowser
{
	private static readonly byte[] _requestPacket;
	private static readonly string[] _instances;

	static SqlServerServerBrowser()
	{
		_requestPacket = new byte[] { 2 };
		_instances = [];
		try
		{
			using var conn = new BroadcastListener(1434, _requestPacket, new TimeSpan(0, 0, 5));
			// A single response can list several instances, so each response may yield many
			// entries.
			_instances = Parse(conn.CollectResponses()).ToArray();
		}
		catch
		{
			// ignore
		}
	}

	/// <summary>
	/// Result from client broadcast.
	/// </summary>
	public static string[] Instances => _instances;

	[Util.MethodBoundary.ExceptionHandling]
	private static IEnumerable<string> Parse(IEnumerable<string> s)
    {
	    return _Parse(s);
    }

	internal static string FormatServerEntry(Match m) => m.Groups["ServerName"].Captures[0].Value + @"\" + m.Groups["Instance"].Captures[0].Value;

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    private static IEnumerable<string> _Parse(IEnumerable<string> s)
    {
	    // Matches every ServerName;…;InstanceName;…; pair, so
	    // "ServerName;HOST;InstanceName;SQLEXPRESS;" yields HOST\SQLEXPRESS through
	    // FormatServerEntry.
	    var regex = new Regex(@"ServerName;(?<ServerName>[^;]+);InstanceName;(?<Instance>[^;]+);");
	    var matches = s.SelectMany(x => regex.Matches(x));
	    Func<Match, string> selector = SqlServerServerBrowser.FormatServerEntry;

	    return matches.Select(selector);
    }
}
