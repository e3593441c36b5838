/*
 * Serves as the engine-neutral base for database connections: subclasses supply Connect, the
 * command, parameter and adapter factories and metadata fetching, and this code builds connection
 * repair, SSH tunnelling, reading, executing and transactions on top of them. Every SQL call goes
 * through PrepareCommand, which logs the text, builds the command with the abstract GetCommand,
 * attaches the current Transaction and the parameters, and records it as CurrentCommand. When
 * reading or executing fails, FixConnection runs before the exception is rethrown; it reports the
 * error and, when allowed, reconnects and reopens a transaction that was open. With DryRun set,
 * commands are still prepared but never run.
 */
using Meta.Interfaces;
using Meta.Model;
using Meta.Readers;
using Renci.SshNet;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Data;
using System.Data.Common;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Util;
using Util.Extensions;

namespace Meta
{
	[DebuggerDisplay("{DebuggerDisplay,nq}")]
	public abstract partial class Database : IDatabase, IConnValidation, IAsyncDisposable, ISqlGenerator
	{

		#region Fields

		private bool unicodeEnabled;
		private bool overridingSystemValueSupported;
		private bool partitionsSupported;
		private bool multiColumnDistributionSupported;
		private bool extendedStringsSupported;
		private Server parentServer;
		private bool shouldFixConnection;
		protected SshClient sshClient;
		private string applicationVersionBuild;
		private IDbTransaction currentTransaction;
		private IDbCommand activeCommand;
		private QualifiedName databaseName;
		private string customDescriptionText;
		private string ownerName;
		private string catalog;
		private string collation;
		private string encoding;
		private IdentifierComparisonMode comparisonMode;
		private MetadataContainer metadataContainer;
		private bool metadataFetched;
		private string defaultSchemaName;
		private Action<string, string> ReportWarning;
		private EngineType? engineType;
		private bool dryRun;
		private bool? localInfile;
		private int? commandTimeoutOverride;
		private int? compatibilityLevel;

		/// <summary>
		/// Created empty, and an immutable set cannot gain entries in place.
		/// </summary>
		private readonly ImmutableHashSet<string> reservedColumnNames = ImmutableHashSet.Create<string>();

		private readonly DbLogger dbLogger = new();

		#endregion

		#region Abstract members

		/// <summary>
		/// Engine-specific hooks; Connected, NativeConnection and the transaction methods read
		/// ParentServer.Connection, so FixConnection and TransactionBegin depend on Connect leaving
		/// that connection usable.
		/// </summary>
		public abstract void Connect();
		/// <summary>
		/// PrepareCommand calls this for every read and execute, passing the caller's timeout (30
		/// unless given).
		/// </summary>
		public abstract DbCommand GetCommand(string sql, int timeout = 30);
		public abstract DbParameter GetParameter(CommandParameter parameter);
		public abstract DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter);
		public abstract DbDataAdapter GetAdapter(string sql);
		protected abstract DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size);
		public abstract void FetchTables(bool includeViews);
		public abstract Table NewTable(QualifiedName name);
		public abstract void FetchSingleTableColumns(Table table, bool includeViews);
		public abstract void FetchSingleTableIndexes(Table tableFilter);
		public abstract void FetchSingleTableConstraints(Table tableFilter);
		public abstract LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes);

		#endregion

		#region Capabilities

		public virtual bool IsRelational => true;
		public virtual bool IsHierarchical => false;
		/// <summary>
		/// Unlike most capabilities this one has a public setter; it is false until set.
		/// </summary>
		public virtual bool IsUnicode { get => unicodeEnabled; set => unicodeEnabled = value; }
		public virtual bool CanCreateBlankDatabase => false;
    	public virtual bool SupportsCdcOnAllTables => false;
		public virtual bool SupportsIndexes => true;
		public virtual bool SupportsForeignKeys => true;
		/// <summary>
		/// Protected setters let a subclass switch these on; each is false until then.
		/// </summary>
		public virtual bool SupportsOverridingSystemValue { get => overridingSystemValueSupported; protected set => overridingSystemValueSupported = value; }
		public virtual bool SupportsPartitions { get => partitionsSupported; protected set => partitionsSupported = value; }
		public virtual bool SupportsDistribution => false;
		public virtual bool SupportsMultiColumnDistribution { get => multiColumnDistributionSupported; protected set => multiColumnDistributionSupported = value; }
		public virtual bool SupportsSpatial { get; set; }
		public bool SupportsExtendedStrings { get => extendedStringsSupported; set => extendedStringsSupported = value; }
		public virtual bool UsesFileStreaming => false;
		public virtual bool DetectsIncrementsFromTriggers => false;
		public virtual bool CanReadAllMetadataAtOnce => false;
		public virtual bool SupportsUserDataTypes => false;
		public virtual bool SupportsComputedColumns => false;
		public virtual bool SupportsNullablePrimaryKey => false;

		/// <summary>
		/// Whether or not to do an import metadata, default is false
		/// </summary>
		public virtual bool ShouldImport => false;

		public virtual bool HasIngestion => false;

		/// <summary>
		/// True by default only for relational engines whose Engine is not streamable.
		/// </summary>
		public virtual bool SupportsSingleInserts => IsRelational && !Engine.IsStreamable;

		public virtual bool ShouldTruncate => false;
		public virtual bool OnlyWarmTables => false;
        public virtual bool SupportsTableCreation => true;
		#endregion

		#region Connectivity

		public Server ParentServer { get => parentServer; protected set => parentServer = value; }

		public bool ShouldFixConnection { get => shouldFixConnection; set => shouldFixConnection = value; }

		/// <summary>
		/// The null-conditional gives null when ParentServer has no connection, but ParentServer
		/// itself must not be null.
		/// </summary>
		public virtual IDbConnection NativeConnection => this.ParentServer.Connection?.DbConnection;

		/// <summary>
		/// False when there is no connection object or its state is anything but Open, such as
		/// Closed or Broken.
		/// </summary>
		public virtual bool Connected => this.ParentServer.Connection?.DbConnection?.State == ConnectionState.Open;

		/// <summary>
		/// Connects to this engine asynchronously
		/// </summary>
		public async Task<ResultTuple> ConnectAsync()
		{
			// Connect runs on the thread pool, and any exception it throws surfaces through the
			// await; unlike TryConnectAsync, nothing is caught, and Success is returned once
			// Connect completes.
			await Task.Run(Connect);
			return ResultTuple.Success;
		}


		/// <summary>
		/// Tries to connect with the credentials saved in this <see cref="Meta.Database"/>
		/// </summary>
		public ResultTuple TryConnect()
		{
			try
			{
				// Connecting is skipped when the connection is already open, so repeated calls are
				// cheap; an exception becomes a Failure naming the engine and Description.
				if (!this.Connected)
					this.Connect();
				return ResultTuple.Success;
			}
			catch (Exception ex)
			{
				return ResultTuple.Failure($"Failure to connect to {this.Engine} using \"{Description}\" {Environment.NewLine}", ex, "meta.cancelled_in_tryconnect");
			}
		}

        /// <summary>
        /// Same as TryConnect, but Connect runs on the thread pool.
        /// </summary>
        public async Task<ResultTuple> TryConnectAsync()
        {
            try
            {
                if (!this.Connected)
                    await Task.Run(this.Connect);

                return ResultTuple.Success;
            }
            catch (Exception ex)
            {
                return ResultTuple.Failure($"Failure to connect to {this.Engine} using \"{Description}\" {Environment.NewLine}", ex, "meta.cancelled_in_tryconnect");
            }
        }

        public virtual void Disconnect()
		{
			// The database connection is closed first, while the forwarded port it may be using
			// still exists, and only then is the SSH tunnel torn down.
			ParentServer.Connection?.DbConnection?.Close();
			CloseSshTunnel();
		}

		/// <summary>
		/// Logs the failure and returns false instead of throwing.
		/// </summary>
		public bool TryDisconnect()
		{
			try
			{
				Disconnect();
				return true;
			}
			catch (Exception v)
			{
				Util.Helper.DebugLog(v, null, "meta.cancelled_in_trydisconnect");
			}
			return false;
		}

		/// <summary>
		/// Disconnect runs under RunWithTimeout(10000); an error is not thrown but passed to
		/// errorAction, with a different key for a target or a source connection.
		/// </summary>
		public Task DisconnectWithTimeout(bool isTarget, Action<string, string> errorAction)
		{
			return new Action(delegate
             {
                 try
                 {
                     this.Disconnect();
                 }
                 catch (Exception ex)
                 {
                     errorAction(isTarget ? "connection.failure_disconnecting" : "connection.failure_disconnecting_source", ex.Safe());
                 }
             }).RunWithTimeout(10000);
		}

		public void FixConnection(Exception exception = null, string sql = null)
		{
			// Reporting comes before any reconnect, so the event sees the error and SQL that
			// caused the repair.
			if (ShouldReportSqlError)
			{
				List<CommandParameter> list = new List<CommandParameter>();
				// When the SQL ends in a semicolon, a single parameter named by
				// ParameterPlaceholder(0) with value ";" is attached to the report.
				if (sql != null && sql.EndsWith(";"))
				{
					list.Add(new CommandParameter(ParameterPlaceholder(0), ";", ColumnType.NVARCHAR));
				}
				// The last three logger entries are passed in reverse order; without SQL the DML
				// type is null and the text "(No Sql)".
				this.ParentServer.FireSqlRowErrorEvent(exception, sql, 0L, Logger.PreviousEntries.Take(3).Reverse(), 3, (sql == null) ? null : DmlType.Unknown, (sql == null) ? "(No Sql)" : "Unknown", narrow: false, list.ToArray());
			}
			// Nothing is repaired when there is no connection object, or for Fabric engines whose
			// connection is still Open; for other engines even an open connection is reset.
			if ((NativeConnection == null) || ((NativeConnection?.State == ConnectionState.Open) && Engine.Type.IsFabricEngine()))
			{
				return;
			}
			// Read before TransactionFinish clears Transaction, so a transaction can be restarted
			// on the new connection.
			bool transactionExists = TransactionExists;
			if (ShouldFixConnection)
			{
				// Cleared during the repair so that a FixConnection call made while reconnecting
				// does not start a second reconnect.
				ShouldFixConnection = false;
				try
				{
					// Pending work is committed, or rolled back if the commit fails, before
					// disconnecting; the transaction begun afterwards is a new one with the default
					// isolation level.
					TransactionFinish();
					TryDisconnect();
					Connect();
					if (transactionExists)
					{
						TransactionBegin();
					}
				}
				finally
				{
					ShouldFixConnection = true;
				}
			}
		}

		public bool ShouldReportSqlError { get; set; } = true;

		private ResultTuple OpenSshTunnel(string dbServer, int dbPort)
		{
			// An existing tunnel that SshTunnelMatches accepts is reused without reconnecting.
			var parsed = new CursorState { Name2 = dbServer, Index = dbPort };
			if (SshTunnelMatches(Info, ref parsed))
			{
				return ResultTuple.Success;
			}
			List<AuthenticationMethod> list = new List<AuthenticationMethod>();
			// Each method checks its own credentials and throws with a message key; any other
			// SshAuthentication value adds no method to the list.
			if (Info.SshAuthentication == SshAuthenticationMethod.UsernamePassword)
			{
				if (Info.SshUsername.IsNullOrWhiteSpace())
				{
					throw new ArgumentOutOfRangeException("SshUsername", "meta.missing_credentials_ssh");
				}
				if (Info.SshPassword.IsNullOrWhiteSpace())
				{
					throw new ArgumentOutOfRangeException("SshPassword", "meta.missing_credentials_ssh_password");
				}
				list.Add(new PasswordAuthenticationMethod(Info.SshUsername, Info.SshPassword));
			}
			else if (Info.SshAuthentication == SshAuthenticationMethod.KeyFile)
			{
				if (Info.SshUsername.IsNullOrWhiteSpace())
				{
					throw new ArgumentOutOfRangeException("SshUsername", "meta.missing_credentials_ssh");
				}
				if (Info.SshKeyFile.IsNullOrWhiteSpace())
				{
					throw new ArgumentOutOfRangeException("SshKeyFile", "meta.missing_keyfile_ssh");
				}
				if (!File.Exists(Info.SshKeyFile))
				{
					throw new ArgumentException("meta.keyfile_not_found" + Info.SshKeyFile, "SshKeyFile");
				}
				// The key file password is used only when it has content.
				PrivateKeyAuthenticationMethod item = (Info.SshKeyFilePassword.HasContent() ? new PrivateKeyAuthenticationMethod(Info.SshUsername, new PrivateKeyFile(Info.SshKeyFile, Info.SshKeyFilePassword)) : new PrivateKeyAuthenticationMethod(Info.SshUsername, new PrivateKeyFile(Info.SshKeyFile)));
				list.Add(item);
			}
			ConnectionInfo connectionInfo = new ConnectionInfo(Info.SshServer, Info.SshPort, Info.SshUsername, list.ToArray())
			{
				Timeout = TimeSpan.FromSeconds(30.0)
			};
			try
			{
				this.sshClient = new SshClient(connectionInfo);
				this.sshClient.Connect();
			}
			catch (Exception ex)
			{
				// Connection failures are wrapped in an exception naming the SSH server and port;
				// sshClient has already been assigned at this point.
				throw new Exception("(SSH) Failure to ssh to " + Info.SshServer + " through port " + Info.SshPort, ex);
			}
			if (!this.sshClient.IsConnected)
			{
				// A client that connected without throwing but reports not connected yields a
				// Failure result rather than an exception.
				return ResultTuple.Failure("Failure to ssh to " + Info.SshServer + " through port " + Info.SshPort, "meta.ssh_connection_failure");
			}
			ForwardedPortLocal forwardedPortLocal = new ForwardedPortLocal("127.0.0.1", (uint)Info.SshLocalForwardingPort, dbServer, Convert.ToUInt32(dbPort));
			this.sshClient.AddForwardedPort(forwardedPortLocal);
			forwardedPortLocal.Start();
			// On this failure the SSH client stays connected and is kept in sshClient.
			if (!forwardedPortLocal.IsStarted)
			{
				return ResultTuple.Failure($"Failure to forward from localhost port {Info.SshLocalForwardingPort} to database port {dbPort}", "meta.ssh_connection_failure");
			}
			return ResultTuple.Success;
		}

		protected void CloseSshTunnel()
		{
			// Acts on any existing client; only a connected one is disconnected first.
			if (this.sshClient != null)
			{
				if (this.sshClient.IsConnected)
					this.sshClient.Disconnect();
				// Ports are removed one at a time, always taking the first, so the collection is
				// not changed while being enumerated; the cast holds for the local ports added by
				// OpenSshTunnel.
				while (this.sshClient.ForwardedPorts.Any())
				{
					ForwardedPortLocal forwardedPortLocal = (ForwardedPortLocal)this.sshClient.ForwardedPorts.First();
					this.sshClient.RemoveForwardedPort(forwardedPortLocal);
					forwardedPortLocal.Dispose();
				}
				this.sshClient.Dispose();
				this.sshClient = null;
			}
		}

		protected ResultTuple ReopenSshTunnel(string dbServer = null, int? dbPort = null)
		{
			CloseSshTunnel();
			// Server and port default to Info.Server and Info.Port.
			return OpenSshTunnel(dbServer ?? Info.Server, dbPort ?? Info.Port);
		}

		#region Version object

		public virtual string Version => ParentServer.Version;

		public int MajorVersion => Util.Helper.MajorVersion(Version);

		/// <summary>
		/// "15.4.2" gives 4, "15" gives 0, and a non-numeric part such as "15.x" leaves TryParse's
		/// 0.
		/// </summary>
		public int MinorVersion
		{
			get
			{
				int result = 0;
				if (!Version.IsNullOrWhiteSpace())
				{
					string[] array = Version.Split('.');
					if (array.Length > 1)
					{
						int.TryParse(array[1], out result);
					}
				}
				return result;
			}
		}

		/// <summary>
		/// "15.4.2" gives 2 and "15.4" gives 0; unlike MinorVersion it uses Convert.ToInt32, so a
		/// part like "2-beta" throws FormatException.
		/// </summary>
		private int PatchVersion()
		{
			if (Version.IsNullOrWhiteSpace())
			{
				return 0;
			}
			string[] array = Version.Split('.');
			if (array.Length <= 2)
			{
				return 0;
			}
			return Convert.ToInt32(array[2]);
		}



		public string ApplicationNameVersionBuild { get => applicationVersionBuild; set => applicationVersionBuild = value; }


		/// <summary>
		/// Compares the server-reported Version through Util.Helper.VersionAtLeast.
		/// </summary>
		public bool VersionAtLeast(string required)
		{
			return Util.Helper.VersionAtLeast(Version, required);
		}

		#endregion

	
		/// <summary>
		/// The command is prepared even in a dry run, so it is still logged and becomes
		/// CurrentCommand; on failure FixConnection runs and the original exception is rethrown.
		/// </summary>
		public virtual IDataReader GetReader(string sql, int timeout = 30, params ReadOnlySpan<CommandParameter> parameters)
		{
			try
			{
				DbCommand rdr = PrepareCommand(sql, timeout, parameters);
				IDataReader returnRdr;
				if (this.DryRun)
				{
					returnRdr = EmptyReader.Instance;
					return returnRdr;
				}
				returnRdr = rdr.ExecuteReader();
				return returnRdr;
			}
			catch (Exception ex)
			{
				FixConnection(ex, sql);
				throw;
			}
		}

		/// <summary>
		/// Any exception, including one rethrown after FixConnection, becomes a Failure result.
		/// </summary>
		public Result<IDataReader> GetReaderSafe(string sql, int timeout = 30, params ReadOnlySpan<CommandParameter> parameters)
		{
			try
			{
				return Result<IDataReader>.Success(GetReader(sql, timeout, parameters));
			}
			catch (Exception ex)
			{
				return Result<IDataReader>.Failure(ex, "meta.fail_connecting");
			}
		}

		/// <summary>
		/// A null parameters array converts to an empty span in PrepareCommand, so no parameters
		/// are added.
		/// </summary>
		public virtual async Task<IDataReader> GetReaderAsync(string sql, int timeout = 30, CommandParameter[] parameters = null, CancellationToken cancellation = default)
		{
			try
			{
				DbCommand rdr = PrepareCommand(sql, timeout, parameters);
				IDataReader returnRdr;
				if (this.DryRun)
				{
					returnRdr = EmptyReader.Instance;
				}
				else
				{
					returnRdr = await rdr.ExecuteReaderAsync(cancellation);
				}
				return returnRdr;
			}
			catch (Exception ex)
			{
				FixConnection(ex, sql);
				throw;
			}
		}

		public async Task<Result<IDataReader>> GetReaderSafeAsync(string sql, int timeout = 30, CommandParameter[] parameters = null, CancellationToken cancellation = default)
		{
			try
			{
				return Result<IDataReader>.Success(await GetReaderAsync(sql, timeout, parameters, cancellation));
			}
			catch (Exception ex)
			{
				return Result<IDataReader>.Failure(ex, "Exception while getting reader");
			}
		}

		/// <summary>
		/// The script runs as a single reader query with no parameters.
		/// </summary>
		public virtual Task<Result<IDataReader>> ExecuteScriptReaderSafe(string sqlCommand, int timeout = 30, CancellationToken cancellation = default)
		{
			return GetReaderSafeAsync(sqlCommand, timeout, null, cancellation);
		}

		#region Reader API's

		protected DbDataReader GetDbReader(string sql, int timeout = 30) => (DbDataReader)GetReader(sql, timeout);

		public bool ProcessRecordsSafe(string sql, Action<IDataRecord> processRecord, Action<IDataReader> getOrdinals = null, CancellationToken cancellation = default)
		{
			// Timeout 0 is passed through; a failed result's Value is handed on, and ReadRecords
			// returns false for a null reader.
			IDataReader rdr = GetReaderSafe(sql, 0).Value;
			return ReadRecords(processRecord, getOrdinals, rdr, cancellation);
		}

		public async Task<bool> ProcessRecordsSafeAsync(string sql, Action<IDataRecord> processRecord, Action<IDataReader> getOrdinals = null, CancellationToken cancellation = default)
		{
			IDataReader rdr = (await GetReaderSafeAsync(sql, 0, null, cancellation)).Value;
			return ReadRecords(processRecord, getOrdinals, rdr, cancellation);
		}

		/// <summary>
		/// A null DataTable gives a null reader and so false; exceptions from getDataTable are
		/// logged and give false.
		/// </summary>
		public bool ProcessRecordsSafe(Func<DataTable> getDataTable, Action<IDataRecord> processRecord, Action<IDataReader> getOrdinals = null, CancellationToken cancellation = default)
		{
			try
			{
				DataTable dataTable = getDataTable();
				DataTableReader rdr = dataTable?.CreateDataReader();
				return ReadRecords(processRecord, getOrdinals, rdr, cancellation);
			}
			catch (Exception ex)
			{
				Util.Helper.DebugLog(ex, "meta.failed_to_select_records");
				return false;
			}
		}

		/// <summary>
		/// Owns and disposes the reader; true means the loop ended, even when it was cancelled or
		/// some rows failed.
		/// </summary>
		private static bool ReadRecords(Action<IDataRecord> processRecord, Action<IDataReader> getOrdinals, IDataReader rdr, CancellationToken cancellation)
		{
			if (rdr == null)
			{
				return false;
			}
			try
			{
				using IDataReader dataReader = rdr;
				getOrdinals?.Invoke(dataReader);
				while (dataReader.Read())
				{
					// Checked after each Read, so the row just read is not processed once
					// cancellation is requested.
					if (cancellation.IsCancellationRequested)
					{
						break;
					}
					try
					{
						processRecord(dataReader);
					}
					catch (Exception ex)
					{
						// A failing row is logged and skipped, so one bad record does not stop the
						// read.
						Util.Helper.DebugLog(ex, dataReader, "meta.failure_load_table_row", "meta.failure_to_process_record");
					}
				}
				return true;
			}
			catch (Exception ex2)
			{
				// Errors from getOrdinals or Read itself end the read and give false.
				Util.Helper.DebugLog(ex2, "meta.assume_bad_rdr_connection", "meta.failure_to_process_record");
				return false;
			}
		}

		/// <summary>
		/// selectedColumnNames is not used here; only the expressions shape the query.
		/// </summary>
		public virtual IDataReader GetTableReader(QualifiedName tableName, IEnumerable<string> selectedColumnNames, IEnumerable<string> selectedColumnExpressions, string whereClause = null, int timeout = 30)
		{
			return GetReader(GetTableReaderSql(tableName, selectedColumnExpressions, whereClause), timeout);
		}

		public virtual Task<IDataReader> GetTableReaderAsync(QualifiedName tableName, IEnumerable<string> selectedColumnNames, IEnumerable<string> selectedColumnExpressions, string whereClause = null, int timeout = 30, CancellationToken cancellation = default)
		{
			// The reader is built synchronously and wrapped in a completed task; cancellation is
			// not used.
			return GetTableReader(tableName, selectedColumnNames, selectedColumnExpressions, whereClause, timeout).ToTask();
		}

		/// <summary>
		/// Expressions ["a", "b"] with whereClause "x &gt; 1" give "Select a, b From &lt;expanded
		/// name&gt; Where x &gt; 1"; no expressions give "Select *", and the clause is inserted as
		/// given.
		/// </summary>
		public string GetTableReaderSql(QualifiedName tableName, IEnumerable<string> selectedColumnExpressions, string whereClause = null)
		{
			string text = Expanded(QualifiedName.ParsedCaseSensitivity(tableName, NameComparisonMode));
			string text2 = (whereClause.HasContent() ? " Where " + whereClause : null);
			string arg = ((selectedColumnExpressions.Any()) ? string.Join(", ", selectedColumnExpressions) : "*");
			return $"Select {arg} From {text}{text2}";
		}

		#endregion

		#region Transactions

		public IDbTransaction Transaction { get => currentTransaction; protected set => currentTransaction = value; }

		public bool TransactionExists => Transaction != null;

		/// <summary>
		/// Without a transaction the commit succeeds; when the commit fails, a rollback runs and
		/// the commit's failure is returned.
		/// </summary>
		public Result TransactionFinish()
		{
			Result result = TransactionCommit();
			if (!result)
			{
				TransactionRollback();
			}
			return result;
		}

		/// <summary>
		/// Any existing transaction is finished first, so only one is open at a time; with no
		/// native connection Transaction stays null.
		/// </summary>
		public void TransactionBegin(IsolationLevel? isolationLevel = null)
		{
			TransactionFinish();
			Transaction = ((!isolationLevel.HasValue) ? NativeConnection?.BeginTransaction() : NativeConnection?.BeginTransaction(isolationLevel.Value));
		}

		/// <summary>
		/// If Commit throws, Transaction is left set, which lets TransactionFinish roll it back.
		/// </summary>
		public virtual Result TransactionCommit()
		{
			try
			{
				if (Transaction != null)
				{
					Transaction.Commit();
					Transaction.Dispose();
					Transaction = null;
				}
				return Result.Successful;
			}
			catch (Exception ex)
			{
				return Result.Failure(ex, "exception while committing dml transaction");
			}
		}

		/// <summary>
		/// Rollback errors are only logged, and the finally block always disposes and clears the
		/// transaction.
		/// </summary>
		public void TransactionRollback()
		{
			try
			{
				Transaction?.Rollback();
			}
			catch (Exception v)
			{
				Util.Helper.DebugLog(v);
			}
			finally
			{
				Transaction?.Dispose();
				Transaction = null;
			}
		}

		#endregion

		#region Executing

		public IDbCommand CurrentCommand { get => activeCommand; private set => activeCommand = value; }

		private DbCommand PrepareCommand(string sql, int timeout, params ReadOnlySpan<CommandParameter> parameters)
		{
			Logger.LogTrace(sql);
			DbCommand command = GetCommand(sql, timeout);
			// Every command joins the current transaction, or none when Transaction is null.
			command.Transaction = (DbTransaction)Transaction;

			AddParametersToCommand(command, parameters);

			// The reference stays after ExecuteSql disposes the command, so CurrentCommand may
			// point to a disposed command.
			CurrentCommand = command;
			return command;
		}

		public void AddParametersToCommand(DbCommand command, params ReadOnlySpan<CommandParameter> parameters)
		{
			foreach (CommandParameter parameter in parameters)
			{
				AddParameterToCommand(command, parameter);
			}
		}

		public virtual void AddParameterToCommand(DbCommand command, CommandParameter parameter)
		{
			DbParameter parameter1 = GetParameter(parameter);
			command.Parameters.Add(parameter1);
		}

		public virtual string ParameterPlaceholder(int index) => $"@{index}";

		public virtual string ParameterName(int index) => $"@{index}";

		public virtual bool UseParameterizedDml(ColumnType type) => true;

		public virtual bool SqlValueTruncates(SimpleDataType dataType, object value) => false;

		public virtual int DmlBatchStatements => 1;

		public virtual int DmlBatchMaxParameters => 2000;

		public virtual CommandParameter[] GetSanitizedParameterVar(object[] values, ColumnType[] types, bool[] notNulls)
		{
			var parameters = new List<CommandParameter>();
			for (int i = 0; i < values.Length; i++)
			{
				parameters.Add(new CommandParameter(this.ParameterName(i), values[i], types[i]));
			}
			return parameters.ToArray();
		}

		public string SqlParameter(ColumnType columnType, object value)
		{
			return ParentServer.SqlParameter(columnType, value);
		}

		public virtual int ExecuteSql(string sqlCommand, int timeout = 30) => ExecuteSql(sqlCommand, null, timeout);

		/// <summary>
		/// In a dry run the command is prepared and then disposed, and -1 is returned.
		/// </summary>
		public virtual int ExecuteSql(string sqlCommand, CommandParameter[] parameters, int timeout = 30)
		{
			try
			{
				using DbCommand cmd = PrepareCommand(sqlCommand, timeout, parameters);
				if (this.DryRun)
				{
					return -1;
				}
				return cmd.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				FixConnection(ex, sqlCommand);
				throw;
			}
		}

		public Task<int> ExecuteSqlAsync(string sqlCommand, int timeout = 30) => ExecuteSqlAsync(sqlCommand, null, timeout);

		/// <summary>
		/// Same as ExecuteSql, but awaits ExecuteNonQueryAsync and disposes the command
		/// asynchronously.
		/// </summary>
		public virtual async Task<int> ExecuteSqlAsync(string sqlCommand, CommandParameter[] parameters, int timeout = 30)
		{
			try
			{
				await using DbCommand cmd = PrepareCommand(sqlCommand, timeout, parameters);
				if (this.DryRun)
				{
					return -1;
				}
				return await cmd.ExecuteNonQueryAsync();
			}
			catch (Exception ex)
			{
				FixConnection(ex, sqlCommand);
				throw;
			}
		}

		/// <summary>
		/// FixConnection has already run inside ExecuteSql before the exception becomes a Failure.
		/// </summary>
		public ResultTuple ExecuteSqlSafe(string sqlCommand, int timeout = 30)
		{
			try
			{
				ExecuteSql(sqlCommand, null, timeout);
				return ResultTuple.Success;
			}
			catch (Exception ex)
			{
				return ResultTuple.Failure(ex, "meta.failure_execute");
			}
		}

		#endregion

		#endregion

		#region Constructors

		/// <summary>
		/// Name pairs the server's name with the optional database name, and a metadata container
		/// is created for this instance.
		/// </summary>
		protected Database(Server parentServer, string name = null)
		{
			ParentServer = parentServer;
			Name = new QualifiedName(parentServer.Name, name);
			SetMetadata(new MetadataContainer(this));
		}
		#endregion
	}
}
