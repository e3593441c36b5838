/*
 * Presents a folder of table files as a database. Connect only checks that the folder named by the
 * connection info's Database field exists and sets a server version string. FetchTables registers
 * one table per non-empty file matching the search pattern. Column, index, row-count and row reads
 * each open their own DbfReader on <folder>/<table>.dbf and close it again. Loading always uses
 * direct mode through DbfDirectTableWriter, and DropTableFile removes every file that shares the
 * table's base name. Creator must run before shared code can build DBF databases or columns by
 * engine type.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Odbc;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Model;
using MetaAdapter.Dbs.Dbf.NativeDbf;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.Dbf
{
    using Db2;
    using Meta;

    public class DbfDatabase : Database
    {
        public DbfDatabase(Server parentServer, String name)
            : base(parentServer, name)
        {

        }

        /// <summary>
        /// Every table path is built under this folder, which is taken from the server connection's
        /// info rather than from Info.
        /// </summary>
        private String DbfFilesDirectoryPath => ParentServer.Connection.ConnectionInfo.Database;

        /// <summary>
        /// Only this constructor sets Info, which supplies the charset, search pattern and target
        /// version used below; the other constructor leaves Info unset.
        /// </summary>
        public DbfDatabase(ConnInfo info) : this(new DbfServer(info), info.Database)
        {
            this.Info = info;
        }

        /// <summary>
        /// Registers the factories keyed by EngineType.DBF, one turning a ConnInfo into a
        /// DbfDatabase and one turning an engine and name into a DbfColumn.
        /// </summary>
        public static void Creator()
        {
            IDatabase.creators[EngineType.DBF] = info => new DbfDatabase(info);
            TableColumn.Creator[EngineType.DBF] = (engine, colName) => new DbfColumn(colName, engine);
        }

        private bool connected;

        public override void Connect()
        {
            var dir = ParentServer.Connection.ConnectionInfo.Database;

            // Connected reflects only whether the directory exists; no file is opened here.
            SetConnected(Directory.Exists(dir));

            if (!this.Connected)
            {
                throw new Exception("DataBase directory path " + dir + " does not exist");
            }

            // A DbfTargetVersion whose integer value is 0 gives version "3"; any other value gives
            // "7".
            ParentServer.Version = ((int)Info.DbfTargetVersion == 0)?"3":"7";
        }

        private bool GetConnected() => this.connected;

        private void SetConnected(bool a) { this.connected = a; }

        public override bool Connected => GetConnected();

        public override void Disconnect()
        {
            SetConnected(false);
        }

        public override bool IsRelational => false;

        public override IDataReader GetTableReader(QualifiedName tableName,
            IEnumerable<string> selectedColumnNames,
            IEnumerable<String> selectedColumnExpressions,
            String whereClause, int timeout = 30)
        {
            // The where clause, expressions and timeout are not used: the reader covers the whole
            // file, and ColumnSelectingReader restricts it to the named columns.
            return new ColumnSelectingReader(new DbfReader(GetDbfFilePath(tableName),Info.Charset), selectedColumnNames.ToArray());
        }

        private string GetDbfFilePath(QualifiedName tableName)
        {
            // For example, folder d and table orders give d/orders.dbf, with the platform's
            // separator between the parts.
            return Path.Combine(DbfFilesDirectoryPath, tableName.Name) + ".dbf";
        }

        public override async Task<Int64> GetTableRecordCountAsync(QualifiedName name, string whereClause, int timeout = 30)
        {
            // The count is read from the file on a thread-pool task; the where clause and timeout
            // have no effect on it.
            return await Task.Run(() => DbfReader.GetRecordCount(GetDbfFilePath(name), null));
        }

        public override DbDataAdapter GetAdapter(String sql)
        {
            throw new NotImplementedException();
        }

        public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter)
        {
            throw new NotImplementedException();
        }

        public override DbCommand GetCommand(string sql, int timeout = 30)
        {
            throw new NotImplementedException();
        }

        public override System.Data.Common.DbParameter GetParameter(Meta.Model.CommandParameter parameter)
        {
            throw new NotImplementedException();
        }

        public override bool UseParameterizedDml(Meta.ColumnType type)
        {
            return false;
        }

        public override string BasicDescription => DbfFilesDirectoryPath ?? string.Empty;

        protected override DbParameter GetParameter(string name, ParameterDirection parameterDirection, ColumnType dataType, int size)
        {
            throw new NotImplementedException();
        }

        public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
        {
            return LoadMode.Direct;
        }

        public override Table NewTable(QualifiedName name) => new DbfTable(name, this);

        public override void FetchTables(bool includeViews)
        {
            DirectoryInfo d = new DirectoryInfo(DbfFilesDirectoryPath);

            // The table list is emptied first, so a second fetch mirrors the folder's current
            // contents and never accumulates entries.
            ClearTables();

            foreach (FileInfo dbfFile in d.GetFiles(Info.DbfSearchPattern))
            {
                // Zero-byte files are skipped and never become tables.
                if (dbfFile.Length == 0)
                {
                    // This table appears to have no data.
                    continue;
                }

                // The table name is the file name without its extension, so orders.dbf becomes
                // orders.
                var name = new QualifiedName(Path.GetFileNameWithoutExtension(dbfFile.Name), false);

                var oldTable = this.FindTable(name);
                try
                {
                    AddTable(name);
                }
                catch (Exception ex)
                {
                    // The lookup made before AddTable lets the message name any table already
                    // registered under that name; only the inner message text is carried over.
                    throw new Exception($"Error adding table '{name}' when '{oldTable?.Name}' already exists, message: {ex.Message}");
                }
            }
        }

        public override void FetchSingleTableColumns(Table table, bool includeViews)
        {
            table.ClearColumns();
            using (var reader = new DbfReader(GetDbfFilePath(table.Name), Info.Charset) )
            {
                foreach (var field in reader.Fields)
                {
                    // Columns are added in the file's field order, each typed from the field's own
                    // SimpleDataType under EngineType.DBF.
                    table.AddColumn(field.ColumnName).DataType =
                        new ColumnDataType(EngineType.DBF, field.DataType);
                }
            }
        }

        public override void FetchSingleTableIndexes(Table table)
        {
            // Clearing first keeps repeated calls from adding the same indexes twice.
            table.ClearIndexes();

            using (var reader = new DbfReader(GetDbfFilePath(table.Name), Info.Charset))
            {
                var tableName = table.Name.SanitizedName;
                foreach (var field in reader.Fields)
                {
                    if (field.ColumnType == DbfColumnType.AutoIncrement)
                    {
                        // Index numbers continue from the current index count. With one
                        // auto-increment field and one indexed field in table t, the names are
                        // AI_t_1 and then IDX_t_2.
                        var indexName = $"AI_{tableName}_{table.Indexes.Length + 1}";
                        table.AddIndex(indexName).AddColumn(field.ColumnName);
                    }
                }

                foreach (var fieldName in reader.IndexedFields)
                {
                    var name = $"IDX_{tableName}_{table.Indexes.Length + 1}";
                    table.AddIndex(name).AddColumn(fieldName);
                }
            }
        }

        public override void FetchSingleTableConstraints(Table table)
        {
        }

        public override TableIndexInfo[] FetchAllIndexes()
        {
            IndexInfos.Clear();
            foreach (Table table in Tables)
            {
                // Here no charset is passed, and names use table.Name and count only IndexedFields
                // starting from 1, so no AI_ entries appear in this list.
                using (var reader = new DbfReader(GetDbfFilePath(table.Name), null))
                {
                    for (int i = 0; i < reader.IndexedFields.Length; i++)
                    {
                        IndexInfos.Add(new TableIndexInfo
                        {
                            IndexName = $"IDX_{table.Name}_{i+1}",
                            TableName = table.Name
                        });
                    }
                }

            }
            return IndexInfos.ToArray();
        }

        public override bool UsesFileStreaming => true;

        public override IDirectDataWriter GetDirectTableWriter(ConnInfo info, QualifiedName tableName, LoaderColumnInfo[] columns, DirectTableWriterInfo writerInfo, string tableCommentSql)
        {
            // writerInfo and tableCommentSql are not passed on to the writer.
            return new DbfDirectTableWriter(info, tableName, columns);
        }

        public override ResultTuple DropTableFile(QualifiedName tableName)
        {
            var path = GetDbfFilePath(tableName);
            // A missing .dbf file throws before any file is removed.
            if (!File.Exists(path))
            {
                throw new Exception("Failed to delete file: " + path + " -- File does not exist.");
            }
            DirectoryInfo d = new DirectoryInfo(DbfFilesDirectoryPath);
            // Deletes orders.dbf together with every other orders.<ext> file in the folder.
            foreach (FileInfo file in d.GetFiles(Path.GetFileNameWithoutExtension(path) + ".*"))
            {
                File.Delete(file.FullName);
            }
            return ResultTuple.Success;
        }
    }
}
