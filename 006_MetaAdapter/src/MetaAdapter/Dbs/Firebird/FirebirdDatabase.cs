/*
 * Connects to a Firebird server through the FirebirdSql provider. When opening fails, it works
 * through a list of local embedded client libraries, and a byte read from the database file picks
 * the first one to try. A successful probe replaces the parent server's connection and reconnects,
 * and a one-shot flag keeps that fallback from running more than once per instance. It also
 * creates database files, maps portable column types and values to provider parameters, and builds
 * comment statements that depend on the server's major version. It scans trigger text for
 * generator assignments to mark auto-incrementing columns.
 */
using FirebirdSql.Data.FirebirdClient;

using MetaAdapter.Dbs.InterBase;

using System.Data;

namespace MetaAdapter.Dbs.Firebird;

#region Using directives

using Meta;
using Meta.Interfaces;
using Meta.Model;

using System;
using System.Collections.Frozen;
using System.Collections.Generic;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading.Tasks;

using Util;
using Util.Extensions;

#endregion

public class
	FirebirdDatabase : BaseIbProviderDatabase
{
	/// <inheritdoc />
	/// <exception cref="InvalidOperationException"></exception>
	public FirebirdDatabase(Meta.Server parentServer,
		string              name) : base(parentServer, name) { }

	/// <inheritdoc />
	public FirebirdDatabase(ConnInfo info)
		: this(new FirebirdServer(info), info.Database) => Info = info;

	#region Fields

	/// <summary>
	/// One-shot guard for the embedded fallback: TryConnectEmbedded clears it before doing
	/// anything, so a nested Connect from TryClientLibrary that fails again gets Canceled and
	/// rethrows instead of recursing.
	/// </summary>
	private bool tryEmbeddedConnection = true;

	#endregion

	/// <summary>
	/// Splitting on these turns a trigger line such as NEW.ID = NEXT VALUE FOR GEN_X; into the
	/// tokens NEW, ID, NEXT, VALUE, FOR, GEN_X, so the assigned column sits just before the matched
	/// phrase.
	/// </summary>
	private static readonly char[]  triggerSeparators = [' ', ';', '.', '(', ',', '=', ')', '\r', '\n'];
	/// <summary>
	/// Function searched for in trigger tokens; the token after it is taken as the generator and
	/// the token before it as the assigned column.
	/// </summary>
	private static readonly string[]
		generatorFunctionTokens = ["UDF_UUID",];
	/// <summary>
	/// Phrase matched case-insensitively as three consecutive tokens; the generator is read three
	/// tokens after its start.
	/// </summary>
	private static readonly string[] nextValueForTokens
		= ["NEXT", "VALUE", "FOR"];
	/// <summary>
	/// Column types that make OptimalLoadMode fall back to single-row loading.
	/// </summary>
	private static readonly FrozenSet<ColumnType>
		largeObjectTypes
			= new[]
			{
				ColumnType.BLOB,
				ColumnType.TEXT
			}.ToFrozenSet();

	/// <summary>
	/// Registers the factories the generic layer uses to build Firebird databases and columns; it
	/// must run before anything looks up EngineType.Firebird in those tables, or the lookups find
	/// no entry.
	/// </summary>
	public static void Creator()
	{
		Meta.Interfaces.IDatabase.creators[EngineType.Firebird]
			= info => new FirebirdDatabase(info);
		TableColumn.Creator[EngineType.Firebird]
			= (engine, name) => new FirebirdColumn(name, engine);
	}

	/// <summary>
	/// Identifiers compare case-insensitively after uppercasing, in line with the uppercasing of
	/// trigger text and generator names below.
	/// </summary>
	public override IdentifierComparisonMode NameComparisonMode
		=> IdentifierComparisonMode.UppercasedInsensitive;

	public bool TryEmbeddedConnection
	{
		get => tryEmbeddedConnection;
		set => tryEmbeddedConnection = value;
	}

	/// <summary>
	/// Casts the parent server's shared connection, so it works only while that connection wraps an
	/// FbConnection; TryClientLibrary keeps this true by installing a new FirebirdConn.
	/// </summary>
	public FbConnection NativeConnection
		=> (FbConnection) ParentServer.Connection.DbConnection!;

	/// <inheritdoc />
	public override void Connect()
	{
		// The database is selected on the shared connection before opening, so the open attaches
		// to this database's name.
		ParentServer.Connection.UseDatabase(Name.Name);
		// The server version is read only after a successful open, since it comes from the open
		// connection.
		try { NativeConnection.Open(); ReadServerVersion(); }
		catch (Exception x)
		{
			Util.Helper.DebugLog("Connect", x, null, "P");
			// Any open failure gets one try of the embedded fallback; if it succeeds,
			// TryClientLibrary has already reconnected through a nested Connect, so nothing more
			// is done here.
			var result = TryConnectEmbedded();
			// Canceled means the fallback was disabled or already used, so the original exception
			// is rethrown with its stack intact.
			if (result.Cancelled) { throw; }
			if (result.Failed)
			{
				// The fallback's reason and the original open error are reported together.
				throw new
					Exception(result.ErrorMessage
					          + Environment.NewLine
					          + x.ToReport());
			}
		}
	}

	public ResultTuple TryConnectEmbedded()
	{
		if (!TryEmbeddedConnection) { return ResultTuple.Canceled; }
		// Cleared before any attempt, so the fallback runs at most once per instance unless the
		// property is set again.
		TryEmbeddedConnection = false;

		string ClientLibrary, DefaultClientLibrary;
		StringBuilder Sb;
		ResultTuple result;
		string db = Info.Database;
		// Embedded libraries open the file directly, so the database path must be local and on a
		// drive of this machine.
		if (!Util.Helper.IsLocalPath(db) || !Util.Helper.IsPathOnLocalDrive(db))
		{
			return
				ResultTuple.Failure(
					"The server's client library resides at a location that is neither local (e.g. a network share) or mounted on this computer's drives,"
					+ Environment.NewLine
					+ "and can therefore not be loaded as embedded library!",
					"P");
		}

		/*
		 * The .NET Provider returns a ServerVersion that lacks any required major version information
		 * for library loading (eg, in the absence of foreknowledge regarding the version of the 'gds32.dll' to be loaded internally, the client library within a .NET Provider cannot be established).
		 * But there is an alternative approach to apply.
		 */
		if (!File.Exists(db))
		{
			return ResultTuple.Failure("The database file does not exist on this computer!", "P");
		}

		try
		{
			var  currentFolder = Util.Helper.AssemblyFolder;
			Byte pageMajorVer;
			using (var f = new BinaryReader(File.OpenRead(db)))
			{
				// Only the single byte at offset 18 of the file is read, and its value alone
				// decides which library is tried first below.
				f.BaseStream.Seek(18, SeekOrigin.Begin);
				pageMajorVer = f.ReadBytes(1).First();
			}

			//Determine the major version of the 'gds32.dll' via the database's metadata:
			if (pageMajorVer <= 10) //up to Firebird v.1.5
			{
				// For these files a NONE charset becomes ISO8859_1 on the stored Info, in both
				// 32-bit and 64-bit processes.
				if (Info.Charset == "NONE") { Info = Info with { Charset = "ISO8859_1" }; }

				//Determine the required version of embedded Firebird-1.5 library:
				if (Util.Helper.IsX64)
				{
					// In a 64-bit process such a file gets a failure naming sourcePath without any
					// library being tried; 32-bit processes go on to the library list below.
					string sourcePath
						= Path.Combine(currentFolder,
							"Firebird",
							Util.Helper.AssemblyName,
							"FbEmbedFiles_v15");

					Sb = new StringBuilder(1024);
					Sb.AppendLine(
						"The Firebird server used to create your database is too old for the .NET Data Provider, which does not support page versions older than 2.0.");
					Sb.AppendLine(
						"To access databases created with Firebird v1.5 or below, all assemblies (e.g. DLLs) must be built as 32-bit applications.");
					Sb.AppendLine(
						$"The embedded client library version needed to attach this database was not found in the path '{sourcePath}'.");
					return ResultTuple.Failure(Sb.ToString(), "P");
				}
			}


			string clientLibsv2 = Path.Combine(currentFolder, "Firebird", "fb_v2");

			//Determine the file name and path of the embedded library to load:
			switch (pageMajorVer)
			{
				// A value of 12 picks fb40embed first; any other value, including 10 or less in a
				// 32-bit process, picks fb50embed.
				case 12:

					#pragma warning disable format

						DefaultClientLibrary =  Path.Combine(clientLibsv2, "fb40embed", "bin", "fbclient.dll");

						break;


				default:


                    DefaultClientLibrary =  Path.Combine(clientLibsv2, "fb50embed", "bin", "fbclient.dll");

				    break;

				    #pragma warning restore format
			}

			// Libraries are tried in order until one connects: the default chosen above, then
			// Info.ClientLibrary, then fb50embed, fb40embed and the fb21 path; each
			// TryClientLibrary success has already reconnected this instance.
			ClientLibrary = DefaultClientLibrary;
			result        = TryClientLibrary(ClientLibrary);
			if (result.Ok) { return result; }

			ClientLibrary = Info.ClientLibrary;
			result        = TryClientLibrary(ClientLibrary);
			if (result.Ok) { return result; }

			ClientLibrary
				= Path.Combine(clientLibsv2, "fb50embed", "bin", "fbclient.dll"); //"fb50"
			result = TryClientLibrary(ClientLibrary);
			if (result.Ok) { return result; }

			ClientLibrary
				= Path.Combine(clientLibsv2, "fb40embed", "bin", "fbclient.dll"); //"fb40"
			result = TryClientLibrary(ClientLibrary);
			if (result.Ok) { return result; }

			ClientLibrary = Path.Combine(currentFolder, "Firebird", "fb_v2", "fb21");
			result        = TryClientLibrary(ClientLibrary);
			// The last attempt's result is returned as is, so if every library fails the caller
			// gets ResultTuple.Fail with no message.
			return result;
		}
		catch (Exception x) { return ResultTuple.Failure(x, "P"); }
	}

	/// <inheritdoc />
	public override void Disconnect()
	{
		base.Disconnect();
		// Clearing the provider's pools keeps pooled connections from staying open after the base
		// disconnect.
		FbConnection.ClearAllPools();
	}


	/// <exception cref="T:System.InvalidOperationException"></exception>
	public override Task<ResultTuple> CreateDatabaseAsync(ConnInfo info,
		                                                  Action<(string started, string succeeded)>?
			                                                  callback
			                                                  = null)
	{
		// A failed result from the directory step is returned before any attempt to create the
		// database.
		var result = Util.Helper.ForceCreateDirectory(Path.GetFullPath(info.Database));
		if (!result.Ok) { return Task.FromResult(result); }

		try { FirebirdConn.CreateDatabase(info); }
		catch (Exception x)
		{
			// On a creation error the embedded fallback is tried once; if it connects, creation is
			// repeated with the same info, otherwise the first error is only logged.
			if (TryConnectEmbedded().Ok) { FirebirdConn.CreateDatabase(info); }
			else { Util.Helper.DebugLog(x, "TryConnectEmbedded", "P"); }
		}

		// The task always completes synchronously, and once the directory step passes it always
		// carries Success.
		return Task.FromResult(ResultTuple.Success);
	}

	public override Meta.Model.Table NewTable(QualifiedName name)
		=> new FirebirdTable(name, this);

	/// <inheritdoc />
	protected bool IsCommentDdlSupported
		=> ParentServer.MajorVersion >= 2;

	/// <inheritdoc />
	public override string TableCommentSql(QualifiedName tableName,
		string                                           comment)
	{
		// A server with a major version below 2 gets an UPDATE of the description column in the
		// system table instead of COMMENT ON; for example, MajorVersion 1 yields UPDATE
		// RDB$RELATIONS and 3 yields COMMENT ON TABLE.
		if (!IsCommentDdlSupported)
		{
			return
				$"UPDATE RDB$RELATIONS SET RDB$DESCRIPTION = '{Escape(comment)}' WHERE RDB$RELATION_NAME = '{Escape(tableName.Name)}'";
		}

		return
			$"COMMENT ON TABLE {Expanded(tableName)} IS '{Escape(comment)}'";
	}

	/// <inheritdoc />
	public override string ColumnCommentSql(QualifiedName tableName,
		string                                            columnName,
		string                                            comment)
	{
		// Same version split as TableCommentSql; the fallback update also matches the field name
		// in RDB$RELATION_FIELDS.
		if (!IsCommentDdlSupported)
		{
			return
				$"UPDATE RDB$RELATION_FIELDS SET RDB$DESCRIPTION = '{Escape(comment)}' WHERE RDB$RELATION_NAME = '{Escape(tableName.Name)}' and RDB$FIELD_NAME = '{Escape(columnName)}'";
		}

		return
			$"COMMENT ON COLUMN {Expanded(tableName)}.{Expanded(columnName)} IS '{Escape(comment)}'";
	}

	/// <inheritdoc />
	public override IDatabaseList GetDatabase(ConnInfo connInfo)
		=> new
			FirebirdDatabase(connInfo);

	/// <inheritdoc />
	/// <exception cref="T:System.InvalidOperationException"></exception>
	public override DbDataAdapter GetAdapter(string sql)
		=> new FbDataAdapter(sql, NativeConnection);

	/// <inheritdoc />
	public override System.Data.Common.DbCommandBuilder GetCommandBuilder(
		DbDataAdapter adapter)
		=> new FbCommandBuilder((FbDataAdapter) adapter);


	/// <inheritdoc />
	public override DbCommand GetCommand(string sql, int timeout = 30)
		=> new FbCommand
		{
			CommandText = sql, Connection = NativeConnection, CommandTimeout = timeout
		};

	/// <exception cref="T:System.InvalidOperationException"></exception>
	public override DbParameter GetParameter(CommandParameter parameter)
	{
		// A DateTimeOffset value gets the TimeStamp type explicitly; for every other value the
		// provider infers the type from the value.
		if (parameter.Value is DateTimeOffset)
		{
			return new
				FbParameter(parameter.Name, FbDbType.TimeStamp)
				{
					Value = parameter.Value
				};
		}

		return new FbParameter(parameter.Name, parameter.Value);
	}

	/// <summary>
	/// Maps portable column types to provider types, widening unsigned integers by one step: UI2
	/// becomes Integer and UI4 becomes BigInt. A type not listed throws SwitchExpressionException,
	/// because the switch has no default arm.
	/// </summary>
	private static FbDbType ToFbDbType(ColumnType       columnType)
	{
		return columnType switch
		{
			ColumnType.I1    => FbDbType.SmallInt,
			ColumnType.UI1   => FbDbType.SmallInt,
			ColumnType.I2    => FbDbType.SmallInt,
			ColumnType.UI2   => FbDbType.Integer,
			ColumnType.I3    => FbDbType.Integer,
			ColumnType.UI3   => FbDbType.Integer,
			ColumnType.I4    => FbDbType.Integer,
			ColumnType.YEAR  => FbDbType.Integer,
			ColumnType.UI4   => FbDbType.BigInt,
			ColumnType.I8    => FbDbType.BigInt,
			ColumnType.UI8   => FbDbType.BigInt,
			ColumnType.FLOAT => FbDbType.Double,
			ColumnType.DOUBLE => FbDbType.Double,

			//-- Fixed-sized values:
			ColumnType.INTERVAL                      => FbDbType.Double,
			ColumnType.MONEY_FRAC4                   => FbDbType.Decimal,
			ColumnType.MONEY_FRAC2                   => FbDbType.Decimal,
			ColumnType.SMALLMONEY_mssql              => FbDbType.Decimal,
			ColumnType.DECIMAL                       => FbDbType.Decimal,
			ColumnType.DATE                          => FbDbType.Date,
			ColumnType.DATETIME                      => FbDbType.Date,
			ColumnType.DATETIME2_mssql               => FbDbType.Date,
			ColumnType.SMALLDATETIME_mssql           => FbDbType.Date,
			ColumnType.TIME                          => FbDbType.Time,
			ColumnType.TIMESTAMP                     => FbDbType.TimeStamp,
			ColumnType.TIMESTAMP_BIN                 => FbDbType.TimeStamp,
			ColumnType.CHAR                          => FbDbType.Char,
			ColumnType.NCHAR                         => FbDbType.Char,
			ColumnType.ROWID_ora                     => FbDbType.Char,
			ColumnType.UROWID_ora                    => FbDbType.Char,
			ColumnType.VARCHAR                       => FbDbType.VarChar,
			ColumnType.NVARCHAR                      => FbDbType.VarChar,
			ColumnType.ENUM                          => FbDbType.VarChar,
			ColumnType.SET_mysql                     => FbDbType.VarChar,
			ColumnType.BIT                           => FbDbType.Boolean,
			ColumnType.BOOLEAN                       => FbDbType.Boolean,
			ColumnType.BINARY                        => FbDbType.Binary,
			ColumnType.IMAGE_mssql                   => FbDbType.Binary,
			ColumnType.BLOB                          => FbDbType.Binary,
			ColumnType.TINYBLOB_mysql                => FbDbType.Binary,
			ColumnType.MEDIUMBLOB_mysql              => FbDbType.Binary,
			ColumnType.LONGBLOB_mysql                => FbDbType.Binary,
			ColumnType.RAW_ora                       => FbDbType.Binary,
			ColumnType.LONG_RAW_ora                  => FbDbType.Binary,
			ColumnType.VARBINARY                     => FbDbType.Binary,
			ColumnType.VARBINARYMAX_mssql            => FbDbType.Binary,
			ColumnType.VARCHARMAX_mssql              => FbDbType.VarChar,
			ColumnType.TEXT                          => FbDbType.VarChar,
			ColumnType.TINYTEXT_mysql                => FbDbType.VarChar,
			ColumnType.MEDIUMTEXT_mysql              => FbDbType.VarChar,
			ColumnType.LONGTEXT_mysql                => FbDbType.VarChar,
			ColumnType.XML                           => FbDbType.VarChar,
			ColumnType.LONG_ora                      => FbDbType.VarChar,
			ColumnType.NVARCHARMAX_mssql             => FbDbType.VarChar,
			ColumnType.NTEXT                         => FbDbType.VarChar,
			ColumnType.GUID                          => FbDbType.Guid
		};
	}

	/// <inheritdoc />
	protected override DbParameter GetParameter(string    name,
		ParameterDirection                                direction,
		ColumnType                                        dataType,
		int                                               size)
	{
		// Only the type is mapped; name, direction and size pass through unchanged.
		var fbType = ToFbDbType(dataType);

		return new FbParameter
		{
			ParameterName = name, Direction = direction, Size = size, FbDbType = fbType
		};
	}

	/// <inheritdoc />
	/// <exception cref="System.Runtime.CompilerServices.SwitchExpressionException"></exception>
	protected override string TypeToName(short fieldType,
		int                                     dialect,
		long?                                   subType)
	{
		// Turns a numeric field type code into a display name. Code 35 depends on dialect (3 gives
		// timestamp, 1 or 2 give date), and code 261 depends on subType (0 gives Byte, 1 gives
		// String, null or any other value gives binary data); unlisted codes throw.
		return fieldType switch
		{
			7                              => "smallint",
			8                              => "integer",
			9                              => nameof(FbDbType.Char),
			10                             => "float",
			11                             => "double precision",
			12                             => "date",
			13                             => "time",
			14                             => "char",
			16                             => "bigint",
			27                             => "double precision",
			23                             => "boolean",
			35                             => dialect > 2 ? "timestamp" : "date",
			37                             => "varchar",
			40                             => "cstring",
			261 when subType.HasValue && subType == 0L => nameof(Byte),
			261 when subType.HasValue && subType == 1L => nameof(String),
			261                            => "binary data",
			_ => throw new
				System.Runtime.CompilerServices.SwitchExpressionException($"{nameof(fieldType)} value of {fieldType} cannot be converted to string.")
		};
	}

	///<inheritdoc/>
	public override bool DetectsIncrementsFromTriggers => true;

	/// <inheritdoc />
	public override (QualifiedName Table, string Column)[]
		DetectIncrementsFromTriggers()
	{
		// Generators and triggers are fetched first because DetectAutoincrements reads the
		// Generators and Triggers they fill; the pairs found are then marked on the loaded
		// columns.
		FetchGenerators();
		FetchTriggers();
		var    result         = DetectAutoincrements(Generators, Triggers);
		MarkIncrementingColumns(result);
		return result;
	}

	public static (QualifiedName TableName, string ColumnName)[] DetectAutoincrements(
		InterbaseGenerator[]                                       generators,
		System.Collections.Generic.IEnumerable<Trigger>            triggers)
	{
		// Names are uppercased to match the uppercased trigger tokens, because Contains below uses
		// the default case-sensitive comparer.
		var generatorNames = generators.Select(generator => generator.Name.ToUpperInvariant()).ToArray();


		List<(QualifiedName TableName, string ColumnName)> resultList = [];

		foreach (Trigger trigger in triggers)
		{
			// Triggers without a definition are skipped.
			var definitionUppered = trigger.Definition?.ToUpperInvariant();
			if(definitionUppered is null)continue;
			// Quotes are trimmed from each token so that quoted identifiers compare equal to
			// generator names.
			string[] s = definitionUppered.Split(triggerSeparators,
					StringSplitOptions.RemoveEmptyEntries
					| StringSplitOptions.TrimEntries)
				.Where(token => token.HasContent())
				.Select(token => token.Trim('"')).ToArray();
			(var functionFound, var functionGenerator, var functionColumn)      = FindGeneratorFunctionAssignment(s);
			// Both forms are checked independently, so one trigger can add up to two pairs, but
			// only the first occurrence of each form is seen.
			if (functionFound)
			{
				// A pair counts only if the token after the match is a known generator and the
				// column token is not OLD.
				if (generatorNames.Contains(functionGenerator) &&
				    !functionColumn.EqualsSimple("OLD"))
				{
					resultList.Add((trigger.TableName, functionColumn));
				}
			}

			(var nextValueFound, var nextValueGenerator, var nextValueColumn) = FindNextValueForAssignment(s);
			if (nextValueFound)
			{
				if (generatorNames.Contains(nextValueGenerator) &&
				    !nextValueColumn.EqualsSimple("OLD"))
				{
					resultList.Add((trigger.TableName, nextValueColumn));
				}
			}

		}//foreach

		return resultList.ToArray();
	}

	/// <exception cref="InvalidOperationException"></exception>
	private static (bool Result, string Generator, string Column) FindGeneratorFunctionAssignment(
		string[]                                                      tokens)
	{
		#region Variables

		// Example: tokens NEW, ID, UDF_UUID, GEN_X give index 2, so the generator is GEN_X and the
		// column is ID.
		var index = IndexOfSubsequence(tokens, generatorFunctionTokens);

		var
			Generator = string
				.Empty;
		var
			Column    = string
				.Empty;

		#endregion

		if (index == -1) { return (false, Generator, Column); }


		var gen = index + 1;
		var col = index - 1;

		// A match at either end of the token list has no neighbour to read, so it reports not
		// found.
		if (gen >= tokens.Length) { return (false, Generator, Column); }

		if (col < 0) { return (false, Generator, Column); }

		Generator = tokens[gen];
		Column    = tokens[col];

		return (true, Generator, Column);
	}

	/// <exception cref="InvalidOperationException"></exception>
	private static (bool Result, string Generator, string Column) FindNextValueForAssignment(
		string[]                                                      tokens)
	{
		#region Variables

		var  index             = IndexOfSubsequence(tokens, nextValueForTokens);

		var Generator = string.Empty;
		var Column    = string.Empty;

		#endregion
		if (index == -1) { return (false, Generator, Column); }


		// Example: NEW, ID, NEXT, VALUE, FOR, GEN_X gives index 2, so gen is 5 (GEN_X) and col is
		// 1 (ID).
		var gen = index + 3;
		var col = index - 1;
		if (gen >= tokens.Length) { return (false, Generator, Column); }

		if (col < 0) { return (false, Generator, Column); }

		Generator = tokens[gen];
		Column    = tokens[col];

		return (true, Generator, Column);
	}

	private void MarkIncrementingColumns((QualifiedName TableName, string ColumnName)[]  pairs)
	{
		foreach (var pair in pairs)
		{
			// Pairs naming a table or column that is not loaded are skipped without error.
			var table = FindTable(pair.TableName);
			var col   = table?.FindColumn(pair.ColumnName);
			if (col is not null) { col.Incrementing = true; }
		}
	}

	/// <exception cref="T:System.NotSupportedException"></exception>
	/// <exception cref="T:System.InvalidOperationException"></exception>
	public override LoadMode OptimalLoadMode(System.Collections.Generic.IEnumerable<ColumnDataType>
		dataTypes)
	{
		// Any BLOB or TEXT column forces single-row loading with variable binding; otherwise rows
		// are inserted in multi-row blocks.
		return
			dataTypes.Select(dataType => dataType.ColumnType)
				.Intersect(largeObjectTypes)
				.Any()
				? LoadMode.SingleRowVarBinding
				: LoadMode.MultiInsertBlock;
	}

	/// <exception cref="T:System.ArgumentNullException"><paramref name="firstEnumerable" /> is <see langword="null" />.</exception>
	public static int IndexOfSubsequence(
		System.Collections.Generic.IEnumerable<string> firstEnumerable, string[]
		                                               subsequence)
	{
		// Returns the start of the first window of subsequence.Length items that equals
		// subsequence ignoring case, or -1. Windows that start near the end hold fewer items and
		// so never match, and an empty subsequence matches at 0 whenever there is any item.
		var items = firstEnumerable as string[] ?? firstEnumerable.ToArray();
		return items.Select((_, index) =>
				  new Tandem<System.Collections.Generic.IEnumerable<string>, int>(
					  items.Skip(index).Take(subsequence.Length),
					  index))
		               .FirstOrDefault(candidate => candidate.GetItem1()
		                                    .SequenceEqual(subsequence,
			                                    StringComparer
				                                    .InvariantCultureIgnoreCase))
		               ?.GetItem2() ?? -1;
	}

	/// <summary>
	///     Called from method 'Connect'.
	/// </summary>
	/// <exception cref="T:System.InvalidOperationException"></exception>
	private void ReadServerVersion()
	{
		// Stores either the text after Firebird up to the next space or, when Firebird is absent,
		// the whole string unchanged.
		var s1 = NativeConnection.ServerVersion;
		if (s1 != null)
		{
			var firebirdIndex = s1.IndexOfSimple("Firebird");
			if (firebirdIndex >= 0)
			{
				// Adding 9 skips the eight letters of Firebird and the following space. For
				// Firebird 4.0.6 Release Candidate 1, firebirdIndex is 0 and the space is at 14,
				// so the substring from 9 of length 5 is 4.0.6.
				var spaceAfterVersion = s1.IndexOf(' ', firebirdIndex + 9);
				//"Firebird 4.0.6 Release Candidate 1"

				var s2 = spaceAfterVersion >= 0
					             ? s1.Substring(firebirdIndex + 9,
						             spaceAfterVersion - firebirdIndex - 9)
					             : s1.Substring(firebirdIndex + 9);

				ParentServer.Version = s2;
				return;
			}

			//"WI-V10.12.34567"
			ParentServer.Version = s1;
		}
	}

	private ResultTuple TryClientLibrary(string clientLibrary)
	{
		ResultTuple result;
		// The probe uses a copy with Server cleared and ClientLibrary set, so a failed probe
		// leaves this instance's Info untouched.
		var info = Info with
		             {
			             Server = null, ClientLibrary = clientLibrary
		             };
		try
		{
			// A throwaway instance with the fallback off tests the library, so a failing probe
			// cannot start another chain of embedded attempts; it is disconnected once TryConnect
			// returns.
			var db = new
				FirebirdDatabase(info) { TryEmbeddedConnection = false };
			result = db.TryConnect();
			db.Disconnect();
		}
		catch (Exception x) { result = ResultTuple.Failure(x, "P"); }

		// Only after a successful probe is the new info adopted, the parent server given a
		// connection built from it, and Connect run again; that nested Connect cannot re-enter the
		// fallback because the flag is already false.
		if (result.Ok)
		{
			Info                     = info;
			ParentServer.Connection = new FirebirdConn(Info);
			Connect();
			return ResultTuple.Success;
		}

		// The failure carries no message; TryConnectEmbedded passes it on only for the last
		// library tried.
		return ResultTuple.Fail;
	}

	/// <exception cref="T:System.ArgumentNullException"><paramref name="column" /> is <see langword="null" />.</exception>
	private string ExpandedColumnName(IndexColumn column) => Expanded(column.Name);
}
