/*
 * Holds the state of one replication project and moves it to and from disk. The state is the
 * source databases keyed by alias, the target database, the options and a set of table mappings
 * indexed twice. Sources are added, attached, replaced, renamed or removed through alias-based
 * methods, and these keep the alias in each database name and each table's left name consistent.
 * Project files are written as a versioned, encrypted DTO, and LoadProjectAsync rebuilds all state
 * from one before overlaying any stored model JSON. The remaining members build report
 * dictionaries and telemetry events from the current sources, target, options and table counts.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.Json;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter;
using MetaAdapter.Base.Model;
using Util;
using Util.Extensions;
using Util.Helpers;
using Util.Json;
using Util.Json.Converters;
using Util.Json.Resolvers;
using Util.Telemetry;
using Util.Telemetry.Events;
using Helper = Util.Helper;

public partial class ReplicationProject : ProjectFile, IToReport
{
    /// <summary>
    /// Used for the model JSON written by SaveModelAsync and SaveProjectFileAsync and read by
    /// ImportModelAsync. Property names keep their declared casing and are matched
    /// case-sensitively. Unknown members are skipped. Default values are omitted on write. Cycles
    /// are dropped. Deserialized collections replace any that were pre-initialized.
    /// </summary>
    public static readonly JsonSerializerOptions JsonOptions = new()
    {
        WriteIndented = true,
        AllowTrailingCommas = true,
        PropertyNamingPolicy = null,
        PropertyNameCaseInsensitive = false,
        PreferredObjectCreationHandling = System.Text.Json.Serialization.JsonObjectCreationHandling.Replace,
        ReferenceHandler = System.Text.Json.Serialization.ReferenceHandler.IgnoreCycles,
        UnmappedMemberHandling = System.Text.Json.Serialization.JsonUnmappedMemberHandling.Skip,
        IgnoreReadOnlyProperties = true,
        DefaultIgnoreCondition =
            System.Text.Json.Serialization.JsonIgnoreCondition.WhenWritingDefault,
        Converters = { new EnumMemberConverter() },
        TypeInfoResolver = new ToJsonResolver()
    };

    /// <summary>
    /// Numeric project id. It is set from the DTO's Uid on load and is used to name the temp
    /// directory and to tag telemetry.
    /// </summary>
    private int _id;

    /// <summary>
    /// Stable project identity. LoadProjectAsync assigns it only while it is still Guid.Empty, so
    /// an identity already set survives a reload.
    /// </summary>
    private Guid _uuid;

    private IDatabase? _target;
    private ProjectRunReport? _extraInfo;
    private string? _description;
    private string? _filePath;
    private string? _projectName;

    /// <summary>
    /// Sources keyed by alias. An unnamed or null alias is stored under the empty string, which is
    /// why lookups map null to string.Empty.
    /// </summary>
    private readonly Dictionary<string, IDatabase> _sources = new ();
    /// <summary>
    /// Defaults to a Full project. The project type lives inside these settings, so replacing them
    /// through SetOptions also changes GetProjectType.
    /// </summary>
    private ReplicationSettings _options = new (ReplicationProjectType.Conversion);

    /// <summary>
    /// Tables keyed by their exact left (source) qualified name. TablesByLowerName holds the same
    /// instances keyed by the lowercased name so that case-insensitive sources can detect
    /// duplicates. AddTable and RemoveTable update both dictionaries together.
    /// </summary>
    protected ConcurrentDictionary<QualifiedName, ReplicationTable> Tables = new();
    protected ConcurrentDictionary<QualifiedName, ReplicationTable> TablesByLowerName = new();

    /// <summary>
    /// When false, SaveModelAsync skips writing the model.
    /// </summary>
    private bool _reportingEnabled = true;

    public int GetProjectId()
    {
        return _id;
    }

    public void SetProjectId(int id)
    {
        _id = id;
    }

    public Guid GetProjectUuid()
    {
        return _uuid;
    }

    public void SetProjectUuid(Guid uuid)
    {
        _uuid = uuid;
    }

    /// <summary>
    /// Connection info of the first source database.
    /// </summary>
    public ConnInfo? ConnectionInfo => GetFirstDatabase()?.Info;

    #region Source

    public IDatabase? GetFirstDatabase()
    {
        // Returns the first entry in the dictionary's enumeration order, or null when there are no
        // sources. FindTable and SendCreateTelemetry rely on this database.
        return _sources.Count > 0 ? _sources.First().Value : null;
    }

    public IDatabase[] GetDatabases()
    {
        return _sources.Values.ToArray();
    }

    #endregion

    #region Target

    public IDatabase? GetTargetDatabase()
    {
        return _target;
    }

    private void SetTargetDatabase(IDatabase target)
    {
        _target = target;
    }

    public ConnInfo[] GetConnInfos() => GetDatabases().Select(a => a.Info).ToArray();

    public ConnInfo? GetTargetConnInfo() => GetTargetDatabase()?.Info;

    public void SetDatabase(IDatabase target)
    {
        SetTargetDatabase(target);
    }

    public void SetDatabase(ConnInfo target)
    {
        // Builds the database object through Creator from the connection info and installs it as
        // the target. The new database is not connected or fetched here.
        SetDatabase(Creator.NewDatabase(target));
    }

    #endregion

    #region Replication Type

    /// <summary>
    /// The type is read from the current options object, not stored on the project.
    /// </summary>
    public ReplicationProjectType GetProjectType() => GetOptions().GetProjectType();

    public void SetProjectType(ReplicationProjectType type) => GetOptions().SetProjectType(type);

    #endregion

    public ReplicationSettings GetOptions()
    {
        return _options;
    }

    public void SetOptions(ReplicationSettings options)
    {
        _options = options;
    }

    public ProjectRunReport? GetExtraInfo()
    {
        return _extraInfo;
    }

    public void SetExtraInfo(ProjectRunReport? extraInfo)
    {
        _extraInfo = extraInfo;
    }

    #region Source

    /// <summary>
    /// Dictionary keys are never null, so the coalesce only guards the declared type. The result
    /// keeps the key order that GetProjectData uses to write sources.
    /// </summary>
    public string[] GetAliases() => _sources.Keys.Select(a => a ?? string.Empty).ToArray();

    public bool HasMultipleDatabases() => GetDatabases().Length > 1;

    public IDatabase? FindDatabase(string? alias)
    {
        // Returns null for an unknown alias, whereas GetDatabase throws KeyNotFoundException. Both
        // map a null alias to the empty key.
        return _sources.ContainsKey(alias ?? string.Empty) ? GetDatabase(alias) : null;
    }

    public IDatabase GetDatabase(string? alias)
    {
        return _sources[alias ?? string.Empty];
    }

    public void AddDatabase(string? alias, IDatabase source, bool fetchAndMap)
    {
        // The alias is cleaned first and then written into the database name, so every table
        // loaded from this source carries the same alias.
        alias = SanitizeDatabaseAlias(alias);
        source.Name = source.Name.WithDatabaseAlias(alias);
        // Dictionary.Add throws on a duplicate alias. By then the database name has already been
        // changed.
        _sources.Add(alias, source);
        // Tables are loaded from whatever the database has already fetched, and each is marked
        // selected. This method does not fetch schemas.
        if(fetchAndMap) LoadTables(source, true, alias);
    }
    
    public async Task AttachDatabaseAsync(string? alias, IDatabase source)
    {
        alias = SanitizeDatabaseAlias(alias);
        source.Name = source.Name.WithDatabaseAlias(alias);
        _sources.Add(alias, source);
        // Schemas and tables are fetched on a worker thread before LoadTables reads db.Tables.
        await FetchSource(source);
        // New tables start selected only when procedures are disabled in the options.
        LoadTables(source, !GetOptions().GetProceduresEnabled(), alias);
    }

    public async Task RegisterDatabaseAsync(string? alias, IDatabase source)
    {
        // Unlike AddDatabase, the alias is not cleaned and no tables are added to the project. A
        // null alias is kept as null in the name but is stored under the empty key.
        source.Name = source.Name.WithDatabaseAlias(alias);
        _sources.Add(alias ?? string.Empty, source);
        await FetchSource(source);
    }

    public void AddUnnamedDatabase(IDatabase source)
    {
        // The database is stored under the empty alias, and its name is left unchanged.
        _sources.Add(string.Empty, source);
    }

    private static string SanitizeDatabaseAlias(string? alias)
    {
        var aliasTranslated = alias ?? string.Empty;
        // A path-like alias that points to an existing directory is shortened to the directory's
        // last segment. For example, an existing folder given as a full path becomes just its
        // folder name.
        if (aliasTranslated.Contains('\\'))
        {
            var dir = new DirectoryInfo(aliasTranslated);
            if (dir.Exists) aliasTranslated = dir.Name;
        }

        // Every character that is invalid in a file name becomes '_'. For example, 'a/b' becomes
        // 'a_b', because '/' is invalid on every platform.
        foreach (var invalidFileNameChar in Path.GetInvalidFileNameChars())
            aliasTranslated = aliasTranslated.Replace(invalidFileNameChar, '_');
        
        // An empty or whitespace alias gets a resource prefix plus a shortened new GUID, so
        // repeated calls produce different aliases.
        if (aliasTranslated.IsNullOrWhiteSpace()) aliasTranslated = ResourceStrings.GetString(-1948782022) + Helper.Shortened(Guid.NewGuid());

        return aliasTranslated;
    }

    /// <summary>
    /// Connects only if not already connected, loads schemas and then tables (including views when
    /// the connection info asks for them), and always disconnects at the end. The work runs on the
    /// thread pool.
    /// </summary>
    static private Task FetchSource(IDatabase db)
    {
        return Task.Run(() =>
        {
            if(!db.Connected) db.Connect();
            try
            {
                db.FetchSchemas();
                db.FetchTables(db.Info.IncludeViews);
            }
            finally
            {
                db.Disconnect();
            }
        });
    }

    public async Task ReplaceDatabaseAsync(string alias, IDatabase source, bool reload)
    {
        // Without reload, the stored source is left as it is, and the passed database is used only
        // to compare table lists.
        if (reload)
        {
            source.Name = source.Name.WithDatabaseAlias(alias);
            _sources[alias] = source;
            await FetchSource(source);
        }

        // Tables of this alias whose left name no longer exists in the source are dropped. For
        // example, if the source lost Orders, its mapping is removed.
        var staleTableNames = Tables.Values
            .Where(a => a.GetSourceName().DatabaseAlias == alias && source.FindTable(a.GetSourceName()) is null)
            .Select(a => a.GetSourceName());
        foreach (var name in staleTableNames)
        {
            RemoveTable(name);
        }

        // Every source table the project does not yet know is added, prepared for a metadata fetch
        // and indexed with the source's name comparison mode. Existing mappings are left
        // untouched.
        foreach (var name in source.TableNamesAliased.Where(a => FindTable(a) == null))
        {
            var newTable = new ReplicationTable(GetProjectType(), name.WithDatabaseAlias(alias));
            newTable.ConfigureForOperation(GetProjectType(), ReplicationEngine.ReplicationOperation.MetadataFetch, GetOptions());
            AddTable(newTable, source.NameComparisonMode);
        }
    }

    /// <summary>
    /// storeTargetNames only sets each new table's selected flag. Names that are already present
    /// are resolved by AddTable, which keeps the existing mapping.
    /// </summary>
    public void LoadTables(IDatabase db, bool storeTargetNames, string? alias)
    {
        foreach (Table table in db.Tables)
        {
            var t = new ReplicationTable(GetProjectType(),
                table.Name.WithDatabaseAlias(alias));
            t.SetIsSelected(storeTargetNames);
            var newTable = t;
            AddTable(newTable, db.NameComparisonMode);
        }
    }

    /// <summary>
    /// Clears any source(s).
    /// </summary>
    public void ClearDatabases()
    {
        _sources.Clear();
    }

    /// <summary>
    /// Renames src db from origAlias to newAlias.
    /// </summary>
    /// <param name="origAlias"></param>
    /// <param name="newAlias"></param>
    /// <param name="executionOptions"></param>
    public void RenameDatabase(string? origAlias, string newAlias, ExecutionOptions executionOptions)
    {
        // A null or empty original alias is looked up under the empty key.
        origAlias = origAlias.HasContent() ? origAlias : string.Empty;
        var db = GetDatabase(origAlias);
        // The tables are captured before their aliases change, because GetTablesByAlias matches on
        // the old alias.
        var tables = GetTablesByAlias(origAlias);
        db.Name = db.Name.WithDatabaseAlias(newAlias);
        foreach (var tbl in tables)
        {
            tbl.SetSourceName(tbl.GetSourceName().WithDatabaseAlias(newAlias));
        }
        // The key is swapped by removing and then adding. Add throws if newAlias is already in
        // use, and at that point the old entry is already gone.
        _sources.Remove(origAlias);
        _sources.Add(newAlias, db);
        // Each table is replicated again against the renamed source and the target in parallel.
        // Foreign keys are resolved only after every table has finished, because they refer to the
        // other tables in the same array.
        Parallel.ForEach(tables, tbl => { tbl.ReplicateTable(GetProjectType(), GetOptions(), db, GetTargetDatabase(), executionOptions); });
        Parallel.ForEach(tables, tbl => { tbl.ResolveForeignKeys(tables); });
    }

    /// <summary>
    /// Deletes a source.
    /// </summary>
    /// <param name="alias"></param>
    public void RemoveDatabase(string? alias)
    {
        // Tables are removed first. They are found by alias, so the source entry must still be
        // known while they are looked up.
        RemoveTablesByAlias(alias);
        _sources.Remove(alias ?? string.Empty);
    }

    #endregion

    #region Tables

    protected void ClearTables()
    {
        // Both indexes are cleared together so they stay in sync.
        Tables.Clear();
        TablesByLowerName.Clear();
    }

    public int GetTableCount()
    {
        return Tables.Count;
    }

    public ICollection<ReplicationTable> GetTables()
    {
        return Tables.Values;
    }

    public IEnumerable<ReplicationTable> GetUnselectedTables()
    {
        // These queries are lazy and read the live dictionary each time they are enumerated.
        // GetSelectedTableCount counts again on every call.
        return Tables.Values.Where(a => !a.IsSelected());
    }

    public IEnumerable<ReplicationTable> GetSelectedTables()
    {
        return Tables.Values.Where(a => a.IsSelected());
    }

    public int GetSelectedTableCount()
    {
        return GetSelectedTables().Count();
    }

    public IEnumerable<QualifiedName> GetSelectedTableNames()
    {
        return GetSelectedTables().Select(a => a.GetSourceName());
    }

    public ReplicationTable? FindTable(QualifiedName? tableName)
    {
        if (tableName == null) return null;
        // The exact key is tried first. A name without a schema is then retried under the first
        // source's default schema. For example, Orders is retried as schema.Orders.
        if (Tables.TryGetValue(tableName, out var t)) return t;
        if (!tableName.HasParent())
        {
            Tables.TryGetValue(tableName.WithParent(GetFirstDatabase().DefaultSchema), out t);
        }
        return t;
    }

    public ReplicationTable[] GetTablesInSchema(string? parent)
    {
        // A null or empty schema returns an empty array. Otherwise the schema must equal the key's
        // parent exactly, as an ordinal string comparison.
        if (!parent.IsNullOrEmpty())
        {
            return Tables.Where(a => a.Key.Parent == parent).Select(a => a.Value).ToArray();
        }
        return Array.Empty<ReplicationTable>();
    }

    public ReplicationTable? FindTableByName(QualifiedName tableName)
    {
        // Searches by the right (target) name with a linear scan, not through the dictionary keys.
        return Tables.Values.FirstOrDefault(a => a.GetTargetName() == tableName);
    }

    /// <summary>
    /// Insert a new Table into the schema. When a table with the same name already exists,
    /// the existing instance is kept under the new name.
    /// <param name="newTable">Table to insert.</param>
    /// <param name="nameComparisonMode"></param>
    /// </summary>
    public void AddTable(ReplicationTable newTable, IdentifierComparisonMode nameComparisonMode)
    {
        // The lowercased key drives duplicate detection only when the source compares names
        // case-insensitively.
        var keyLowerCased = newTable.GetSourceName().Lowercased();
        
        // For example, with a case-insensitive source, adding dbo.ORDERS while dbo.Orders exists
        // finds the old entry through the lowercase index. The old mapping is removed, renamed to
        // dbo.ORDERS and re-added, and newTable is discarded.
        if (Tables.TryGetValue(newTable.GetSourceName(), out var existingTable) ||
            nameComparisonMode == IdentifierComparisonMode.AlwaysInsensitive && TablesByLowerName.TryGetValue(keyLowerCased, out existingTable))
        {
            var s = $"{ResourceStrings.GetString(-1948782029)}{newTable.GetSourceName()}{ResourceStrings.GetString(-1948809089)}";
            Helper.DebugLog(ResourceStrings.GetString(-1948800903), s, null);
            RemoveTable(existingTable.GetSourceName());
            existingTable.SetSourceName(newTable.GetSourceName());
            Tables.TryAdd(existingTable.GetSourceName(), existingTable);
            TablesByLowerName.TryAdd(keyLowerCased, existingTable);
            return;
        }

        // TryAdd leaves an entry that is already present in place, which matters when loading
        // tables in parallel.
        Tables.TryAdd(newTable.GetSourceName(), newTable);
        TablesByLowerName.TryAdd(keyLowerCased, newTable);
    }
    
    public void LoadTables(IEnumerable<QualifiedName> tableNames, bool storeTargetNames, IdentifierComparisonMode nameComparisonMode)
    {
        foreach (var qName in tableNames)
        {
            // Tables built here always use the Full project type and the names exactly as given,
            // with no alias.
            var t = new ReplicationTable(ReplicationProjectType.Conversion, qName);
            t.SetIsSelected(storeTargetNames);
            var newTable = t;
            AddTable(newTable, nameComparisonMode);
        }
    }

    /// <summary>
    /// Removes a table as easily as possible.
    /// </summary>
    /// <param name="key">Gets the qualified table name.</param>
    public void RemoveTable(QualifiedName key)
    {
        var keyLowercased = key.Lowercased();
        // Removing an absent key is a no-op, so calling this twice does no harm.
        Tables.Remove(key, out _);
        TablesByLowerName.Remove(keyLowercased, out _);
    }

    public ReplicationTable[] GetTablesByAlias(string? alias)
    {
        // Returns a snapshot array, so callers such as RemoveTablesByAlias can remove tables while
        // iterating. A null or empty alias selects the tables of the unnamed source.
        var tmpAlias = alias.HasContent() ? alias : string.Empty;
        return Tables.Values.Where(a => a.GetSourceName().DatabaseAlias == tmpAlias).ToArray();
    }

    public void RemoveTablesByAlias(string? alias)
    {
        foreach (var tbl in GetTablesByAlias(alias))
        {
            RemoveTable(tbl.GetSourceName());
        }
    }

    #endregion

    #region Project file

    public void SaveEncrypted(string path, string app, string version, byte[] key)
    {
        // Builds the DTO, serializes it as UTF-8 JSON, wraps it with the V1 data version and
        // encrypts it with the key. The file path is recorded only after the bytes are written.
        var bytes = EncryptProject(app, version, key);
        File.WriteAllBytes(path, bytes);
        SetFilePath(path);
    }

    protected byte[] SerializeProjectBytes(string app, string version)
    {
        return ProjectFile.ToBytes(JsonSerializer.SerializeToUtf8Bytes(GetProjectData(app, version), JsonHelper.OptionsDefault), DataVersion.V1);
    }

    protected byte[] EncryptProject(string app, string version, byte[] key)
    {
        return Util.Crypto.Encryptor.Encrypt(SerializeProjectBytes(app, version), key);
    }

    protected async Task LoadProjectAsync(ReplicationProject2 dto)
    {
        // The numeric id always comes from the DTO. The GUID is taken from the DTO only if none is
        // set, and a new one is generated when the DTO has none either.
        SetProjectId(dto.Uid);
        if (GetProjectUuid() == Guid.Empty)
        {
            SetProjectUuid(dto.Id != Guid.Empty ? dto.Id : Guid.NewGuid());
        }

        // Core settings
        GetOptions().SetProjectType(dto.Type == default(ReplicationProjectType) ? ReplicationProjectType.Conversion : dto.Type);
        
        SetDescription(dto.Description);

        SetOptions(new ReplicationSettings(GetProjectType()));
        ReplicationSettings.LoadOptionData(GetOptions(), dto.Options);
        
        ClearDatabases();

        foreach (AliasedConnInfo s in dto.Sources)
        {
            // A blank alias is rejected for every app except the one named by the resource string.
            // Sources processed before the failing one stay registered.
            if (dto.App != ResourceStrings.GetString(-1948804110) && s.Alias.IsNullOrWhiteSpace())
            {
                throw new ArgumentException(ResourceStrings.GetString(-1948781869));
            }

            s.FillDbConnInfos();
            var db = Creator.NewDatabase(s);
            db.Name = db.Name.WithDatabaseAlias(s.Alias);
            // Dictionary.Add throws if two sources share an alias.
            _sources.Add(s.Alias, db);
        }

        // Target 
        dto.Target.FillDbConnInfos();
        SetTargetDatabase(Creator.NewDatabase(dto.Target));

        ClearTables();

        // Tables are added in parallel, which the concurrent dictionaries allow. Entries without a
        // name are skipped. Each table's alias must match a loaded source, or GetDatabase throws.
        dto.Tables.ForEachParallel(n =>
        {
            if (n.Name == null) return;
            var t = new ReplicationTable(GetProjectType(), n.Name);
            t.ApplyTableMapping(n);
            var db = GetDatabase(t.GetSourceName().DatabaseAlias);
            AddTable(t, db.NameComparisonMode);
        });

        // This must run last, because the stored model is matched to the databases just created,
        // by alias and target.
        await ImportModelAsync(this);
    }

    private ReplicationProject2 GetProjectData(string app, string version)
    {
        // Every table is written, whether selected or not, and each source is stored with its
        // alias so that loading can rebuild the keys.
        var tables = GetTables().Select(ToTableDescriptor).ToArray();
        return new ReplicationProject2
        {
            Uid = GetProjectId(),
            Id = GetProjectUuid(),
            App = app,
            Version = version,
            Type = GetProjectType(),
            Name = ResolveName(),
            Description = GetDescription(),
            Options = GetOptions().Options.BuildData(),
            Sources = GetAliases().Select(alias => new AliasedConnInfo(GetDatabase(alias).Info, alias)).ToArray(),
            Target = GetTargetConnInfo(),
            Tables = tables
        };
    }

    /// <summary>
    /// Flattens one table mapping into its plan. The cut-off column and its warm and hot values
    /// travel together with the storage temperature in one record.
    /// </summary>
    private static TableReplicationPlan ToTableDescriptor(ReplicationTable t)
    {
        return new TableReplicationPlan
        {
            Name = t.GetSourceName(),
            SourceTableData = t.GetTableSettings(),
            TargetName = t.GetTargetName(),
            IsSelected = t.IsSelected(),
            UsingCustomComparisonKey = t.IsUsingCustomComparisonKey(),
            SourceComparisonKey = t.GetSourceComparisonKey(),
            IsManuallyMapped = t.IsManuallyMapped(),

            TableCreation = t.GetTableCreation(),
            LoadMode = t.GetLoadMode(),
            TableIndexing = t.GetTableIndexing(),
            Copying = t.GetDataCopying(),
            CreateIndexes = t.GetCreateIndexes(),
            CreateForeignKeys = t.GetCreateForeignKeys(),
            UseComputeExpressions = t.GetUseComputeExpressions(),
            CustomTableOptions = t.CustomTableOptions,
            DataValidation = t.GetDataValidation(),
            ComparisonStats = t.GetComparisonStats(),
            VersioningColumnName = t.VersioningColumnName,
            PartitioningSourceOnly = t.IsPartitioningSourceOnly(),
            PartitioningWhereExpressions = t.GetPartitionWhereExpressions(),
            SourceWhereClause = t.SourceWhereClause,
            TargetWhereClause = t.TargetWhereClause,

            SliceCount = t.GetSliceCount(),
            SliceColumn = t.SliceColumn,
            IngestionCodeUseCustom = t.IsIngestionCodeCustom(),
            IngestionCodeCustom = t.IngestionCodeCustom,

            Columns = t.GetColumnMappings().Select(ToColumnDescriptor).ToArray(),
            Indexes = t.GetIndexes(),
            Constraints = t.GetForeignKeys(),
            CutOff = new LicenseRecord
            {
                ColumnName = t.CutOffColumnName,
                WarmValue = t.CutOffWarmValue,
                HotValue = t.CutOffHotValue,
                StorageTemperature = t.GetStorageTemperature()
            }
        };
    }

    private static ColumnDefinition2 ToColumnDescriptor(ColumnDefinition col)
    {
        // Copies each column's settings into the serializable column definition, one property
        // each.
        var c = new ColumnDefinition2
        {
            Name = col.GetColumnName(),
            IsSelected = col.IsNullable(),
            IsUserDefined = col.IsUserDefined(),
            TargetName = col.GetDataType(),
            TargetDatatypeName = col.GetTypeName(),
            TargetArrayDataTypeName = col.ElementType,
            TargetPrecision = col.GetPrecision(),
            TargetScale = col.GetScale(),
            TargetNotNull = col.GetNotNull(),
            TargetDefault = col.DefaultValue,
            TargetIncrementing = col.GetIncrementing(),
            TargetComment = col.GetComment(),
            TargetCollation = col.GetCollation(),
            TargetCaseSpecific = col.GetCaseSpecific(),
            TargetCharacterSet = col.GetCharacterSet(),
            TargetUserTypeName = col.GetUserTypeName(),
            TargetComputeExpression = col.GetComputeExpression(),
        };
        return c;
    }

    public bool IsReportingEnabled()
    {
        return _reportingEnabled;
    }

    public void SetReportingEnabled(bool enabled)
    {
        _reportingEnabled = enabled;
    }

    public async Task ImportModelAsync(ReplicationProject source)
    {
        try
        {
            // Nothing is applied when the stored model is empty. An unparsable model is only
            // logged.
            var input = await GetModelJsonAsync();

            if (input.HasContent())
            {
                if (input.FromJson<MetaModel>(JsonOptions) is { } mod)
                {
                    foreach (var db in mod.Sources)
                    {
                        var dbModel = db;
                        // Each source model is applied to the database in source that has the same
                        // alias. The factory creates a default column for the engine when one is
                        // needed.
                        var dbFound = (Database)source.GetDatabases().FirstOrDefault(a => a.Name.DatabaseAlias == dbModel.Name.DatabaseAlias)!;

                        db.FromModel(dbFound, () => Creator.NewColumn(dbFound.Engine, ResourceStrings.GetString(-1948802776)));
                    }

                    mod.Target!.FromModel((Database)source.GetTargetDatabase()!, () => Creator.NewColumn(source.GetTargetDatabase()!.Engine, ResourceStrings.GetString(-1948802776)));
                }
                else
                {
                    Helper.DebugLog(ResourceStrings.GetString(-1948782002), null, null);
                }
            }
        }
        catch (Exception ex)
        {
            // Any failure is logged and swallowed, so a missing or broken model leaves the freshly
            // loaded databases as they are.
            Helper.DebugLog(ex, null, ResourceStrings.GetString(-1948782065));
        }
    }

    /// <summary>
    /// Stores the project model as JSON, unless saving is disabled or the project has no name.
    /// </summary>
    /// <returns></returns>
    public Task SaveModelAsync()
    {
        // The name falls back to the file path, so an unnamed project that has a path is still
        // saved.
        if (!IsReportingEnabled() || ResolveName().IsNullOrWhiteSpace())
        {
            return ResultTuple.CanceledTask;
        }
        var json = GetProjModelFromStore(this).ToJson(JsonOptions);
        return SaveModelJsonAsync(json);
    }

    public async Task<ResultTuple> SaveProjectFileAsync(string? path)
    {
        // A blank path returns a failure result instead of throwing. On success the file path
        // stored on the project is not changed.
        if (path.IsNullOrWhiteSpace())
        {
            return ResultTuple.Failure(ResourceStrings.GetString(-1948781855), ResourceStrings.GetString(-1948781919));
        }

        var json = GetProjModelFromStore(this).ToJson(JsonOptions);

        await FileHelper.SaveAsync(path, json);
        
        return ResultTuple.Success;
    }

    private static MetaModel GetProjModelFromStore(ReplicationProject proj)
    {
        var sources = new List<DatabaseModel>();
        // Each source is converted to its model through the Database type. The order follows the
        // enumeration of GetDatabases.
        ReadOnlySpanExtensions.ForEach<IDatabase>(proj.GetDatabases(), a => sources.Add((DatabaseModel)(Database)a));
        return new MetaModel
        {
            Sources = ImmutableCollectionsMarshal.AsImmutableArray(sources.ToArray()),
            Target = (DatabaseModel)(Database)proj.GetTargetDatabase()!
        };
    }

    public string GetTempDirectory()
    {
        // The base directory is the option's schema name when it is not null, and otherwise the
        // app temp directory. A subfolder per project id keeps projects apart.
        var directory = GetOptions().GetSchemaName() ?? FileHelper.AppDirTemp;
        return Path.Combine(directory, $"{ResourceStrings.GetString(-1948781575)}{GetProjectId()}");
    }

    public string GetTempProjectFile()
    {
        return Path.Combine(GetTempDirectory(), ResourceStrings.GetString(-1948781589));
    }

    #endregion

    #region Json

    Dictionary<string, string> IToReport.ToReportDictionary()
    {
        // Only selected tables are counted for the creation-mode and manual-mapping figures. The
        // total table count includes all tables.
        var tables = GetSelectedTables().ToArray();
        var dict = new Dictionary<string, string>
        {
            { ResourceStrings.GetString(-1948781676), GetProjectName() },
            { ResourceStrings.GetString(-1948781692), GetProjectType().ToEnumMember() },
        };
        // Source engine codes are joined with ';'. For example, two sources give two codes
        // separated by one semicolon.
        dict.Add(ResourceStrings.GetString(-1948781644), GetConnInfos()?.Select(a => a.Type.GetCode()).Join(';'));
        dict.Add(ResourceStrings.GetString(-1948781653), GetTargetConnInfo()?.Type.GetCode());
        // Each AddIfNotZero returns the dictionary, which allows the chaining. A zero count adds
        // no key, so 10 tables with 0 manually mapped omit the manual-mapping entry. The join type
        // is always added last.
        TelemetryHelper.AddIfNotZero(
                TelemetryHelper.AddIfNotZero(
                    TelemetryHelper.AddIfNotZero(
                        TelemetryHelper.AddIfNotZero(
                            TelemetryHelper.AddIfNotZero(dict, ResourceStrings.GetString(-1948782734), GetTableCount()),
                            ResourceStrings.GetString(-1948782750), GetSelectedTableCount()),
                        ResourceStrings.GetString(-1948782829), tables.Count(a => a.GetTableCreation() == ReplicationEngine.Options.TableCreation.Recreate)),
                    ResourceStrings.GetString(-1948782788), tables.Count(a => a.GetTableCreation() == ReplicationEngine.Options.TableCreation.ExpectExisting)),
                ResourceStrings.GetString(-1948782804), tables.Count(a => a.IsManuallyMapped()))
            .Add(ResourceStrings.GetString(-1948782666), GetOptions().GetJoinType(GetProjectType()));
        return dict;
    }

    #endregion

    #region Telemetry

    public void SendCreateTelemetry(DateTime? commitDate, Func<TelemetryEvent, bool, Task>? onResult)
    {
        // Requires both a first source and a target, because they are dereferenced with no null
        // check.
        TelemetryEvent createEvent = new ProjCreateEvent(GetProjectType().ToEnumMember(),
            BaseEngine.CodeFromType(GetFirstDatabase()!.Engine.Type),
            GetFirstDatabase()!.Description,
            BaseEngine.CodeFromType(GetTargetDatabase()!.Engine.Type),
            GetTargetDatabase()!.Description);
        createEvent.OnResult = onResult;
        createEvent.Data.Add(ResourceStrings.GetString(-1948781676), GetProjectName());
        createEvent.Data.Add(ResourceStrings.GetString(-1948783548), TelemetryHelper.SanitizeToString(commitDate));
        // A copy of the shared telemetry context is tagged with this project's id and GUID. The
        // shared context itself is not changed.
        createEvent.Context = TelemetrySvc.Context with { ProjectId = GetProjectId(), ProjectUuid = GetProjectUuid() };
        TelemetrySvc.Send(createEvent);
    }

    public void SendOpenTelemetry()
    {
        // The context is set up before sending, so the open event and later events carry this
        // project's ids.
        TelemetrySvc.SetupContextProject(GetProjectId(), GetProjectUuid(), null, null);
        var projectType = GetProjectType().ToEnumMember();
        var sourceEngines = GetDatabases()?.Select(a => a.Info.Type.GetCode()).Join(';');
        var targetEngine = GetTargetDatabase()?.Info.Type.GetCode();
        TelemetrySvc.Send(new ProjOpenEvent(projectType, sourceEngines, targetEngine));
    }

    public string GetEngineSummary()
    {
        // Engines of all sources are joined with a resource separator, followed by a second
        // separator and the target engine, which may be empty.
        var sourcesDesc = string.Join(ResourceStrings.GetString(-1948807396), _sources.Select(a => a.Value.Engine));
        var summary = $"{sourcesDesc}{ResourceStrings.GetString(-1948781734)}{GetTargetDatabase()?.Engine}";
        return summary;
    }

    #endregion

    #region File/path helpers
    /// <summary>
    /// Returns null when neither a name nor a file path is set, which makes SaveModelAsync skip
    /// writing.
    /// </summary>
    public virtual string? ResolveName() => GetProjectName() ?? GetFilePath();
    
    public string? GetDescription() => _description;
    public void SetDescription(string? description) => _description = description;
    
    public string? GetFilePath() => _filePath;
    public void SetFilePath(string? path) => _filePath = path;

    public string? GetProjectName() => _projectName;
    public void SetProjectName(string? name) => _projectName = name;
    #endregion
}
