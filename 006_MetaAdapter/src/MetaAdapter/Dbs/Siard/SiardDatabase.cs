/*
 * Presents a SIARD archive file as a non-relational source or target for the migration engine. As
 * a source, metadata is read from the archive's metadata XML through a short-lived reader: schemas
 * first, then tables bound to those schemas, then each table's columns, keys and foreign keys
 * through a table reader. As a target, ConversionStart clears the output work folder and rebuilds
 * schemas and tables from the source tables. Table writers are then handed out per table, and
 * ConversionFinish writes the header and compresses the archive. Being connected is only a flag
 * plus a check that the file exists.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using MetaAdapter.Dbs.Siard.NativeSiardReader;
using MetaAdapter.Dbs.Siard.NativeSiardWriter;
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Model;
using Util;
using Util.Extensions;
using Constraint = Meta.Model.Constraint;
using Index = Meta.Model.Index;

namespace MetaAdapter.Dbs.Siard;

/// <summary>
/// Reading and writing one SIARD archive file.
/// </summary>
public class SiardDatabase(SiardServer parentServer, string name) : Meta.Database(parentServer, name), IDatabaseList
{
    // Constructor using ConnInfo as only param
    public SiardDatabase(ConnInfo info) :
        this(new SiardServer(info), info.Database)
    {
        // Info supplies the archive path that the readers, table writers and existence checks use.
        Info = info;
    }

    /// <summary>
    /// Register with Engine
    /// </summary>
    public static void Creator()
    {
        // Engine lookups for EngineType.Siard resolve through these two factory entries, one for
        // databases and one for columns.
        IDatabase.creators[EngineType.Siard] = (info) => new SiardDatabase(info);
        TableColumn.Creator[EngineType.Siard] = (engine, s) => new SiardColumn(s, engine);
    }

    /// <summary>
    /// Flag representing the type of the database.
    /// If false the database is used as some sort of dataset.
    /// Some options are specific to either relational or nonrelational source/target
    /// </summary>
    public override bool IsRelational => false;

    /// <summary>
    /// If UsesFileStreaming is true, the connection will never be automatically closed.
    /// This would typically not be wanted with an operation using a direct connection, hence the specific value.
    /// It also implies the connection probably doesn't need reopening, while there may be issues with the reader if the write connection is closed.
    /// </summary>
    public override bool UsesFileStreaming => true;

    /// <summary>
    /// Indicates if the adapter is able to create a blank database.
    /// </summary>
    public override bool CanCreateBlankDatabase => true;

    /// <summary>
    /// The archive's tables are built by ConversionStart, not by a table-creation step; the archive
    /// itself holds none until ConversionFinish, so none is read back from it either.
    /// </summary>
    public override bool SupportsTableCreation => false;

    public override IdentifierComparisonMode NameComparisonMode => IdentifierComparisonMode.AlwaysSensitive;

    // From https://support.sap.com/content/dam/support/en_us/library/ssp/other-delivery-packages/file-formats-and-data-averaging-tools/siard-specification-sap.pdf
    // File encoding:
    //  “UTF-8“, or “UTF-16“. Unicode defines some additional encodings (the UTF-32 encodings), however, SIARD archives shall not use these encodings.
    //  All streams stored in a SIARD archive, including the XML streams and the table data streams, shall consistently use the same encoding.
    //  The table data streams store textual data enclosed in matching pairs of single or double quote characters (see prior section, XML textual data).
    //  The table data streams are encoded in "UTF-8", or in "UTF-16" if a Byte Order Mark (BOM) is written at the start of the stream according to the Unicode standard.
    //  For XML documents it is possible that the encoding is not explicitly indicated, for example in an XML declaration. However Unicode indicates that when a BOM is given and no encoding indicated then the encoding of the BOM applies, i.e. options UTF-8 or UTF-16.
    public static Encoding TextEncoding => Encoding.UTF8;

    /// <summary>The SIARD type of a column whose lob files hold raw bytes (SiardColumnXml).</summary>
    public const string BlobXmlDataType = "binary large object";

    /// <summary>
    /// Both the flag set by Connect and the file must be present, so deleting the archive reports
    /// disconnected even without a call to Disconnect.
    /// </summary>
    public override bool Connected => File.Exists(this.ParentServer.Connection.ConnectionInfo.Database) && _connected;

    private bool _connected;

    public override void Connect()
    {
        // Repeated calls return early; a missing file throws rather than being created here.
        if (_connected) return;
        var file = this.ParentServer.Connection.ConnectionInfo.Database;
        if (!File.Exists(file))
            throw new Exception("File not exist: " + file);
        _connected = true;
    }

    public override void Disconnect()
    {
        _connected = false;
    }

    public override Task<ResultTuple> CreateDatabaseAsync(ConnInfo info, Action<(string started, string succeeded)> callback = null)
    {
        try
        {
            Directory.CreateDirectory(Path.GetDirectoryName(info.Database));
            // FileMode.CreateNew fails when the file already exists, so an existing archive is
            // never truncated; the exception becomes a failure result carrying its message. The
            // empty file is closed at once.
            using var fs = new FileStream(info.Database, FileMode.CreateNew);
            return ResultTuple.SuccessTask;
        }
        catch (Exception e)
        {
            return ResultTuple.FailureTask(e.Message, "Error");
        }
    }

    public override void FetchSchemas()
    {
        ClearSchemas();

        using var reader = DbReader();
        // DbReader returns null when the archive cannot be opened, leaving the schema list empty.
        if (reader == null) return;

        var meta = reader.Meta;
        // Every element is looked up in the root element's namespace, so the child elements must
        // share that namespace to be found. A missing name or folder element yields null.
        var x = meta.Name.Namespace;

        var schemas = meta.Elements(x + "schemas")
                .Elements(x + "schema")
                .Select(e => new SiardSchema(
                    e.Element(x + "name")?.Value,
                    e.Element(x + "folder")?.Value
                ));

        AddSchemas(schemas);
    }

    private void FetchSchemas(IEnumerable<Table> tables)
    {
        ClearSchemas();

        // Schemas are numbered in first-seen order starting at 0; for tables a.t1, b.t2, a.t3 this
        // gives a=0 and b=1.
        var order = -1;
        var distinctSchemas = tables
            .Select(t => t.Name.Parent)
            .Distinct();

        foreach (var name in distinctSchemas)
        {
            if (SchemaExists(name))
                continue;

            var meta = new SiardSchema(name, ++order);
            Metadata.AddSchema(meta);
        }
    }

    public override void FetchTables(bool includeViews)
    {
        ClearTables();

        // Tables need SiardSchema instances for their folders, so schemas are reloaded from the
        // archive unless the first one already is one.
        if (!Schemas.Any() || Schemas.FirstOrDefault() is not SiardSchema)
            FetchSchemas();

        using var reader = DbReader();
        if (reader == null) return;
        var meta = reader.Meta;
        var x = meta.Name.Namespace;

        var tables = meta.Elements(x + "schemas")
            .Elements(x + "schema")
            .Elements(x + "tables")
            .Elements(x + "table");

        foreach (var t in tables)
        {
            try
            {
                // A table element sits under schema/tables/table, so its grandparent is the schema
                // element whose name qualifies it.
                var schema = t.Parent?.Parent;
                var schemaName = schema?.Element(x + "name")?.Value;
                if (schemaName != null)
                {
                    var name = new QualifiedName(schemaName, t.Element(x + "name").Value);
                    var folder = t.Element(x + "folder")?.Value;
                    // An unmatched schema name falls back to the first schema. When there are no
                    // schemas at all, or a table has no name element, the exception is caught
                    // below and only that table is skipped.
                    var targetSchema = (SiardSchema)(Schemas.FirstOrDefault(a => a.Name.Name == schemaName) ?? Schemas.First());
                    var comment = t.Element(x + "description")?.Value;
                    var table = new SiardTable(name, this, folder, targetSchema, comment);
                    this.AddTable(table);
                }
            }
            catch (Exception ex)
            {
                Util.Helper.DebugLog(ex);
            }
        }
    }

    /// <summary>
    /// Builds target tables from source tables, copying name, comment and columns. Duplicates and
    /// tables whose schema was not created are skipped. The three-argument SiardTable constructor
    /// numbers folders by position in the schema, so the order of this array decides the folder
    /// names.
    /// </summary>
    private void FetchTables(Table[] tables)
    {
        ClearTables();

        foreach (var table in tables)
        {
            if (FindTable(table.Name) != null) continue;
            if (FindSchema(table.Name.Parent) is SiardSchema schema)
            {
                var t = new SiardTable(table.Name, this, schema)
                {
                    Comment = table.Comment
                };
                this.AddTable(t);
                FetchColumns(t, table.Columns);
            }
        }
    }

    public override Table NewTable(QualifiedName name)
        => new SiardTable(name, this);

    /// <summary>
    /// Counts the archive's table elements that sit under a named schema, following the same path
    /// as FetchTables; returns 0 when the archive cannot be opened.
    /// </summary>
    private int ReadOnlyUserCount()
    {
        using var reader = DbReader();
        if (reader == null) return 0;

        var meta = reader.Meta;
        var ns = meta.Name.Namespace;

        return meta.Elements(ns + "schemas")
            .Elements(ns + "schema")
            .Elements(ns + "tables")
            .Elements(ns + "table")
            .Select(table => new
            {
                Table = table,
                Parent = table.Parent
            })
            .Where(x => x.Parent != null)
            .Select(x => new
            {
                x.Table,
                x.Parent,
                ParentsParent = x.Parent.Parent
            })
            .Where(x => x.ParentsParent != null)
            .Select(x => new
            {
                x.Table,
                x.Parent,
                x.ParentsParent,
                SchemaName = x.ParentsParent.Element(ns + "name")?.Value
            })
            .Where(x => x.SchemaName != null)
            .Select(x => new SiardTable(
                new QualifiedName(x.SchemaName, x.Table.Element(ns + "name")?.Value),
                this, x.Table.Element(ns + "folder")?.Value, null, null))
            .Count();
    }

    public override void FetchSingleTableColumns(Table table, bool includeViews)
    {
        var meta = table;
        meta.ClearColumns();
        // Opening the table reader reads its columns. When the table has no schema yet, the whole
        // archive metadata is reloaded first.
        using var reader = OpenTableReader((SiardTable)table);
        reader.Columns.ForEach(column => meta.AddColumn(column));
    }

    public override void FetchSingleTableIndexes(Table table)
    {
        table.ClearIndexes();

        using var reader = OpenTableReader((SiardTable)table);
        var primaryKey = reader.GetPrimaryKey();
        // A primary key is added only when the archive defines one; unique indexes follow it.
        if (primaryKey != null) table.AddIndex(primaryKey);
        var uniqueIndexes = reader.GetUniqueIndexes();
        table.AddIndexes(uniqueIndexes);
    }

    public override Task<Result> IndexCreate(Index index)
    {
        // Index creation only records the index in metadata; nothing is written to the archive,
        // and an unknown table is silently ignored.
        var meta = FindTable(index.TableName);
        meta?.AddIndex(index);
        return Result.SuccessfulTask;
    }

    public override void FetchSingleTableConstraints(Table table)
    {
        table.ClearConstraints();

        using var reader = OpenTableReader((SiardTable)table);
        var foreignKeys = reader.GetForeignKeys();
        table.AddConstraints(foreignKeys);
    }

    public override Task<Result> ConstraintCreate(Constraint constraint)
    {
        // As with indexes, the constraint is only recorded in metadata, and an unknown table is
        // ignored.
        var meta = FindTable(constraint.TableName);
        meta?.AddConstraint(constraint);
        return Result.SuccessfulTask;
    }

    #region Target is readonly

    /// <summary>
    /// Gets a value indicating whether the target database can be written.
    /// </summary>
    /// <remarks>
    /// The target may be read only e.g. because another user is connected to it.
    /// </remarks>
    /// <value><c>true</c> if the target is read only; otherwise, <c>false</c>.</value>
    public bool IsTargetReadOnly { get; private set; }

    /// <summary>
    /// Null when the target is writable, so callers read it only after checking IsTargetReadOnly.
    /// </summary>
    public string TargetReadOnlyErrorDescription
        => IsTargetReadOnly
            ? "Cannot create " + ParentServer.Connection.ConnectionInfo.Database
              + " because it is in use by another user!"
            : null;

    public void VerifyIsTargetReadOnly()
    {
        var otherUsersCount = 0;
        try
        {
            // A failed count is logged and leaves the count at 0, so the target stays writable.
            otherUsersCount = ReadOnlyUserCount();
        }
        catch (Exception e)
        {
            Util.Helper.DebugLog(e);
        }

        IsTargetReadOnly = otherUsersCount > 0;
    }

    #endregion

    // A SIARD archive runs no SQL, so it hands out no ADO.NET commands, as the other
    // file engines (BaseFileDatabase) do.
    public override DbDataAdapter GetAdapter(string sql) => throw new NotSupportedException();
    public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter) => throw new NotSupportedException();
    public override DbCommand GetCommand(string sql, int timeout = 30) => throw new NotSupportedException();
    public override DbParameter GetParameter(CommandParameter parameter) => throw new NotSupportedException();
    protected override DbParameter GetParameter(string name, ParameterDirection parameterDirection, ColumnType dataType, int size) => throw new NotSupportedException();

    public override bool UseParameterizedDml(ColumnType type)
    {
        // Values are never passed as parameters, and no SQL is executed: ExecuteSql always reports
        // 0 affected rows.
        return false;
    }

    public override int ExecuteSql(string sqlCommand, int timeout = 30)
    {
        return 0;
    }

    public Task<string[]> GetDatabaseList()
    {
        // A file has no list of databases, so the result is always empty.
        return Array.Empty<string>().ToTask();
    }

    public virtual IDatabaseList GetDatabase(ConnInfo connInfo)
    {
        return new SiardDatabase(connInfo);
    }

    public Task<bool> DatabaseExists()
    {
        return File.Exists(Info.Database).ToTask();
    }

    public override Task<Result> ConversionStart(Table[] tables)
    {
        // The flag comes from VerifyIsTargetReadOnly; unless that ran first, it is false and the
        // check passes.
        if (IsTargetReadOnly)
        {
            return Result.FailureTask(TargetReadOnlyErrorDescription);
        }

        // Sorting by schema, then by table name, makes folder numbering repeatable. Tables b.x,
        // a.z, a.y become a.y=table0 and a.z=table1 in schema a=0, and b.x=table0 in schema b=1.
        tables = tables
            .OrderBy(x => x.Name.Parent)
            .ThenBy(x => x.Name.Name)
            .ToArray();

        try
        {
            // Output left in the work folder beside the archive from an earlier run is removed; a
            // failed delete is only logged and does not stop the conversion.
            var workFolder = Path.Combine(Path.GetDirectoryName(Info.Database), "DataArchive-output");
            if (Directory.Exists(workFolder))
            {
                Directory.Delete(workFolder, true);
            }
        }
        catch (Exception e)
        {
            Util.Helper.DebugLog(e);
        }

        // Schemas must exist before tables, because FetchTables(Table[]) drops any table whose
        // schema is not found.
        FetchSchemas(tables);
        FetchTables(tables);

        return Result.SuccessfulTask;
    }

    public override Task<Result> ConversionFinish(IDatabase[] sourceDbs, string optionsString, CancellationToken cancellation)
    {
        // Only the first source database feeds the writer, so at least one is required; the header
        // is written before the archive is compressed.
        var writer = new SiardDatabaseWriter(sourceDbs[0], this, optionsString);
        writer.CreateHeader();
        writer.CompressDatabase();
        return Result.SuccessfulTask;
    }

    public override LoadMode OptimalLoadMode(IEnumerable<ColumnDataType> dataTypes)
    {
        return LoadMode.Direct;
    }

    public override IDataReader GetTableReader(QualifiedName tableName,
        IEnumerable<string> selectedColumnNames,
        IEnumerable<string> selectedColumnExpressions, string whereClause, int timeout = 30)
    {
        var table = (SiardTable)FindTable(tableName);
        // An unknown table triggers one reload of the table list from the archive; if it is still
        // missing, null is returned.
        if (table == null)
        {
            FetchTables(false);
            table = (SiardTable)FindTable(tableName);
        }

        if (table == null) return null;

        // Only the named columns are exposed; the column expressions and the where clause are not
        // applied.
        return new ColumnSelectingReader(OpenTableReader(table), selectedColumnNames.ToArray());
    }

    private SiardTableReader OpenTableReader(SiardTable table)
    {
        // A table without a schema, such as one from NewTable, has no folders. The full metadata
        // is reloaded, and the freshly loaded table with the same name replaces it. The nested
        // FetchSingle calls do not loop back here, because reloaded tables already carry their
        // schema.
        if (table.Schema == null)
        {
            FetchSchemas();
            FetchTables(false);
            foreach (var tbl in Tables)
            {
                FetchSingleTableColumns(tbl, false);
                FetchSingleTableIndexes(tbl);
                FetchSingleTableConstraints(tbl);
            }

            table = (SiardTable)FindTable(table.Name);
        }

        var reader = new SiardTableReader(new SiardDatabaseReader(Info.Database), table.Name, table.Schema.Folder, table.Folder);
        // Columns are read before returning, so Columns and the key lookups work at once.
        reader.ReadColumns();
        return reader;
    }

    public override IDirectDataWriter GetDirectTableWriter(ConnInfo info, QualifiedName tableName, LoaderColumnInfo[] columns, DirectTableWriterInfo writerInfo, string tableCommentSql)
    {
        if (IsTargetReadOnly)
        {
            throw new InvalidOperationException(TargetReadOnlyErrorDescription);
        }

        // Both folders are required, because the writer places table data under schema and table
        // folders.
        ArgumentException.ThrowIfNullOrWhiteSpace(writerInfo.TableFolder);
        ArgumentException.ThrowIfNullOrWhiteSpace(writerInfo.SchemaFolder);

        var siardColumns = columns
            .Select(column =>
            {
                // Each loader column is matched by name to its column definition to get its index
                // and LOB folder; First throws if a column has no definition.
                var def = writerInfo.ColumnsInfo.First(c => c.Name == column.Name);
                return new SiardColumn(column.Name, this.Engine)
                {
                    DataType = new ColumnDataType(this.Engine.Type, column.DataType),
                    ColumnIndex = def.Index,
                    LobFolder = PathHelper.TrimPathSegments(def.LobFolder),
                    NotNull = column.NotNull
                };
            })
            .ToArray();

        // Version and LOB settings come from the info argument, while the output file is always
        // this database's archive path.
        return new SiardTableWriter(new SiardTableWriterOptions
        {
            TableName = tableName.Name,
            SchemaFolder = writerInfo.SchemaFolder,
            TableFolder = writerInfo.TableFolder,
            Columns = siardColumns,
            SiardVersion = info.SiardInfo.Version,
            DbFile = Info.Database,
            InlineLob = info.SiardInfo.InlineLob,
            InlineLobMaxBytes = info.SiardInfo.InlineLobMaxBytes,
            LobFolder = info.SiardInfo.LobFolder,
        });
    }

    /// <summary>
    /// Open failures are logged and turned into null; every caller treats null as an empty archive.
    /// </summary>
    private SiardDatabaseReader DbReader()
    {
        SiardDatabaseReader reader = null;
        try
        {
            reader = new SiardDatabaseReader(Info.Database);
        }
        catch (Exception ex)
        {
            Util.Helper.DebugLog(ex);
        }

        return reader;
    }

    public override ResultTuple DropTableFile(QualifiedName tableName)
    {
        return ResultTuple.Success;
    }

    public override Task<long> GetTableRecordCountAsync(QualifiedName name, string whereClause, int timeout = 30)
    {
        using var reader = DbReader();
        // An unreadable archive counts as 0 records; the where clause is not applied.
        return Task.FromResult(reader?.ReadRecordCount(name) ?? 0);
    }

    private void FetchColumns(SiardTable target, IEnumerable<TableColumn> columns)
    {
        // Column indexes are 0-based in source order, while LOB folder names are 1-based.
        int order = -1;
        foreach (var column in columns)
        {
            var c = new SiardColumn(column.Name, target.ParentDatabase.Engine)
            {
                DataType = column.DataType,
                ColumnIndex = ++order,
                NotNull = column.NotNull,
                IsComputed = column.IsComputed,
                Comment = column.Comment,
            };

            // Large-object and byte[] columns get a folder for out-of-row values.
            if (c.DataType.ColumnType.IsLargeObject() || c.DataType.SystemType == typeof(byte[]))
            {
                var lobDir = this.Info.SiardInfo.LobFolder;
                var schemaFolder = target.Schema.Folder;
                var tableFolder = target.Folder;

                var relativeLob = Path.Combine(schemaFolder, tableFolder, $"lob{c.ColumnIndex + 1}");
                // With schema folder schema0, table folder table2 and a column at index 2,
                // relativeLob is schema0/table2/lob3. If LobFolder is "lobs", the rooted form is
                // lobs/schema0/table2/lob3; if LobFolder is empty, it is lob/schema0/table2/lob3.
                var inLobRoot = lobDir.HasContent() ? Path.Combine(lobDir, relativeLob) : Path.Combine("lob", relativeLob);

                // Only a LobFolder that PathHelper reports as relative keeps the rooted form;
                // otherwise the path relative to the table is used.
                var resolved = PathHelper.IsRelativeLocation(lobDir) ? inLobRoot : relativeLob;
                c.LobFolder = PathHelper.TrimPathSegments(PathHelper.NormalizeFolderPath(resolved));
            }

            target.AddColumn(c);
        }
    }
}
