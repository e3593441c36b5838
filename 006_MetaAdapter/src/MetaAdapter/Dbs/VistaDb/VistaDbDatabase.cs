/*
 * Reads the schema of one VistaDB file database and turns it into the shared model, and runs
 * commands against it. It also creates, drops and compacts the database files. Creator registers
 * factories so the generic layer can build this class and its columns for EngineType.VistaDB.
 * Connect must run first: every schema fetch and command goes through NativeConnection, which is
 * the server's shared connection cast to the VistaDB type. Table-level fetches clear the table's
 * columns, indexes or constraints and then refill them. The FetchAll methods refill the inherited
 * IndexInfos and FkInfos lists and return a copy as an array.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Threading.Tasks;
using Meta;
using Meta.Model;
using Util;
using Meta.Interfaces;
using static Util.Helper;
using VistaDB;
using VistaDB.DDA;
using VistaDB.Provider;
using MetaAdapter.Dbs.VistaDb;
using Util.Extensions;
using Index = Meta.Model.Index;
using Constraint = Meta.Model.Constraint;

namespace MetaAdapter.Dbs.VistaDb;

public class VistaDbDatabase : Database, IDatabaseList
{
	public VistaDbDatabase (Server parentServer, string name) : base (parentServer, name){}

	/// <summary>
	/// The server is built from the same info, and info.Database, which is the file path, becomes
	/// the database name.
	/// </summary>
	public VistaDbDatabase (ConnInfo info) : this (new VistaDbServer (info), info.Database)
	{
		Info = info;
	}

	/// <summary>
	/// Equal to DateTime.MinValue, 1 January of year 1.
	/// </summary>
	public static readonly DateTime DateTimeZeroConst = new (1, 1, 1);

	/// <summary>
	/// Until this runs, neither factory table holds an entry for EngineType.VistaDB from this
	/// class.
	/// </summary>
	public static void Creator ()
	{
		IDatabase.creators[EngineType.VistaDB] = connectionInfo => new VistaDbDatabase (connectionInfo);
		TableColumn.Creator[EngineType.VistaDB] =
			(engine, name) => new VistaDbColumn (name, engine);
	}

	public IDatabaseList GetDatabase (ConnInfo connInfo) => new VistaDbDatabase (connInfo);

	/// <summary>
	/// Always an empty list, since nothing here lists database files.
	/// </summary>
	public Task<string[]> GetDatabaseList ()
		=> Array.Empty<string> ()
			.ToTask ();

	/// <summary>
	/// True only when all three hold: the server is localhost, the path is on a local drive and the
	/// file is there.
	/// </summary>
	public Task<bool> DatabaseExists ()
		=>
			(IsLocalhost (Info.Server) && IsPathOnLocalDrive (Info.Database) && File.Exists (Info.Database)).ToTask ();

	/// <summary>
	/// Throws InvalidCastException if the server's connection is not a VistaDBConnection.
	/// </summary>
	public VistaDBConnection NativeConnection => (VistaDBConnection) ParentServer.Connection.DbConnection;

	public override void Connect ()
	{
		ParentServer.Connection.UseDatabase (Name.Name);
		OpenConnection (ParentServer.Connection.DbConnection);
		ParentServer.Version = NativeConnection.ServerVersion;
		// A version of "5.1.2" gives MinorVersion 1 and BuildVersion 2. Shorter strings leave the
		// missing parts as they were.
		string[] versionNumbers = ParentServer.Version.Split ('.');

		if (versionNumbers.Length >= 2)
		{
			ParentServer.MinorVersion = Convert.ToInt32 (versionNumbers[1]);
		}

		if (versionNumbers.Length >= 3)
		{
			ParentServer.BuildVersion = Convert.ToInt32 (versionNumbers[2]);
		}
	}

	void OpenConnection (DbConnection connection)
	{
		ParentServer.Connection.DbConnection.Open ();
	}

	public override bool CanCreateBlankDatabase => true;

	public override Task<ResultTuple> CreateDatabaseAsync (ConnInfo info,
		Action<(string started, string succeeded)> callback = null)
	{
		string filePath = Path.GetFullPath (info.Database);
		// The folder is made first so the copy has somewhere to land, and a failure is returned
		// without copying.
		ResultTuple result = ForceCreateDirectory (filePath);

		if (!result.Ok)
		{
			return result.ToTask<ResultTuple> ();
		}

		// Copies the template next to the assembly. File.Copy without overwrite throws if the
		// target file already exists.
		File.Copy (Path.Combine (AssemblyFolder, "blank.vdb5"), filePath);
		return ResultTuple.Success.ToTask<ResultTuple> ();
	}

	public override void FetchTables (bool includeViews)
	{
		ClearTables ();
		var rows = NativeConnection.GetSchema ("Tables").Rows;

		foreach (DataRow row in rows)
		{
			if (AsString (row["TABLE_TYPE"]) == "SYSTEM TABLE")
			{
				continue;
			}

			AddTable (new QualifiedName (AsString (row["TABLE_SCHEMA"]), AsString (row["TABLE_NAME"])));
		}
	}

	public override void FetchSingleTableColumns (Table table, bool includeViews)
	{
		// The null first and last restrictions leave those slots open. Only the schema, when the
		// name has one, and the table name filter the rows.
		var rows = NativeConnection
			.GetSchema ("Columns",
				new[] { null, table.Name.HasParent () ? table.Name.Parent : null, table.Name.Name, null })
			.Rows;
		table.ClearColumns ();

		foreach (DataRow row in rows)
		{
			TableColumn tableColumn = table.AddColumn ((string) row["COLUMN_NAME"]);
			tableColumn.NotNull = !(bool) row["IS_NULLABLE"];
			string typeName = row["DATA_TYPE"].ToString ();
			tableColumn.ParseTypeName (typeName);
			tableColumn.Default =
				Engine.ParseDefaultValue (AsString (row["COLUMN_DEFAULT"]), tableColumn.DataType.ColumnType);
			ColumnDataType columnDataType = tableColumn.DataType;
			object colLength = row["CHARACTER_MAXIMUM_LENGTH"];
			object intervalLengthLen = row["DATETIME_PRECISION"];
			object numPrecLen = row["NUMERIC_SCALE"];

			// The character length becomes Precision only for non-numeric types. Otherwise the
			// datetime precision is used, if present. A varchar(50) gets Precision 50, and a
			// numeric column skips its character length.
			if (!(colLength is DBNull) && !Util.Helper.IsNumber (tableColumn.DataType.ColumnType))
			{
				columnDataType.Precision = Convert.ToInt32 (colLength);
			}
			else if (!(intervalLengthLen is DBNull))
			{
				columnDataType.Precision = Convert.ToInt32 (intervalLengthLen);
			}

			// Scale is set whenever the engine reports a numeric scale, apart from the Precision
			// choice above.
			if (!(numPrecLen is DBNull))
			{
				columnDataType.Scale = Convert.ToInt32 (numPrecLen);
			}
		}
	}

	public override Table NewTable (QualifiedName name) => new VistaDbTable (name, this);

	public override void FetchSingleTableIndexes (Table table)
	{
		table.ClearIndexes ();

		var restrictions = new[]
		{
			null, table.Name.HasParent () ? table.Name.Parent : null, table.Name.Name, null
		};

		var indexRows = NativeConnection.GetSchema ("Indexes", restrictions).Rows;

		foreach (DataRow row in indexRows)
		{
			Index tableIndex = table.AddIndex ((string) row["INDEX_NAME"]);

			// Primary is checked after Unique, so an index flagged as both ends up as Primary.
			if ((bool) row["UNIQUE"])
			{
				tableIndex.Type = IndexType.Unique;
			}

			if ((bool) row["PRIMARY"])
			{
				tableIndex.Type = IndexType.Primary;
			}
		}

		// Index columns are read after all indexes exist, so FindIndex can find them. A column
		// whose index was not added is dropped by the null-conditional call.
		var idxColRows = NativeConnection.GetSchema ("IndexColumns", restrictions).Rows;

		foreach (DataRow row in idxColRows)
		{
			table.FindIndex ((string) row["INDEX_NAME"])?.AddColumn ((string) row["COLUMN_NAME"]);
		}
	}

	public override void FetchSingleTableConstraints (Table table)
	{
		table.ClearConstraints ();

		var restrictions = new[]
		{
			null, table.Name.HasParent () ? table.Name.Parent : null, table.Name.Name, null
		};

		var fkRows = NativeConnection.GetSchema ("ForeignKeys", restrictions).Rows;

		foreach (DataRow row in fkRows)
		{
			// Only foreign keys become constraints here. Any other key type is skipped.
			if ((string) row["KEY_TYPE"] != "FOREIGN KEY")
			{
				continue;
			}

			Constraint tableFk = table.AddConstraint ((string) row["CONSTRAINT_NAME"]);

			// A missing primary-key schema becomes an empty string, so the name has no parent.
			tableFk.ForeignTableName = new QualifiedName (row["PK_TABLE_SCHEMA"] is DBNull ? string.Empty : (string) row["PK_TABLE_SCHEMA"],
				(string) row["PK_TABLE_NAME"]);

			tableFk.Type = ConstraintType.ForeignKey;
		}

		var fkColRows = NativeConnection.GetSchema ("ForeignKeyColumns", restrictions).Rows;

		foreach (DataRow row in fkColRows)
		{
			// The constraints are created first. Each column row pairs the local column with the
			// referenced PK column, in row order.
			table.FindConstraint ((string) row["CONSTRAINT_NAME"])
				?.AddFkColumn ((string) row["COLUMN_NAME"], (string) row["PK_COLUMN_NAME"]);
		}
	}

	public override TableIndexInfo[] FetchAllIndexes ()
	{
		// Four null restrictions select the indexes of every table.
		DataTable indexSchema = NativeConnection.GetSchema ("Indexes", new string[4]);
		if (indexSchema == null) return Array.Empty<TableIndexInfo> ();
		indexSchema.DefaultView.Sort = "TABLE_NAME";
		
		// IndexInfos is shared state. It is emptied so repeated calls don't pile up entries, and
		// the returned array is a snapshot.
		IndexInfos.Clear ();

		foreach (DataRow row in indexSchema.Rows)
		{
			IndexInfos.Add (new TableIndexInfo ()
			{
				IndexName = row["INDEX_NAME"].ToString (),
				TableName = new QualifiedName (row["TABLE_NAME"].ToString (), false)
			});
		}

		return IndexInfos.ToArray ();
	}

	public override TableFkInfo[] FetchAllForeignKeys ()
	{
		DataTable fkSchema = NativeConnection.GetSchema ("ForeignKeys", new string[4]);
		if (fkSchema == null) return Array.Empty<TableFkInfo> ();
		
		FkInfos.Clear ();

		foreach (DataRow row in fkSchema.Rows)
		{
			var tableName = new QualifiedName (AsString (row["TABLE_SCHEMA"]), row["TABLE_NAME"].ToString ());

			var foreignTableName =
				new QualifiedName (AsString (row["PK_TABLE_SCHEMA"]), row["PK_TABLE_NAME"].ToString ());

			// Only the constraint name takes NameComparisonMode. The table names use the default
			// QualifiedName comparison.
			var constraintName = new QualifiedName (AsString (row["CONSTRAINT_SCHEMA"]),
				row["CONSTRAINT_NAME"].ToString (), NameComparisonMode);

			FkInfos.Add (new TableFkInfo ()
			{
				ConstraintName = constraintName,
				TableName = tableName,
				ForeignTableName = foreignTableName
			});
		}

		return FkInfos.ToArray ();
	}

	public override DbDataAdapter GetAdapter (string sql) => new VistaDBDataAdapter (sql, NativeConnection);

	public override DbCommandBuilder GetCommandBuilder (DbDataAdapter adapter) => throw new NotImplementedException ();

	/// <summary>
	/// The timeout is in seconds and defaults to 30.
	/// </summary>
	public override DbCommand GetCommand (string sql, int timeout = 30) => new VistaDBCommand (sql, NativeConnection)
	{
		CommandTimeout = timeout
	};

	public override DbParameter GetParameter (CommandParameter parameter)
		=> new VistaDBParameter (parameter.Name, parameter.Value);

	public override Task<int> ExecuteSqlAsync (string sqlCommand, CommandParameter[] parameters, int timeout = 30)
	{
		// The command is bound to the connection and prepared before running, and the parameters
		// are added first so Prepare sees them.
		var cmd = GetCommand (sqlCommand, timeout) as VistaDBCommand;

		AddParametersToCommand (cmd, parameters);
		cmd.Connection = NativeConnection;
		cmd.Prepare ();

		try
		{
			Logger.LogTrace ("Executing: " + cmd.CommandText);
			var task = cmd.ExecuteNonQueryAsync ();
			task.ContinueWith (_ => cmd.Dispose (), TaskScheduler.Default);
			return task;
		}
		catch (Exception ex)
		{
			DebugLog (ex, null, "ExecuteNonQuery");
			cmd.Dispose ();

			// Only exceptions thrown while starting the call land here. The connection is reopened
			// if it was left closed, and then the exception is rethrown.
			if (NativeConnection.State == ConnectionState.Closed)
			{
				NativeConnection.Open ();
			}

			throw;
		}
	}

	/// <summary>
	/// Gives "DROP TABLE " followed by the expanded name and a semicolon.
	/// </summary>
	public override string DropTableDdl (QualifiedName tableName) => "DROP TABLE " + Expanded (tableName) + ';';

	public override void DropDatabase ()
	{
		if (!Connected)
		{
			Connect ();
		}

		// Switches to MASTER before dropping, so the drop does not target the database in use.
		ExecuteSql ("USE MASTER", 30);
		// Doubles single quotes inside the name, so a'b becomes 'a''b'.
		ExecuteSql ("DROP DATABASE '" + Name.Name.Replace ("'", "''") + "'", 30);

		if (Connected)
		{
			Disconnect ();
		}
	}

	/// <summary>
	/// A primary key has no index name to drop, so it is removed with ALTER TABLE … DROP PRIMARY
	/// KEY. Other indexes use the base DDL.
	/// </summary>
	public override string DropIndexDdl (Index index)
		=> index.IsPrimary
			? "ALTER TABLE " + Expanded (index.TableName) + " DROP PRIMARY KEY;"
			: base.DropIndexDdl (index);

	/// <summary>
	/// Always single-row values, whatever the column types.
	/// </summary>
	public override LoadMode OptimalLoadMode (IEnumerable<ColumnDataType> dataTypes) => LoadMode.SingleRowValues;

	protected override DbParameter GetParameter (string name, ParameterDirection direction, ColumnType dataType,
		int size) => new VistaDBParameter (name, GetColDataType (dataType), size)
	{
		Direction = direction
	};

	/// <summary>
	/// Maps generic types to the nearest native type, often widening. For example, UI2 becomes Int
	/// and UI4 becomes BigInt, so unsigned ranges fit. Any ColumnType not listed throws
	/// SwitchExpressionException.
	/// </summary>
	VistaDBType GetColDataType (ColumnType dataType) => dataType switch
	{
		ColumnType.I1 => VistaDBType.TinyInt,
		ColumnType.UI1 or ColumnType.I2 => VistaDBType.SmallInt,
		ColumnType.UI2 or ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 or ColumnType.YEAR => VistaDBType.Int,
		ColumnType.UI4 or ColumnType.I8 or ColumnType.UI8 => VistaDBType.BigInt,
		ColumnType.FLOAT or ColumnType.DOUBLE or ColumnType.TIMESPAN or ColumnType.INTERVAL => VistaDBType.Float,
		ColumnType.DECIMAL => VistaDBType.Decimal,
		ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql => VistaDBType.Money,
		ColumnType.DATE => VistaDBType.Date,
		ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.SMALLDATETIME_mssql => VistaDBType.DateTime,
		ColumnType.TIME => VistaDBType.Time,
		ColumnType.TIMESTAMP or ColumnType.TIMESTAMP_BIN => VistaDBType.DateTime,
		ColumnType.CHAR or ColumnType.VARCHARMAX_mssql or ColumnType.TEXT or ColumnType.XML or ColumnType.LONG_ora =>
			VistaDBType.Text,
		ColumnType.NCHAR => VistaDBType.NChar,
		ColumnType.NVARCHARMAX_mssql or ColumnType.NTEXT => VistaDBType.NText,
		ColumnType.VARCHAR or ColumnType.GUID or ColumnType.ROWID_ora or ColumnType.UROWID_ora => VistaDBType.VarChar,
		ColumnType.NVARCHAR => VistaDBType.NVarChar,
		ColumnType.BIT or ColumnType.BOOLEAN => VistaDBType.Bit,
		ColumnType.BINARY or ColumnType.VARBINARY or ColumnType.IMAGE_mssql or ColumnType.BLOB or ColumnType.RAW_ora
			or ColumnType.LONG_RAW_ora => VistaDBType.Blob
	};

	/// <summary>
	/// Compacts a file through a separate DDA instance, apart from this object's connection. An
	/// empty or null key is passed as null.
	/// </summary>
	public static void PackFile (string dbFile, string encKey, OperationCallbackDelegate callback)
	{
		using var dda = VistaDBEngine.Connections.OpenDDA ();
		dda.PackDatabase (dbFile, string.IsNullOrEmpty (encKey) ? null : encKey,
			true, callback);
	}

	/// <summary>
	/// Returns a single ALTER TABLE … ADD statement built from the constraint's own DDL.
	/// </summary>
	public override string [] ForeignKeySql (QualifiedName tableName, Constraint cstr)
	{
		var ddl = "ALTER TABLE " + Expanded (tableName) + " ADD " +
		          cstr.Ddl (this, false);

		return [ddl];
	}
}
