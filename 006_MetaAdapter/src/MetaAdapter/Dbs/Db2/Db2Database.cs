/*
 * Adapts the generic database model to IBM Db2. It opens the connection through the parent server,
 * turns generic column types into DB2Type values for parameters, and creates Db2 commands,
 * adapters and command builders that all share one native connection. The constructor stores the
 * connection info and then picks the default schema from the user name, so SchemaNames must be
 * readable at that point. FetchIndexes and FetchConstraints stream catalog query rows into the
 * table model. They resolve column ordinals once from the reader and keep the current table across
 * rows. GetValueTarget rewrites bool values and fixed-width text before they are written.
 */
using System.Data;
using System.Data.Common;
using System.Linq;
using IBM.Data.Db2;
using Meta;
using Meta.Extensions;
using Meta.Model;
using Constraint = Meta.Model.Constraint;
using Index = Meta.Model.Index;

namespace MetaAdapter.Dbs.Db2
{
	/// <summary>
	/// Abstract base for IBM Db2 databases.
	/// </summary>
	public abstract class Db2Database : Database
	{
		/// <summary>
		/// Info is assigned before SetupDefaultSchema runs because that method reads Info.Username;
		/// swapping the two steps would make it read an unset Info.
		/// </summary>
		protected Db2Database(ConnInfo info, Server parentServer) : base(parentServer, info.Database)
		{
			Info = info;
			SetupDefaultSchema();
		}

		public override bool CanReadAllMetadataAtOnce => true;
		public override IdentifierComparisonMode NameComparisonMode => IdentifierComparisonMode.UppercasedInsensitive;
		public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.AllTables;

		/// <summary>
		/// Casts the server's shared connection, so this throws InvalidCastException if that
		/// connection is not a DB2Connection.
		/// </summary>
		public DB2Connection NativeConnection => (DB2Connection)ParentServer.Connection.DbConnection;

		public override void Connect()
		{
			// The tunnel is reopened first so the database connection can run through it. If
			// selecting the database or opening the connection fails, the tunnel is closed and the
			// original exception is rethrown, so a failed connect leaves no tunnel open.
			ReopenSshTunnel();
			try
			{
				ParentServer.Connection.UseDatabase(Name.Name);
				ParentServer.Connection.DbConnection.Open();
			}
			catch
			{
				CloseSshTunnel();
				throw;
			}
		}

		/// <summary>
		/// Unsigned types widen to the next larger signed type (UI1 to SmallInt, UI2 to Integer,
		/// UI4 to BigInt), and UI8 also maps to BigInt. GUID, row ids, intervals and BOOLEAN go as
		/// VarChar. Any unlisted ColumnType throws SwitchExpressionException, so each new member
		/// must be added here.
		/// </summary>
		private static DB2Type ToDb2Type(ColumnType columnType) => columnType switch
		{
			ColumnType.I1 => DB2Type.Int8, ColumnType.UI1 => DB2Type.SmallInt, ColumnType.I2 => DB2Type.SmallInt, ColumnType.UI2 => DB2Type.Integer, ColumnType.I3 => DB2Type.Integer, ColumnType.UI3 => DB2Type.Integer,
			ColumnType.I4 => DB2Type.Integer, ColumnType.UI4 => DB2Type.BigInt, ColumnType.I8 => DB2Type.BigInt, ColumnType.UI8 => DB2Type.BigInt, ColumnType.YEAR => DB2Type.Integer, ColumnType.FLOAT => DB2Type.Float,
			ColumnType.DOUBLE => DB2Type.Double, ColumnType.DECIMAL => DB2Type.Decimal, ColumnType.MONEY_FRAC2 => DB2Type.Money, ColumnType.MONEY_FRAC4 => DB2Type.Money, ColumnType.SMALLMONEY_mssql => DB2Type.Money, ColumnType.TIME => DB2Type.Time,
			ColumnType.DATE => DB2Type.Date, ColumnType.SMALLDATETIME_mssql => DB2Type.DateTime, ColumnType.DATETIME => DB2Type.DateTime, ColumnType.DATETIME2_mssql => DB2Type.DateTime, ColumnType.TIMESTAMP => DB2Type.Timestamp, ColumnType.TIMESTAMP_WITH_TZ => DB2Type.TimeStampWithTimeZone,
			ColumnType.CHAR => DB2Type.Char, ColumnType.VARCHAR => DB2Type.VarChar, ColumnType.VARCHARMAX_mssql => DB2Type.Clob, ColumnType.TEXT => DB2Type.Clob, ColumnType.NCHAR => DB2Type.Char, ColumnType.NVARCHAR => DB2Type.VarChar,
			ColumnType.NVARCHARMAX_mssql => DB2Type.Clob, ColumnType.NTEXT => DB2Type.Clob, ColumnType.GUID => DB2Type.VarChar, ColumnType.ROWID_ora => DB2Type.VarChar, ColumnType.UROWID_ora => DB2Type.VarChar, ColumnType.INTERVAL => DB2Type.VarChar,
			ColumnType.LONG_ora => DB2Type.Clob, ColumnType.BIT => DB2Type.Byte, ColumnType.BINARY => DB2Type.Binary, ColumnType.VARBINARY => DB2Type.Binary, ColumnType.BLOB => DB2Type.Binary, ColumnType.IMAGE_mssql => DB2Type.Binary,
			ColumnType.RAW_ora => DB2Type.Binary, ColumnType.LONG_RAW_ora => DB2Type.Binary, ColumnType.TIMESTAMP_BIN => DB2Type.Blob, ColumnType.BOOLEAN => DB2Type.VarChar, ColumnType.XML => DB2Type.Xml,
			_ => throw new System.Runtime.CompilerServices.SwitchExpressionException(columnType)
		};

		protected override DbParameter GetParameter(string name, System.Data.ParameterDirection direction, ColumnType dataType, int size)
			=> new DB2Parameter(name, ToDb2Type(dataType), size) { Direction = direction };

		public override System.Data.Common.DbDataAdapter GetAdapter(string sql) => new DB2DataAdapter(sql, NativeConnection);
		public override System.Data.Common.DbCommandBuilder GetCommandBuilder(System.Data.Common.DbDataAdapter adapter) => new DB2CommandBuilder((DB2DataAdapter)adapter);

		public override System.Data.Common.DbCommand GetCommand(string sql, int timeout = 30)
		{
			// Opens the connection when it is not open, so a command can be requested before
			// Connect has run.
			if (NativeConnection.State != System.Data.ConnectionState.Open)
			{
				NativeConnection.Open();
			}

			return new DB2Command(sql, NativeConnection) { CommandTimeout = timeout };
		}

		/// <summary>
		/// Unlike the protected overload, this sets no size or direction; only the value is
		/// assigned.
		/// </summary>
		public override System.Data.Common.DbParameter GetParameter(CommandParameter parameter)
			=> new DB2Parameter(parameter.Name, ToDb2Type(parameter.Type)) { Value = parameter.Value };

		public override string ParameterPlaceholder(int index) => StringResolver.GetString(1332245327);

		/// <summary>
		/// When Info.Server has content, the server name and a resolved separator come before the
		/// database name; otherwise the description is just the database name.
		/// </summary>
		public override string BasicDescription => Info.Server.HasContent() ? Info.Server + StringResolver.GetString(1332342697) + Name.Name : Name.Name;

		protected override string SchemasSystem => StringResolver.GetString(1332247931);

		protected void SetupDefaultSchema()
		{
			// Info.Username must be non-null. It is trimmed and a resolved substring is removed
			// before any schema match is tried.
			string userName = Info.Username.Trim().Replace(StringResolver.GetString(1332332236), string.Empty);

			// Matches are tried in this order: an exact match in SchemaNames, then a match against
			// the name cased by ApplyCasing, then EqualsSimple. If none matches, the cased user
			// name becomes the default schema even though no such schema is listed.
			DefaultSchema = SchemaNames.FirstOrDefault(a => a.Equals(userName)) ??
				SchemaNames.FirstOrDefault(a => a.Equals(ApplyCasing(userName, false, CasingMode.Default, NameComparisonMode))) ??
				SchemaNames.FirstOrDefault(a => a.EqualsSimple(userName)) ??
				ApplyCasing(userName, false, CasingMode.Default, NameComparisonMode);
		}

		/// <summary>
		/// Each row describes one column of one index. The second callback is meant to set the
		/// ordinals from column names before rows are read. The table variable lives across rows so
		/// SetTableForFetch can keep it between them, and rows whose table it rejects are skipped.
		/// </summary>
		public void FetchIndexes(string sql)
		{
			int ownerOrdinal = -1, tableOrdinal = -1, indexOrdinal = -1, typeOrdinal = -1, columnOrdinal = -1, orderingOrdinal = -1;
			Table table = null;

			ProcessRecordsSafe(sql, record =>
			{
				var ownerName = record[ownerOrdinal].ToString().Trim();
				var tableName = record[tableOrdinal].ToString().Trim();
				string indexName = record[indexOrdinal].ToString().Trim();
				string indexType = record[typeOrdinal].ToString();
				string columnName = record[columnOrdinal].ToString();
				string ordering = record[orderingOrdinal].ToString();

				QualifiedName tableNameQualified = new(ownerName, tableName);

				if (!SetTableForFetch(tableNameQualified, ref table, StringResolver.GetString(1332247803)))
				{
					return;
				}

				Index index = table.GetOrAddIndex(indexName);

				// Five resolved codes give Unique, one gives Primary, and any other code gives
				// Standard. The code is upper-cased first, so case in the catalog does not matter.
				// The type is set on every row, so the last row of an index decides it.
				string upperIndexType = indexType.ToUpperInvariant();
				index.Type = upperIndexType == StringResolver.GetString(1332283355)
					|| upperIndexType == StringResolver.GetString(1332273082)
					|| upperIndexType == StringResolver.GetString(1332247682)
					|| upperIndexType == StringResolver.GetString(1332310522)
					|| upperIndexType == StringResolver.GetString(1332332099)
						? IndexType.Unique
						: upperIndexType == StringResolver.GetString(1332273058)
							? IndexType.Primary
							: IndexType.Standard;

				// Only an ordering equal to the resolved code under EqualsSimple gives Ascending;
				// any other value, including empty, gives Descending.
				var indexDirection = ordering.EqualsSimple(StringResolver.GetString(1332247706)) ? Index.IndexDirection.Ascending : Index.IndexDirection.Descending;
				index.AddOrUpdateColumn(columnName, indexDirection);
			}, reader =>
			{
				ownerOrdinal = reader.GetOrdinal(StringResolver.GetString(1332328389));
				tableOrdinal = reader.GetOrdinal(StringResolver.GetString(1332328400));
				indexOrdinal = reader.GetOrdinal(StringResolver.GetString(1332327442));
				typeOrdinal = reader.GetOrdinal(StringResolver.GetString(1332247747));
				columnOrdinal = reader.GetOrdinal(StringResolver.GetString(1332327424));
				orderingOrdinal = reader.GetOrdinal(StringResolver.GetString(1332247788));
			});
		}

		/// <summary>
		/// A primary key is dropped by DDL built from its table name and resolved fragments rather
		/// than from the index name; other indexes use the base DDL.
		/// </summary>
		public override string DropIndexDdl(Index index) => index.IsPrimary ? StringResolver.GetString(1332314960) + Expanded(index.TableName) + StringResolver.GetString(1332247838) : base.DropIndexDdl(index);

		/// <summary>
		/// Each row gives one column pair of one foreign key. AddOrUpdateForeignKey and AddFkColumn
		/// let several rows build a multi-column key under one constraint name. Ordinals and the
		/// cached table work as in FetchIndexes.
		/// </summary>
		public void FetchConstraints(string sql)
		{
			int ownerOrdinal = -1, tableOrdinal = -1, referencedOwnerOrdinal = -1, referencedTableOrdinal = -1, constraintOrdinal = -1, columnOrdinal = -1, referencedColumnOrdinal = -1, updateRuleOrdinal = -1, deleteRuleOrdinal = -1;
			Table table = null;

			ProcessRecordsSafe(sql, record =>
			{
				var constraintOwnerName = record[ownerOrdinal].ToString().Trim();
				var constraintTableName = record[tableOrdinal].ToString().Trim();
				var tableReferencedOwnerName = record[referencedOwnerOrdinal].ToString().Trim();
				var tableReferencedName = record[referencedTableOrdinal].ToString().Trim();
				var constraintName = record[constraintOrdinal].ToString();
				var columnName = record[columnOrdinal].ToString();
				var referencedColumnName = record[referencedColumnOrdinal].ToString();
				var onUpdate = record[updateRuleOrdinal].ToNullableString();
				var onDelete = record[deleteRuleOrdinal].ToNullableString();

				QualifiedName constraintTableNameQualified = new(constraintOwnerName, constraintTableName);
				QualifiedName referencedTableNameQualified = new(tableReferencedOwnerName, tableReferencedName);

				if (!SetTableForFetch(constraintTableNameQualified, ref table, StringResolver.GetString(1332247888)))
				{
					return;
				}

				Constraint constraint = table.AddOrUpdateForeignKey(constraintName, referencedTableNameQualified);
				constraint.AddFkColumn(columnName, referencedColumnName);
				// Both rules are reassigned on every row of the constraint, so the last row's
				// values stay.
				constraint.UpdateAction = ParseForeignKeyAction(onUpdate);
				constraint.DeleteAction = ParseForeignKeyAction(onDelete);
			}, reader =>
			{
				ownerOrdinal = reader.GetOrdinal(StringResolver.GetString(1332328389));
				tableOrdinal = reader.GetOrdinal(StringResolver.GetString(1332328400));
				referencedOwnerOrdinal = reader.GetOrdinal(StringResolver.GetString(1332329201));
				referencedTableOrdinal = reader.GetOrdinal(StringResolver.GetString(1332329112));
				constraintOrdinal = reader.GetOrdinal(StringResolver.GetString(1332314609));
				columnOrdinal = reader.GetOrdinal(StringResolver.GetString(1332327424));
				referencedColumnOrdinal = reader.GetOrdinal(StringResolver.GetString(1332247698));
				updateRuleOrdinal = reader.GetOrdinal(StringResolver.GetString(1332247736));
				deleteRuleOrdinal = reader.GetOrdinal(StringResolver.GetString(1332247876));
			});
		}

		/// <summary>
		/// A bool becomes 1 or 0. Fixed-width text with a known precision is padded or cut to
		/// exactly that length: with precision 5, "ab" becomes "ab   " and "abcdefg" becomes
		/// "abcde". Text already of that length passes through unchanged, as do all other values.
		/// </summary>
		public override object GetValueTarget(object data, ColumnType columnType, bool notNull, int? precision = null)
		{
			switch (data)
			{
				case bool flag:
					return flag ? 1 : 0;
				case string text when precision.HasValue && text.Length != precision.Value && columnType.IsTextFixedWidth():
					return text.Length < precision.Value ? text.PadRight(precision.Value) : text[..precision.Value];
				default:
					return data;
			}
		}

		internal static ForeignKeyAction ParseForeignKeyAction(string action)
		{
			// Upper-casing makes the match case-insensitive. A null action stays null, matches
			// none of the resolved keywords, and like any unknown value ends as NoAction.
			string upperAction = action?.ToUpperInvariant();

			if (upperAction == StringResolver.GetString(1332247706))
			{
				return ForeignKeyAction.NoAction;
			}

			if (upperAction == StringResolver.GetString(1332283355))
			{
				return ForeignKeyAction.Cascade;
			}

			if (upperAction == StringResolver.GetString(1332325521))
			{
				return ForeignKeyAction.SetNull;
			}

			if (upperAction == StringResolver.GetString(1332247682))
			{
				return ForeignKeyAction.Restrict;
			}

			return ForeignKeyAction.NoAction;
		}
	}
}
