/*
 * Presents a virtual database with two fixed schemas whose tables exist only as name lists, and
 * each table exposes a single column whose type is parsed from the table's own name. Creator
 * registers factories for this engine, and a ConnInfo then builds the database. Connected holds
 * only when the connection's database is one of the two schema names. FetchTables picks a name
 * list by schema, FetchSingleTableColumns adds the lone column through DefineColumn, and
 * GetTableReader uses the same ColType parsing, so a table's described type and its reader agree.
 * Command, adapter and parameter requests throw NotSupportedException.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Odbc;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Util;

namespace MetaAdapter.Dbs.VirtualSeeding
{
	public class VirtualSeedingDatabase : Database
	{
		/// <summary>
		/// Table names for the second schema; each name must also parse as a column type name,
		/// because ColType turns it into the table's only column type.
		/// </summary>
		private readonly string[] standardTableNames = new string[]
		{
			StringResolver.GetString(1332265856), StringResolver.GetString(1332280825), StringResolver.GetString(1332280818), StringResolver.GetString(1332265882),
			StringResolver.GetString(1332280715), StringResolver.GetString(1332265900), StringResolver.GetString(1332280732), StringResolver.GetString(1332265894),
			StringResolver.GetString(1332280725), StringResolver.GetString(1332265912), StringResolver.GetString(1332318734), StringResolver.GetString(1332280774),
			StringResolver.GetString(1332317694), StringResolver.GetString(1332317505), StringResolver.GetString(1332317342), StringResolver.GetString(1332320923),
			StringResolver.GetString(1332317707), StringResolver.GetString(1332332874), StringResolver.GetString(1332265786), StringResolver.GetString(1332319676),
			StringResolver.GetString(1332318170), StringResolver.GetString(1332319530), StringResolver.GetString(1332318220), StringResolver.GetString(1332312389),
			StringResolver.GetString(1332318048), StringResolver.GetString(1332320651), StringResolver.GetString(1332320778), StringResolver.GetString(1332320519),
			StringResolver.GetString(1332320401), StringResolver.GetString(1332265966), StringResolver.GetString(1332265979), StringResolver.GetString(1332265511),
			StringResolver.GetString(1332265678), StringResolver.GetString(1332265596), StringResolver.GetString(1332265481), StringResolver.GetString(1332320752),
			StringResolver.GetString(1332321144), StringResolver.GetString(1332320322), StringResolver.GetString(1332265843), StringResolver.GetString(1332265721),
			StringResolver.GetString(1332280750), StringResolver.GetString(1332265833), StringResolver.GetString(1332265754), StringResolver.GetString(1332280632),
			StringResolver.GetString(1332280815), StringResolver.GetString(1332280460), StringResolver.GetString(1332301090), StringResolver.GetString(1332265048),
			StringResolver.GetString(1332265057), StringResolver.GetString(1332265613), StringResolver.GetString(1332305324), StringResolver.GetString(1332316070),
			StringResolver.GetString(1332315327), StringResolver.GetString(1332265817), StringResolver.GetString(1332265538), StringResolver.GetString(1332265642),
			StringResolver.GetString(1332265553), StringResolver.GetString(1332257421), StringResolver.GetString(1332257431), StringResolver.GetString(1332280698),
			StringResolver.GetString(1332265926), StringResolver.GetString(1332265771), StringResolver.GetString(1332265656), StringResolver.GetString(1332265800),
			StringResolver.GetString(1332257537), StringResolver.GetString(1332280586), StringResolver.GetString(1332280600), StringResolver.GetString(1332280616),
			StringResolver.GetString(1332280760), StringResolver.GetString(1332265494), StringResolver.GetString(1332265621), StringResolver.GetString(1332346577),
			StringResolver.GetString(1332265550), StringResolver.GetString(1332317815), StringResolver.GetString(1332290156), StringResolver.GetString(1332306599),
			StringResolver.GetString(1332369719)
		};

		/// <summary>
		/// Table names for the first schema, a shorter list that reuses many names from the list
		/// above.
		/// </summary>
		private readonly string[] simpleTableNames = new string[]
		{
			StringResolver.GetString(1332265856), StringResolver.GetString(1332280825), StringResolver.GetString(1332280818), StringResolver.GetString(1332265882),
			StringResolver.GetString(1332280715), StringResolver.GetString(1332265900), StringResolver.GetString(1332280732), StringResolver.GetString(1332265894),
			StringResolver.GetString(1332280725), StringResolver.GetString(1332265912), StringResolver.GetString(1332318734), StringResolver.GetString(1332317694),
			StringResolver.GetString(1332317505), StringResolver.GetString(1332317342), StringResolver.GetString(1332320923), StringResolver.GetString(1332317707),
			StringResolver.GetString(1332332874), StringResolver.GetString(1332319676), StringResolver.GetString(1332318170), StringResolver.GetString(1332319530),
			StringResolver.GetString(1332318220), StringResolver.GetString(1332312389), StringResolver.GetString(1332318048), StringResolver.GetString(1332320651),
			StringResolver.GetString(1332320778), StringResolver.GetString(1332320519), StringResolver.GetString(1332320401), StringResolver.GetString(1332320752),
			StringResolver.GetString(1332321144), StringResolver.GetString(1332320322), StringResolver.GetString(1332265721)
		};

		public VirtualSeedingDatabase(Server parentServer, string name) : base(parentServer, name)
		{
		}

		/// <summary>
		/// Builds its own VirtualSeedingServer from the connection info and takes the database name
		/// from it, so that name must be one of schemaNames for FetchTables to succeed.
		/// </summary>
		public VirtualSeedingDatabase(ConnInfo info) : this(new VirtualSeedingServer(info),info.Database)
		{
			// Info is assigned only in this constructor, and BasicDescription reads Info.Server.
			Info = info;
		}

		/// <summary>
		/// Index 0 selects simpleTableNames and index 1 selects standardTableNames in FetchTables;
		/// ListDatabasesAsync reports both.
		/// </summary>
		private static readonly string[] schemaNames = new string[] { StringResolver.GetString(1332369861), StringResolver.GetString(1332369882) };

		public static void Creator()
		{
			// Both factories are keyed by EngineType.VirtualSeeding; FetchSingleTableColumns casts
			// added columns to VirtualSeedingColumn, which relies on the column factory registered
			// here.
			IDatabase.creators[EngineType.VirtualSeeding] = (info) => new VirtualSeedingDatabase(info);
			TableColumn.Creator[EngineType.VirtualSeeding] = (engine,name)=>new VirtualSeedingColumn(name,engine);
		}

		public override bool IsUnicode { get; set; } = false;
		public override IdentifierComparisonMode NameComparisonMode => IdentifierComparisonMode.LowercasedInsensitive;

		/// <summary>
		/// Connect does nothing, so connection state depends only on the database name; any other
		/// name reads as not connected.
		/// </summary>
		public override bool Connected => schemaNames.Contains(ParentServer.Connection.ConnectionInfo.Database);

        public override void Connect()
		{
		}

		public override Table NewTable(QualifiedName name)
		{
			return new VirtualSeedingTable(name, this);
		}

		public override void FetchSingleTableConstraints(Table table){}
		public override void FetchSingleTableIndexes(Table table){}
		public override void FetchSchemas()
		{
		}

		/// <summary>
		/// Turns a table name into a column type by parsing it as a type name, then gives sized
		/// types fixed dimensions. Example: a name whose definition uses PrecisionScale yields
		/// precision 30 and scale 2, while a Precision-only type gets precision 30 and keeps its
		/// parsed scale.
		/// </summary>
		private ColumnDataType ColType(string t)
		{
			string type_def = t.ToLowerInvariant().Trim();
			// A throwaway column named "t" is used only to run the engine's type-name parser; it
			// is never added to a table.
			var col = new VirtualSeedingColumn("t",Engine);
			col.ParseTypeName(type_def);
			// The definition found for the parsed type decides which size parts get filled in
			// below.
			var def = ColumnDataTypeDef.FindDefinition(col.DataType.ColumnType, DatabaseTypes.Get(EngineType.VirtualSeeding));
			if(def.Format == DataTypeSizeFormat.Precision || def.Format == DataTypeSizeFormat.PrecisionScale)
			{
				col.DataType.Precision = 30;
			}
			if(def.Format == DataTypeSizeFormat.PrecisionScale)
			{
				col.DataType.Scale = 2;
			}
			return col.DataType;
		}

		/// <summary>
		/// includeViews is not used; this engine has no views.
		/// </summary>
		public override void FetchTables(bool includeViews)
        {
            // Clearing first means each fetch starts from an empty table list.
            ClearTables();
			// The schema name is matched against schemaNames with ordinary string equality; any
			// other name throws SwitchExpressionException carrying that name.
			string[] names = Name.Name switch
			{
				string n when n == schemaNames[0] => simpleTableNames,
				string n when n == schemaNames[1] => standardTableNames,
				_ => throw new SwitchExpressionException(Name.Name),
			};
			foreach (var outName in names.Select(n => new QualifiedName(n, false)))
			{
				AddTable(outName);
			}
		}

		public override void FetchSingleTableColumns(Table table, bool includeViews)
        {
			// Every table gets exactly one column, named "c" at ordinal 0; includeViews plays no
			// part.
			table.ClearColumns();
			VirtualSeedingColumn col = (VirtualSeedingColumn)table.AddColumn("c");
			col.Ordinal = 0;
            DefineColumn(table,col);
        }

		protected void DefineColumn(Table table, TableColumn col)
        {
			col.NotNull = false;
			// The comment places the table name between two fixed resolved strings.
			col.Comment = $"{StringResolver.GetString(1332369900)}{table.Name}{StringResolver.GetString(1332369917)}";
			// The type comes from the table name alone, the same way GetTableReader derives it, so
			// metadata and data agree.
			col.DataType = ColType(table.Name.Name);
        }

        /// <summary>
        /// Only column selection is honoured; the expressions, where clause and timeout are not
        /// used.
        /// </summary>
        public override IDataReader GetTableReader(QualifiedName tableName, IEnumerable<string> selectedColumnNames,
            IEnumerable<string> selectedColumnExpressions, string whereClause,int timeout=30)
		{
			// ObjectDataReader receives the single column type derived from the table name, and
			// ColumnSelectingReader narrows its output to the requested column names.
			return new ColumnSelectingReader(
				new ObjectDataReader(
					new ColumnDataType[] { ColType(tableName.Name) } ), selectedColumnNames.ToArray());
		}

		public async override Task<long> GetTableRecordCountAsync(QualifiedName name, string whereClause,int timeout=30)
		{
            // Every table reports 3 records, whatever the name or where clause.
            return await Task.FromResult(3);
		}

        /// <summary>
        /// Adapter, command builder, command and parameter requests all throw NotSupportedException
        /// here.
        /// </summary>
        public override DbDataAdapter GetAdapter(string sql)
        {
            throw new NotSupportedException();
        }

        public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter)
        {
            throw new NotSupportedException();
        }

        public override DbCommand GetCommand(string sql, int timeout = 30)
        {
            throw new NotSupportedException();
        }

        protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size)
        {
            throw new NotSupportedException();
        }

        public override DbParameter GetParameter(CommandParameter parameter)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Returns false for every column type, in line with the parameter methods that throw
        /// NotSupportedException.
        /// </summary>
        public override bool UseParameterizedDml(ColumnType type) => false;


        /// <summary>
        /// Direct loading is chosen whatever the column types.
        /// </summary>
        public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes) => LoadMode.Direct;


		public static Task<(ResultTuple Result, string[] Values)> ListDatabasesAsync(ConnInfo info)
		{
			// Returns the two fixed schema names with success; the connection info is not
			// consulted.
			return Task.FromResult((ResultTuple.Success, schemaNames));
		}


		/// <summary>
		/// With a non-blank Info.Server the text is the name after " in ", including the leading
		/// space; otherwise it is just the name. Example: name X with a server set gives " in X".
		/// </summary>
		public override string BasicDescription { get => !String.IsNullOrWhiteSpace(Info.Server) ? $" in {Name.Name}" : Name.Name; }


		/// <summary>
		/// Builds a COMMENT ON TABLE statement with the comment escaped and single-quoted; nothing
		/// is executed here.
		/// </summary>
		public override string TableCommentSql(QualifiedName tableName, string comment)
			=> $"comment on table {Expanded(tableName)} is '{Escape(comment)}';";

		/// <summary>
		/// Same form for a column, qualifying the expanded column name with the expanded table
		/// name.
		/// </summary>
		public override string ColumnCommentSql(QualifiedName tableName, string columnName, string comment)
			=> $"comment on column {Expanded(tableName)}.{Expanded(columnName)} is '{Escape(comment)}';";

    }
}
