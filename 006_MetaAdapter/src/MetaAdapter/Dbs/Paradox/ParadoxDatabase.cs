/*
 * Treats a folder as a database whose tables are its nonempty .DB files. Creator registers this
 * class and ParadoxColumn as the factories for EngineType.Paradox. Once Connect confirms the
 * folder exists, FetchTables lists the tables, and the per-table fetch methods open a
 * ParadoxReader on each file to read columns and primary keys from its header. Rows are also read
 * through ParadoxReader, while SQL, commands, parameters and writing all throw
 * NotSupportedException.
 */
#nullable enable
using Meta;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Model;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using MetaAdapter.Dbs.Paradox.NativeParadox;
using Index = Meta.Model.Index;

namespace MetaAdapter.Dbs.Paradox;

// ReSharper disable once InconsistentNaming
public class ParadoxDatabase(Server parentServer, string name) : Database(parentServer, name)
{
    private bool _connected;

    public ParadoxDatabase(ConnInfo info) : this(new ParadoxServer(info), info.Database)
    {
        Info = info;
    }

    public static void Creator()
    {
        // Must run before any database or column for EngineType.Paradox is created through these
        // registries.
        IDatabase.creators[EngineType.Paradox] = static info => new ParadoxDatabase(info);
        TableColumn.Creator[EngineType.Paradox] = static (engine, colName) => new ParadoxColumn(colName, engine);
    }

    public override void Connect()
    {
        var filename = ParentServer.Connection.ConnectionInfo.Database;
        // The connection's Database value is the folder path; connecting only checks that the
        // folder exists.
        _connected = Directory.Exists(filename);
        if (!Connected)
            throw new Exception("Cannot connect to " + filename);
    }

    public override bool Connected => _connected;

    public override void Disconnect()
    {
        _connected = false;
    }

    public override bool IsRelational => false;

    /// <summary>
    /// Wraps a reader on the table file, opened with an empty password and the configured charset,
    /// so that only the chosen columns are returned.
    /// </summary>
    public override IDataReader GetTableReader(QualifiedName tableName, IEnumerable<string> selectedColumnNames, IEnumerable<string> selectedColumnExpressions, string whereClause, int timeout = 30) =>
        new ColumnSelectingReader(new ParadoxReader(ConstructFilename(tableName), string.Empty, Info.Charset), selectedColumnNames.ToArray());

    private string ConstructFilename(QualifiedName tableName)
    {
        // Example: folder C:\data and table ORDERS give C:\data\ORDERS.DB.
        return Path.Combine(BasicDescription, tableName.Name) + ".DB";
    }

    public override async Task<long> GetTableRecordCountAsync(QualifiedName name, string whereClause, int timeout = 30)
    {
        // Run the synchronous file I/O on a background thread to avoid blocking the current thread.
        return await Task.Run(() => ParadoxReader.GetRecordCount(ConstructFilename(name)));
    }

    public override DbDataAdapter GetAdapter(string sql) => throw new NotSupportedException();

    public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter)
    {
        throw new NotSupportedException();
    }

    public override DbCommand GetCommand(string sql, int timeout = 30) => throw new NotSupportedException();

    public override DbParameter GetParameter(CommandParameter parameter) => throw new NotSupportedException();

    public override bool UseParameterizedDml(ColumnType type)
    {
        return false;
    }

    public override string BasicDescription => ParentServer.Connection.ConnectionInfo.Database;

    protected override DbParameter GetParameter(string name, System.Data.ParameterDirection parameterDirection, ColumnType dataType, int size)
    {
        throw new NotSupportedException();
    }

    public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes) => LoadMode.Direct;

    public override Table NewTable(QualifiedName name) => new ParadoxTable(name, this);

    public override void FetchTables(bool includeViews)
    {
        var folder = BasicDescription;

        var dirInfo = new DirectoryInfo(folder);

        // Cleared first so that repeated calls don't add tables twice.
        ClearTables();

        // For each DB file, add a table
        foreach (var fileInfo in dirInfo.GetFiles("*.DB"))
        {
            // Zero-length files are skipped because they have no header to read.
            if (fileInfo.Length == 0) continue;
            AddTable(new QualifiedName(Path.GetFileNameWithoutExtension(fileInfo.Name), false));
        }
    }

    public override void FetchSingleTableColumns(Table table, bool includeViews)
    {
        table.ClearColumns();
        using var reader = new ParadoxReader(ConstructFilename(table.Name), string.Empty, Info.Charset);
        // A file whose header fails the checks yields a table with no columns.
        if (!reader.Valid)
            return;

        foreach (var field in reader.Fields)
        {
            var colName = field.Name;

            var col = table.AddColumn(colName);
            col.DataType = field.ToColumnDataType().Clone();

            // Only AutoInc fields are marked incrementing and not null.
            if (field.Type != ParadoxColumnType.AutoInc) continue;

            col.Incrementing = true;
            col.NotNull = true;
        }
    }

    public override void FetchSingleTableIndexes(Table table)
    {
        table.ClearIndexes();
        using var reader = new ParadoxReader(ConstructFilename(table.Name), string.Empty, Info.Charset);
        if (!reader.Valid)
            return;

        // The header's headerLength value is the number of leading fields in the primary key; zero
        // means the table has no key.
        if (0 == reader.GetHeader().headerLength)
            return;

        var index = table.AddIndex("pri");
        index.Type = IndexType.Primary;

        // Columns are looked up by position, so the table's columns must be fetched first; a value
        // of 2, for example, makes the first two columns the key.
        for (int i = 0; (i < reader.GetHeader().headerLength); i++)
        {
            var col = table.Columns[i];
            col.NotNull = true;
            index.AddColumn(col.Name);
        }
    }

    public override void FetchSingleTableConstraints(Table table)
    {
    }

    public override bool UsesFileStreaming => true;

    public override IDirectDataWriter GetDirectTableWriter(ConnInfo info, QualifiedName tableName, LoaderColumnInfo[] columns, DirectTableWriterInfo writerInfo, string tableCommentSql)
    {
        throw new NotSupportedException();
    }

    public override Util.ResultTuple DropTableFile(QualifiedName tableName)
    {
        if (FindTable(tableName) == null)
            throw new Exception($"Failed to drop table from disk. Table not found: {tableName}.");
        var fullName = ConstructFilename(tableName);
        if (!File.Exists(fullName))
            throw new Exception($"Failed to drop table from disk. No file for table. Database: {fullName}.");

        var diskInfo = new DirectoryInfo(BasicDescription);
        // Deletes every file with the table's base name, for example ORDERS.DB and ORDERS.MB, so
        // companion files go with the table.
        foreach (var extFile in diskInfo.GetFiles(Path.GetFileNameWithoutExtension(fullName) + ".*"))
            File.Delete(extFile.FullName);

        return Util.ResultTuple.Success;
    }
}
