/*
 * Presents JSON and JSON Lines files in Storage as a database whose tables are files. Every
 * operation opens a NativeJson.JsonReader on the table's file path. Counts and bytes initialize
 * the reader with records loaded, while column listing and reading initialize it without them.
 * Writing goes through NativeJson.JsonWriter. Creator must run first so that the engine registries
 * can build these databases and their JsonColumn objects.
 */
using MetaAdapter.Base.BaseDatabases;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Util.Extensions;
using System.Collections.Immutable;
using System.Data;
using System.Runtime.InteropServices;

namespace MetaAdapter.Dbs.Json;

public class JsonDatabase : BaseFileDatabase
{
    private readonly ImmutableArray<string> _extensions = ImmutableCollectionsMarshal.AsImmutableArray([".jsonl", ".json"]);

    public JsonDatabase(Server parentServer, string name)
        : base(parentServer, name) { }

    public JsonDatabase(ConnInfo info)
        : this(new JsonServer(info), info.Database) => Info = info;

    public static void Creator()
    {
        // Registers static factories keyed by EngineType.Json; calling it again overwrites the
        // same entries.
        IDatabase.creators[EngineType.Json] = static info => new JsonDatabase(info);
        TableColumn.Creator[EngineType.Json] = static (engine, colName) => new JsonColumn(colName, engine);
    }

    public override bool IsHierarchical => true;
    public override ApproximateTableSizesMode ApproximateTableSizesCapability => ApproximateTableSizesMode.SingleTable;

    public override string Extension => ".jsonl";
    public override ImmutableArray<string> Extensions => _extensions;

    public override Table NewTable(QualifiedName name) => new JsonTable(name, this);

    public override string GetTablePath(QualifiedName tableName) => NativeJson.JsonWriter.GetFileName(Storage, tableName);

    /// <summary>
    /// Runs the size scan on just this one table, so the whole file is loaded; an empty result
    /// yields 0.
    /// </summary>
    public override async Task<long> GetTableRecordCountAsync(QualifiedName name, string? whereClause, int timeout = 30)
        => (await GetApproximateTableSizesAsync([name])).Item2.FirstOrDefault()?.RecordCount ?? 0;

    public override Task<(bool Success, TableSizeInformation[] Sizes)> GetApproximateTableSizesAsync(QualifiedName[]? tableNames)
    {
        tableNames ??= [];
        List<TableSizeInformation> sizes = new(tableNames.Length);
        Parallel.ForEach(tableNames, tableName =>
        {
            using NativeJson.JsonReader reader = new(Storage, tableName.FilePath);
            reader.Initialize(getSize: true);
            TableSizeInformation sizeInfo = new() { Name = tableName, RecordCount = reader.RecordCount, Bytes = reader.ByteCount };
            // List is not thread-safe, so adds from the parallel bodies are serialized; result
            // order follows completion, not input order.
            lock (sizes)
                sizes.Add(sizeInfo);
        });
        // All work has already finished synchronously, so an already completed task is returned.
        return (true, sizes.ToArray()).ToTask();
    }

    public override void FetchSingleTableColumns(Table table, bool includeViews)
    {
        table.ClearColumns();
        using NativeJson.JsonReader reader = new(Storage, table.Name.FilePath);
        reader.Initialize(getSize: false);
        reader.Columns.ForEach(column => table.AddColumn(column));
    }

    public override IDataReader GetTableReader(QualifiedName tableName, IEnumerable<string> selectedColumnNames, IEnumerable<string> selectedColumnExpressions, string? whereClause, int timeout = 30)
    {
        NativeJson.JsonReader reader = new(Storage, tableName.FilePath);
        // Records are not preloaded, and the reader is kept out of a using block because the
        // returned wrapper reads from it after this method returns.
        reader.Initialize(getSize: false);
        return new ColumnSelectingReader(reader, selectedColumnNames.ToArray());
    }

    public override IDirectDataWriter GetDirectTableWriter(ConnInfo info, QualifiedName tableName, Meta.Loader.LoaderColumnInfo[] columns, DirectTableWriterInfo writerInfo, string tableCommentSql)
        => new NativeJson.JsonWriter(Storage, tableName, columns);
}
