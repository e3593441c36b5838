/*
 * Keeps a replication project in memory: source databases keyed by alias, one separate target
 * (primary) database, project-wide options, and a per-table mapping config indexed both by
 * qualified name and by lowercased name. Tables come either from database metadata
 * (RegisterTables, AddMissingTables) or from a loaded ReplicationProject2 in ApplyModelAsync,
 * which rebuilds sources and target before the tables because each table looks up its database by
 * alias. Save turns the same state back into a ReplicationProject2, serializes it to UTF-8 JSON
 * and encrypts it. AutoSaveAsync and SaveToFileAsync write the database models as MetaModel JSON
 * instead, which RestoreModelAsync reads back onto the databases.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.Json;
using System.Text.Json.Serialization;
using System.Threading.Tasks;

using MetaAdapter;
using MetaAdapter.Base.Model;

using Meta;
using Meta.Interfaces;

using ReplicationEngine;
using ReplicationEngine.Options;

using Util;
using Util.Extensions;
using Util.Helpers;
using Util.Json;
using Util.Json.Converters;
using Util.Json.Resolvers;
using Util.Telemetry;
using Util.Telemetry.Events;

using static Util.Helper;


// ReSharper disable ArrangeObjectCreationWhenTypeNotEvident


public partial class ReplicationProject3(
) : DravaTecProject, IToReport
{
  /// <summary>
  /// Options for the MetaModel JSON that RestoreModelAsync reads and AutoSaveAsync and
  /// SaveToFileAsync write; the encrypted project file uses JsonHelper.OptionsDefault instead.
  /// Property names are matched case-sensitively, unknown members are skipped, default values are
  /// left out when writing, and Replace makes deserialized collections replace any initialized ones
  /// rather than being merged into them.
  /// </summary>
  public static readonly JsonSerializerOptions SerializerOptions = new()
  {
    WriteIndented                   = true,
    AllowTrailingCommas             = true,
    PropertyNamingPolicy            = null,
    PropertyNameCaseInsensitive     = false,
    PreferredObjectCreationHandling = JsonObjectCreationHandling.Replace,
    ReferenceHandler                = ReferenceHandler.IgnoreCycles,
    UnmappedMemberHandling          = JsonUnmappedMemberHandling.Skip,
    IgnoreReadOnlyProperties        = true,
    DefaultIgnoreCondition          = JsonIgnoreCondition.WhenWritingDefault,
    Converters                      = { new EnumMemberConverter() },
    TypeInfoResolver                = new ToJsonResolver()
  };


  #region Public-Scope Data

  /// <summary>
  /// Numeric project id; it is written as Uid, names the temp directory ("No-{id}") and goes into
  /// the telemetry context.
  /// </summary>
  private int projectId;
  
  public int GetProjectId() => projectId;

  public void SetProjectId(int id) => projectId = id;


  /// <summary>
  /// Set from the loaded file only while it is still Guid.Empty, so a UUID assigned earlier
  /// survives ApplyModelAsync.
  /// </summary>
  private Guid projectUuid;

  public Guid GetProjectUuid() => projectUuid;

  public void SetProjectUuid(Guid uuid)
  {
    projectUuid = uuid;
  }

  /// <summary>
  /// Takes the source the dictionary enumerates first, not the primary database; null when no
  /// source is registered.
  /// </summary>
  public ConnInfo? FirstConnectionInfo => GetFirstDatabase()?.Info;
  #endregion


  #region Databases

  /// <summary>
  /// Source databases only; the target lives in primaryDatabase. A missing alias is stored under
  /// the empty string, and the lookups map a null alias to "" to match.
  /// </summary>
  private readonly Dictionary<string, IDatabase> databases = [];

  public IDatabase? GetFirstDatabase()
  {
    return this.databases.Count <= 0 ? null : this.databases.First().Value;
  }

  public IDatabase[] GetDatabases()
  {
    return this.databases.Values.ToArray();
  }

  /// <summary>
  /// The target database; it is never in the source dictionary and is serialized as Target.
  /// </summary>
  private IDatabase? primaryDatabase;

  public IDatabase? GetPrimaryDatabase()
  {
    return this.primaryDatabase;
  }

  private void SetPrimaryDatabase(IDatabase? database)
  {
    this.primaryDatabase = database;
  }

  public ConnInfo[] GetConnectionInfos()
  {
    return this.GetDatabases().Select(static database => database.Info).ToArray();
  }

  public ConnInfo? GetPrimaryConnectionInfo()
  {
    return this.GetPrimaryDatabase()?.Info;
  }

  public void AssignPrimaryDatabase(IDatabase? database)
  {
    this.SetPrimaryDatabase(database);
  }

  public void AssignPrimaryDatabase(ConnInfo info)
  {
    // Builds a new database object from the connection info and replaces any previous target.
    this.AssignPrimaryDatabase(Creator.NewDatabase(info));
  }

  #endregion


  #region Project Settings

  /// <summary>
  /// Starts as a ReplicationEngine project; the Type property reads and writes through this object,
  /// so SetProjectSettings with another object also changes Type.
  /// </summary>
  private ReplicationOptionsViewModel projectSettings = new(ReplicationProjectType.Conversion);

  public ReplicationProjectType Type
  {
    get => this.GetProjectSettings().GetProjectType();
    set => this.GetProjectSettings().SetProjectType(value);
  }

  public ReplicationOptionsViewModel GetProjectSettings()
  {
    return this.projectSettings;
  }

  public void SetProjectSettings(ReplicationOptionsViewModel settings)
  {
    this.projectSettings = settings;
  }

  #endregion


  #region Project Events

  private ReplicationReport? auxiliaryState;

  public ReplicationReport? GetAuxiliaryState()
  {
    return this.auxiliaryState;
  }

  public void SetAuxiliaryState(ReplicationReport? report)
  {
    this.auxiliaryState = report;
  }

  #endregion


  #region Aliases

  public string[] GetSourceAliases()
  {
    // Aliases come back in dictionary order; BuildProjectData uses them to write Sources.
    return this.databases.Keys.Select(static alias => alias ?? string.Empty).ToArray();
  }

  public bool HasMultipleDatabases()
  {
    return this.GetDatabases().Length > 1;
  }

  public IDatabase? FindDatabase(string? alias)
  {
    // Returns null for an unknown alias, whereas GetDatabase throws KeyNotFoundException.
    return !this.databases.ContainsKey(alias ?? string.Empty) ? null : this.GetDatabase(alias);
  }

  public IDatabase GetDatabase(string? alias)
  {
    return this.databases[alias ?? string.Empty];
  }

  /// <summary>
  /// The sanitized alias is stamped into database.Name, so tables registered from this database
  /// carry the same alias as the dictionary key; Dictionary.Add throws ArgumentException if that
  /// alias is already taken.
  /// </summary>
  public void AddDatabase(string? alias, IDatabase database, bool registerTables)
  {
    alias = SanitizeAlias(alias);

    database.Name = database.Name.WithDatabaseAlias(alias);

    this.databases.Add(alias, database);

    // With registerTables true every table of the database is added as selected.
    if (registerTables) this.RegisterTables(database, true, alias);
  }

  public async Task AddSanitizedDatabaseAsync(string? alias, IDatabase database)
  {
    alias = SanitizeAlias(alias);

    database.Name = database.Name.WithDatabaseAlias(alias);

    this.databases.Add(alias, database);

    await FetchMetadataAsync(database);

    // Tables start selected unless FetchMetaOnlyForSelectedTables is set; for example, with that
    // flag true every table is registered unselected.
    this.RegisterTables(database, !this.GetProjectSettings().FetchMetaOnlyForSelectedTables, alias);
  }

  /// <summary>
  /// Unlike AddSanitizedDatabaseAsync, the alias is used as given and no tables are registered;
  /// only the metadata is fetched.
  /// </summary>
  public async Task AddDatabaseAsync(string? alias, IDatabase database)
  {
    database.Name = database.Name.WithDatabaseAlias(alias);

    this.databases.Add(alias ?? string.Empty, database);

    await FetchMetadataAsync(database).ConfigureAwait(false);
  }

  /// <summary>
  /// Stored under the empty alias, and database.Name is left unchanged.
  /// </summary>
  public void AddDefaultDatabase(IDatabase database)
  {
    this.databases.Add(string.Empty, database);
  }

  /// <summary>
  /// Example: "C:\data\Sales" naming an existing directory becomes "Sales"; characters from
  /// Path.GetInvalidFileNameChars (a platform-dependent set) then become '_'. A null, empty or
  /// whitespace result becomes "FILL_YOUR_ALIAS_" plus a shortened new GUID, so each such call
  /// yields a different alias.
  /// </summary>
  private static string SanitizeAlias(string? alias)
  {
    var result = alias ?? string.Empty;

    // Only a string containing a backslash that names a directory existing on disk is cut down to
    // its last segment; any other string is kept whole before character replacement.
    if (result.Contains('\\'))
    {
      var dInfo = new DirectoryInfo(result);

      if (dInfo.Exists)
      {
        result = dInfo.Name;
      }
    }

    foreach (char invalidChar in Path.GetInvalidFileNameChars())
    {
      result = result.Replace(invalidChar, '_');
    }

    if (result.IsNullOrWhiteSpace()) result = "FILL_YOUR_ALIAS_" + Guid.NewGuid().Shortened();

    return result;
  }

  /// <summary>
  /// Runs the blocking metadata calls on the thread pool: connects only when not yet connected,
  /// fetches schemas and then tables, and disconnects after the fetches even if the connection was
  /// open before.
  /// </summary>
  private static Task FetchMetadataAsync(IDatabase db)
  {
    return Task.Run(() =>
    {
      if (!db.Connected) db.Connect();

      db.FetchSchemas();
      // Views are fetched only when the connection info asks for them.
      db.FetchTables(db.Info.IncludeViews);

      db.Disconnect();
    });
  }

  /// <summary>
  /// Optionally registers the database under the alias and fetches its metadata, then removes
  /// the project's tables the database no longer has and adds the ones missing from the project.
  /// </summary>
  public async Task AddDatabaseAndLoadAsync(string? alias, IDatabase database, bool save)
  {
    // With save false the database is not registered or fetched; only the table synchronisation
    // below runs against it.
    if (save)
    {
      database.Name = database.Name.WithDatabaseAlias(alias);

      // The indexer overwrites any database already under this alias instead of throwing as Add
      // would.
      this.databases[alias!] = database;

      await FetchMetadataAsync(database);
    }

    // Stale tables are dropped first, then missing ones added, so the table set ends up matching
    // the database's current tables for this alias.
    this.RemoveStaleTables(alias, database);
    this.AddMissingTables(alias, database);
  }

  private void RemoveStaleTables(string? alias, IDatabase database)
  {
    // The query is lazy and RemoveTable mutates tablesByName during the loop; ConcurrentDictionary
    // allows that during enumeration, so no copy is taken.
    var staleNames = this.tablesByName.Values
                         .Where(t => t.Name.DatabaseAlias == alias && database.FindTable(t.Name) == null)
                         .Select(static t => t.Name);

    foreach (var tableName in staleNames)
    {
      this.RemoveTable(tableName);
    }
  }

  private void AddMissingTables(string? alias, IDatabase database)
  {
    // FindTable also tries the first database's default schema, so a name without a schema counts
    // as present when its schema-qualified form is.
    foreach (var tableName in database.TableNamesAliased.Where(n => this.FindTable(n) == null))
    {
      var newTable = new TableReplicationConfig(this.Type, tableName.WithDatabaseAlias(alias));
      // New tables are prepared for a metadata fetch with the current project settings before they
      // are added.
      newTable.PrepareForOperation(this.Type, ReplicationOperation.MetadataFetch, this.GetProjectSettings());

      this.AddTable(newTable, database.NameComparisonMode);
    }
  }

  /// <summary>
  /// Creates a config for every table of the database under the alias; when a name already exists,
  /// AddTable keeps the existing config.
  /// </summary>
  public void RegisterTables(IDatabase database, bool selected, string? alias)
  {
    foreach (var t in database.Tables)
    {
      var t_ = new TableReplicationConfig(this.Type, t.Name.WithDatabaseAlias(alias));
      t_.SetIsSelected(selected);

      this.AddTable(t_, database.NameComparisonMode);
    }
  }

  #endregion


  #region Aliases

  public void ClearDatabases()
  {
    this.databases.Clear();
  }

  /// <summary>
  /// A null or empty old alias is treated as "". The database and its tables are renamed, the
  /// database is moved to the new key, and then every table of that alias is mapped to the target
  /// again.
  /// </summary>
  public void RenameDatabaseAlias(string? oldAlias, string? newAlias, ConversionRequest settings)
  {
    oldAlias = oldAlias.HasContent() ? oldAlias : string.Empty;

    var db = GetDatabase(oldAlias);
    var tables = GetTablesByAlias(oldAlias);

    db.Name = db.Name.WithDatabaseAlias(newAlias);

    foreach (var t in tables)
    {
      t.Name = t.Name.WithDatabaseAlias(newAlias);
    }

    this.databases.Remove(oldAlias!);
    this.databases.Add(newAlias!, db);

    // Two separate parallel passes: every table is mapped to the target before any foreign-key
    // pass starts, and that second pass is given the whole renamed set.
    Parallel.ForEach(tables, t => t.MapToTarget(this.Type, this.GetProjectSettings(), db, this.GetPrimaryDatabase()!, settings));
    Parallel.ForEach(tables, t => t.ApplyForeignKeyTypes(tables));
  }

  /// <summary>
  /// The tables of the alias are removed before the database itself; GetTablesByAlias maps a null
  /// alias to "".
  /// </summary>
  public void RemoveDatabase(string? alias)
  {
    this.RemoveTablesOfDatabase(alias);
    this.databases.Remove(alias ?? string.Empty);
  }

  #endregion


  #region Table Mappings

  /// <summary>
  /// Main table index; counts, enumeration and serialization all use it. Concurrent because
  /// ApplyModelAsync adds tables from parallel workers.
  /// </summary>
  protected ConcurrentDictionary<QualifiedName, TableReplicationConfig> tablesByName = new();

  /// <summary>
  /// Includes lower case table names as keys.
  /// </summary>
  protected ConcurrentDictionary<QualifiedName, TableReplicationConfig> tablesByLowercaseName = new();


  /// <summary>
  /// Both indexes are always cleared together so they stay in step.
  /// </summary>
  protected void ClearTables()
  {
    this.tablesByName.Clear();
    this.tablesByLowercaseName.Clear();
  }

  public int GetTableCount()
  {
    return this.tablesByName.Count;
  }

  public ICollection<TableReplicationConfig> GetTables()
  {
    return this.tablesByName.Values;
  }

  public IEnumerable<TableReplicationConfig> GetUnselectedTables()
  {
    return this.tablesByName.Values.Where(static t => !t.GetIsSelected());
  }

  /// <summary>
  /// Lazy: each enumeration reads the current selection state again.
  /// </summary>
  public IEnumerable<TableReplicationConfig> SelectedTables => this.tablesByName.Values.Where(static t => t.GetIsSelected());

  public int CountSelectedTables()
  {
    return this.SelectedTables.Count();
  }


  public IEnumerable<QualifiedName> GetSelectedTableNames()
  {
    return this.SelectedTables.Select(static t => t.Name);
  }

  /// <summary>
  /// Tries the exact name first; if that fails and the name has no parent, tries again with the
  /// first database's default schema, so "Orders" finds "dbo.Orders" when that schema is "dbo".
  /// This fallback needs at least one source database to be registered.
  /// </summary>
  public TableReplicationConfig? FindTable(QualifiedName? name)
  {
    if (name == null) return null;

    TableReplicationConfig? q;

    if (this.tablesByName.TryGetValue(name, out q)) return q;

    if (!name.HasParent()) this.tablesByName.TryGetValue(name.WithParent(this.GetFirstDatabase()!.DefaultSchema), out q);

    return q;
  }

  /// <summary>
  /// A null or empty schema returns an empty array rather than matching tables that have no parent.
  /// </summary>
  public TableReplicationConfig[] GetTablesBySchema(string schema)
  {
    return !schema.IsNullOrEmpty()
      ? this.tablesByName.Where(entry => entry.Key.Parent == schema).Select(static entry => entry.Value).ToArray()
      : [];
  }

  /// <summary>
  /// Linear scan; when several tables share a target name, the first one enumerated wins.
  /// </summary>
  public TableReplicationConfig? FindTableByTargetName(QualifiedName targetName)
  {
    return this.tablesByName.Values.FirstOrDefault(t => t.TargetName == targetName);
  }

  /// <summary>
  /// Adds the table to the project. If a table with the same name (or, for case-insensitive
  /// comparison, the same lowercase name) already exists, that table is kept and re-keyed
  /// under the new table's name.
  /// </summary>
  public void AddTable(TableReplicationConfig table, IdentifierComparisonMode comparisonMode)
  {
    // Example: with "dbo.orders" present and "dbo.Orders" added under case-insensitive comparison,
    // the lowercase index finds the existing config. That config is kept, renamed to "dbo.Orders"
    // and re-keyed in both indexes, and the new config is discarded. Under case-sensitive
    // comparison only an exact name match counts as a conflict.
    var lowerName = table.Name.Lowercased();
    
    if (this.tablesByName.TryGetValue(table.Name, out var t) || ((comparisonMode == IdentifierComparisonMode.AlwaysInsensitive) && this.tablesByLowercaseName.TryGetValue(lowerName, out t)))
    {
      DebugLog("AddTable()", $"Name conflict detected for table {table.Name}.", null);
      
      // Old keys are removed while t still has its old name, because RemoveTable derives the
      // lowercase key from the name passed in.
      this.RemoveTable(t.Name);
      t.Name = table.Name;
      
      // TryAdd never overwrites, so if parallel callers add the same name at the same moment, the
      // first insert wins.
      this.tablesByName.TryAdd(t.Name, t);
      this.tablesByLowercaseName.TryAdd(lowerName, t);
    }
    else
    {
      this.tablesByName.TryAdd(table.Name, table);
      this.tablesByLowercaseName.TryAdd(lowerName, table);
    }
  }

  /// <summary>
  /// Tables added through this overload always use the ReplicationEngine type, whatever the project
  /// Type is.
  /// </summary>
  public void RegisterTables(IEnumerable<QualifiedName> Tables, bool selected, IdentifierComparisonMode comparisonMode)
  {
    foreach (QualifiedName tableName in Tables)
    {
      var newTable = new TableReplicationConfig(ReplicationProjectType.Conversion, tableName);
      newTable.SetIsSelected(selected);
      this.AddTable(newTable, comparisonMode);
    }
  }

  /// <summary>
  /// Names missing from either index are ignored.
  /// </summary>
  public void RemoveTable(QualifiedName name)
  {
    var lowerName = name.Lowercased();

    this.tablesByName.Remove(name, out _);
    this.tablesByLowercaseName.Remove(lowerName, out _);
  }

  /// <summary>
  /// A null or empty alias selects tables whose DatabaseAlias is the empty string.
  /// </summary>
  public TableReplicationConfig[] GetTablesByAlias(string? alias)
  {
    var aliasKey = alias.HasContent() ? alias : string.Empty;

    // A table's null alias is the empty one too.
    return this.tablesByName.Values.Where(t => (t.Name.DatabaseAlias.HasContent() ? t.Name.DatabaseAlias : string.Empty) == aliasKey).ToArray();
  }

  public void RemoveTablesOfDatabase(string? alias)
  {
    var tables = this.GetTablesByAlias(alias);

    foreach (TableReplicationConfig table in tables)
    {
      this.RemoveTable(table.Name);
    }
  }
  #endregion


  /// <summary>
  /// The whole file is written as one encrypted byte array, replacing any existing file, and the
  /// path then becomes the fallback name that ResolveName uses when Name is null.
  /// </summary>
  public void Save(string filePath, string? app, string? version, byte[] key)
  {
    var encrypted = this.EncryptModel(app, version, key);

    File.WriteAllBytes(filePath, encrypted);
    this.SetFallbackName(filePath);
  }

  /// <summary>
  /// The ReplicationProject2 built from the current state is serialized with
  /// JsonHelper.OptionsDefault and passed through ToBytes with DataVersion.V1 before encryption.
  /// </summary>
  protected byte[] SerializeModelBytes(string? app, string? version)
  {
    return ToBytes(JsonSerializer.SerializeToUtf8Bytes(this.BuildProjectData(app, version), JsonHelper.OptionsDefault),
                   DataVersion.V1);
  }

  protected byte[] EncryptModel(string? app, string? version, byte[] key)
  {
    return Util.Crypto.Encryptor.Encrypt(this.SerializeModelBytes(app, version), key);
  }

  /// <summary>
  /// Order matters: the type is set first so the new settings object can be built with it, sources
  /// and target are built before the tables because each table resolves its database by alias, and
  /// the cached models are restored last onto the newly created database objects.
  /// </summary>
  protected async Task ApplyModelAsync(ReplicationProject2 projectData)
  {
    this.SetProjectId(projectData.Uid);
  
    if (this.GetProjectUuid() == Guid.Empty)
    {
      // A file without a UUID gets a new random one.
      this.SetProjectUuid(projectData.Id != Guid.Empty ? projectData.Id : Guid.NewGuid());
    }

    // An Undefined type in the file is loaded as ReplicationEngine.
    this.GetProjectSettings().SetProjectType(projectData.Type == default(ReplicationProjectType) ? ReplicationProjectType.Conversion : projectData.Type);

    this.Description = projectData.Description;

    // Type is read from the old settings object before it is replaced, so the type set above
    // carries over into the new options.
    this.SetProjectSettings(new ReplicationOptionsViewModel(this.Type));
    ReplicationOptionsViewModel.ApplyOptionData(this.GetProjectSettings(), projectData.Options);

    // Only the sources are cleared; the target is replaced further down.
    this.ClearDatabases();

    foreach (AliasedConnInfo dbInfo in projectData.Sources)
    {
      // An empty source alias is rejected unless the file's App matches the resource string.
      if (projectData.App != StringResources.GetString(-1029260514) && dbInfo.Alias.IsNullOrWhiteSpace())
      {
        throw new ArgumentException("Source alias is empty, replication mapping file is likely outdated. " +
                                    "Edit the file in JSON format and add the source alias to tables " +
                                    "in question.");
      }

      dbInfo.FillDbConnInfos();

      var db_ = Creator.NewDatabase((ConnInfo)dbInfo);
      db_.Name = db_.Name.WithDatabaseAlias(dbInfo.Alias);

      // Duplicate aliases in the file make Dictionary.Add throw ArgumentException.
      this.databases.Add(dbInfo.Alias, db_);
    }

    projectData.Target.FillDbConnInfos();

    this.SetPrimaryDatabase(Creator.NewDatabase(projectData.Target));

    // Tables are cleared only after the databases are rebuilt, since each loaded table needs its
    // database's comparison mode.
    this.ClearTables();

    // Entries without a name are skipped; a table whose alias is not among the loaded sources
    // makes GetDatabase throw.
    projectData.Tables.ForEachParallel(tableData =>
    {
      if (tableData.Name == null) return;

      var newTable = new TableReplicationConfig(projectData.Type, tableData.Name);
      
      newTable.LoadFromDefinition(tableData);

      var db_ = this.GetDatabase(newTable.Name.DatabaseAlias!);

      this.AddTable(newTable, db_.NameComparisonMode);
    });

    // Passes this project, so cached models are applied to the databases created above.
    await this.RestoreModelAsync(this);
  }

  /// <summary>
  /// Mirrors ApplyModelAsync: identity, type, options, sources with their aliases, target
  /// connection info and every table config, selected or not.
  /// </summary>
  private ReplicationProject2 BuildProjectData(string? app, string? version)
  {
    var tables = this.GetTables().Select(ToDefinition).ToArray();

    return new ReplicationProject2
           {
             Uid         = this.GetProjectId(),
             Id          = this.GetProjectUuid(),
             App         = app,
             Version     = version,
             Type        = this.Type,
             Name        = this.ResolveName(),
             Description = this.Description,
             Options     = this.GetProjectSettings().Model.BuildData(),
             Sources     = this.GetSourceAliases().Select(this.CreateAliasedConnInfo).ToArray(),
             Target      = this.GetPrimaryConnectionInfo(),
             Tables      = tables
           };
  }

  /// <summary>
  /// Called only with aliases taken from GetSourceAliases, so the lookup always finds the key.
  /// </summary>
  private AliasedConnInfo CreateAliasedConnInfo(string alias)
  {
    return new AliasedConnInfo(this.GetDatabase(alias).Info, alias);
  }

  /// <summary>
  /// Copies every per-table setting into the TableReplicationDefinition record, including columns, indexes and
  /// constraints; the cut-off column and values go into a nested CutOffSettings record.
  /// </summary>
  private static TableReplicationDefinition ToDefinition(TableReplicationConfig table)
  {
    return new TableReplicationDefinition
           {
             Name                         = table.Name,
             SourceTableData              = table.GetTableOptions(),
             TargetName                   = table.TargetName,
             IsSelected                   = table.GetIsSelected(),
             UsingCustomComparisonKey     = table.UsingCustomComparisonKey,
             SourceComparisonKey          = table.GetComparisonKey(),
             IsManuallyMapped             = table.ManuallyMapped,
             TableCreation                = table.TableCreation,
             LoadMode                     = table.LoadMode,
             TableIndexing                = table.GetTableIndexing(),
             Copying                      = table.DataCopying,
             CreateIndexes                = table.CreateIndexes,
             CreateForeignKeys            = table.CreateForeignKeys,
             UseComputeExpressions        = table.GetUseComputeExpressions(),
             CustomTableOptions           = table.CustomTableOptions,
             DataValidation               = table.GetDataValidation(),
             ComparisonStats              = table.GetSourceStats(),
             VersioningColumnName         = table.VersioningColumnName,
             PartitioningSourceOnly       = table.GetPartitioningSourceOnly(),
             PartitioningWhereExpressions = table.GetPartitioningWhereExpressions(),
             SourceWhereClause            = table.SourceWhereClause,
             TargetWhereClause            = table.TargetWhereClause,
             SliceCount                   = table.GetSliceCount(),
             SliceColumn                  = table.SliceColumn,
             IngestionCodeUseCustom       = table.GetUseCustomIngestionCode(),
             IngestionCodeCustom          = table.IngestionCodeCustom,
             Columns                      = table.GetColumns().Select(ToColumnModel).ToArray(),
             Indexes                      = table.GetIndexes(),
             Constraints                  = table.GetConstraints(),
             CutOff                       = new CutOffSettings
                                            {
                                              ColumnName         = table.CutOffColumnName,
                                              WarmValue          = table.CutOffWarmValue,
                                              HotValue           = table.CutOffHotValue,
                                              StorageTemperature = table.GetStorageTemperature()
                                            }
           };
  }

  /// <summary>
  /// Copies the target-side settings of one column; a user-defined column is flagged so it can be
  /// told apart from source columns.
  /// </summary>
  private static TargetColumnSettings ToColumnModel(CustomizedColumn column)
  {
    return new TargetColumnSettings
           {
             Name                    = column.Name,
             IsSelected              = column.Selected,
             IsUserDefined           = column.IsUserDefinedColumn(),
             TargetName              = column.TargetName,
             TargetDatatypeName      = column.TargetDataTypeName,
             TargetArrayDataTypeName = column.TargetArrayDataTypeName,
             TargetPrecision         = column.TargetPrecision,
             TargetScale             = column.TargetScale,
             TargetNotNull           = column.TargetNotNull,
             TargetDefault           = column.TargetDefault,
             TargetIncrementing      = column.TargetIncrementing,
             TargetComment           = column.GetComment(),
             TargetCollation         = column.GetCollation(),
             TargetCaseSpecific      = column.GetCaseSpecific(),
             TargetCharacterSet      = column.GetCharacterSet(),
             TargetUserTypeName      = column.GetUserTypeName(),
             TargetComputeExpression = column.GetComputeExpression()
           };
  }


  public bool IsAutoSaveEnabled()
  {
    return this.autoSaveEnabled;
  }

  public void SetAutoSaveEnabled(bool enabled)
  {
    this.autoSaveEnabled = enabled;
  }


  #region Default Settings Management

  /// <summary>
  /// Auto-save starts enabled; AutoSaveAsync checks this before writing.
  /// </summary>
  private bool autoSaveEnabled = true;


  /// <summary>
  /// Applies the cached database models to the databases of <paramref name="source"/>.
  /// </summary>
  public async Task RestoreModelAsync(ReplicationProject3 source)
  {
    // Any failure is logged and swallowed, so an unreadable cached model leaves the databases as
    // they are instead of failing the load.
    try
    {
      var sourceJson = await this.ReadModelJsonAsync();

      // A missing or empty cached model means there is nothing to restore.
      if (!sourceJson.HasContent()) return;

      var model = sourceJson!.FromJson<MetaModel>(SerializerOptions);

      if (model == null)
      {
        DebugLog("Source model is null.", null, null);
        return;
      }

      foreach (DatabaseModel srcDbModel in model.Sources)
      {
        // Source models are matched to databases by alias; with no match, null is passed to
        // FromModel.
        var srcDb = (Database?)source.GetDatabases().FirstOrDefault(db => db.Name.DatabaseAlias == srcDbModel.Name.DatabaseAlias);

        // The factory creates a column for the database's engine named by the resource string, for
        // FromModel to use when it needs a new column.
        srcDbModel.FromModel(srcDb, () => Creator.NewColumn(srcDb!.Engine, StringResources.GetString(-1029273801)));
      }

      // The target model is applied to the primary database, which must be set and be a Database.
      model.Target.FromModel((Database)source.GetPrimaryDatabase()!,
                             () => Creator.NewColumn(source.GetPrimaryDatabase()!.Engine, StringResources.GetString(-1029273801)));
    }
    catch (Exception e)
    {
      DebugLog(e, null, StringResources.GetString(-1029179297));
    }
  }
    
  public Task AutoSaveAsync()
  {
    // Without auto-save or without a resolvable name, nothing is written and
    // ResultTuple.CanceledTask is returned.
    if (!this.IsAutoSaveEnabled() || this.ResolveName().IsNullOrWhiteSpace())
    {
      return ResultTuple.CanceledTask;
    }
    
    var modelJson = BuildMetaModel(this)
                        .ToJson(SerializerOptions);
    
    return this.WriteModelJsonAsync(modelJson);
  }

  public async Task<ResultTuple> SaveToFileAsync(string filePath)
  {
    // A blank path returns a failure result and writes nothing.
    if (filePath.IsNullOrWhiteSpace()) return ResultTuple.Failure("File path must be provided.", StringResources.GetString(-1029178895));

    var modelJson = BuildMetaModel(this)
                    .ToJson(SerializerOptions);

    await FileHelper.SaveAsync(filePath, modelJson);

    return ResultTuple.Success;
  }

  /// <summary>
  /// Each source and the target are cast to Database and then converted to DatabaseModel, so every
  /// registered database must be a Database or the cast throws InvalidCastException.
  /// </summary>
  private static MetaModel BuildMetaModel(ReplicationProject3 project)
  {
    var mappingData = new MetaModel
                      {
                        Sources = [..from sourceDb in project.GetDatabases() select (DatabaseModel)(Database)sourceDb],
                        Target = (DatabaseModel)(Database)project.GetPrimaryDatabase()!
                      };

    return mappingData;
  }

  #endregion



  #region Path Helper Methods

  /// <summary>
  /// The connection label from the settings is used as the base directory, or the app temp
  /// directory when it is null; for project id 7 the result is "&lt;base&gt;/No-7".
  /// </summary>
  public string GetProjectTempDirectory()
  {
    var tempDir = GetProjectSettings().GetConnectionLabel();

    tempDir ??= FileHelper.AppDirTemp;

    return Path.Combine(tempDir, $"No-{this.GetProjectId()}");
  }

  public string GetProjectTempFile()
  {
    // Path of the flag file inside the project temp directory; it is only built here and not
    // created.
    return Path.Combine(this.GetProjectTempDirectory(), "⭑ Clear All Data.flag");
  }

  #endregion


  #region Description

  string? _description;

  public string? Description { get => _description; set => _description = value; }


  /// <summary>
  /// Set by Save to the written file path; ResolveName falls back to it when Name is null.
  /// </summary>
  string? _filePath;

  public string? GetFallbackName() => _filePath;

  public void SetFallbackName(string? fileName) => _filePath = fileName;

  #endregion


  #region Name Methods

  private string? name;

  public string? Name { get => name; set => name = value; }

  /// <summary>
  /// AutoSaveAsync skips writing when this resolves to null or whitespace.
  /// </summary>
  public virtual string? ResolveName() => this.Name ?? this.GetFallbackName();
  #endregion


  
  
  /// <summary>
  /// Builds the usage-statistics summary: name, type, source engine codes joined by ';' and the
  /// target code. Example: 10 tables, 3 selected, 1 set to Recreate and none truncated or manually
  /// mapped gives TablesTotal=10, TablesSelected=3 and TablesRecreationCount=1; the zero counts are
  /// left out.
  /// </summary>
  Dictionary<string, string?> IToReport.ToReportDictionary()
  {
    // The selection is taken once so the three counts below see the same set.
    var selectedTables = this.SelectedTables.ToArray();

    var telemetry = new Dictionary<string, string?>
                    {
                      { "Name",     this.Name },
                      { "Type",     this.Type.ToEnumMember() },
                      { "Sources",  this.GetConnectionInfos()?.Select(static info => info.Type.GetCode()).Join(';') },
                      { "Target",   this.GetPrimaryConnectionInfo()?.Type.GetCode() }
                    };

    telemetry.AddIfNotZero("TablesTotal", this.GetTableCount())
             .AddIfNotZero("TablesSelected", this.CountSelectedTables())
             .AddIfNotZero("TablesRecreationCount", selectedTables.Count(t => t.TableCreation == TableCreation.Recreate))
             .AddIfNotZero("TablesTruncationCount", selectedTables.Count(t => t.TableCreation == TableCreation.ExpectExisting))
             .AddIfNotZero("TablesAnalysisCount", selectedTables.Count(static t => t.ManuallyMapped))
             .Add(StringResources.GetString(-1029304425), this.GetProjectSettings().GetChangedOptionNames(this.Type));

    return telemetry;
  }
  

  /// <summary>
  /// Needs both a first source and a target database. The event carries their engine codes and
  /// descriptions, the project name and the sanitized creation time, plus a copy of the shared
  /// telemetry context with this project's ids.
  /// </summary>
  public void ReportProjectCreated(DateTime? createdAt, Func<TelemetryEvent, bool, Task> onResult)
  {
    var projDescEvent = new ProjCreateEvent(this.Type.ToEnumMember(),
                                            BaseEngine.CodeFromType(this.GetFirstDatabase()!.Engine.Type),
                                            this.GetFirstDatabase()!.Description,
                                            BaseEngine.CodeFromType(this.GetPrimaryDatabase()!.Engine.Type),
                                            this.GetPrimaryDatabase()!.Description)
                        {
                          OnResult = onResult
                        };

    projDescEvent.Data.Add(nameof(this.Name), this.Name);
    projDescEvent.Data.Add(StringResources.GetString(-1029304649), createdAt.SanitizeToString());
    
    projDescEvent.Context = TelemetrySvc.Context with
                            {
                              ProjectId = this.GetProjectId(), ProjectUuid = this.GetProjectUuid()
                            };

    TelemetrySvc.Send(projDescEvent);
  }

  public void ReportProjectOpened()
  {
    // The project ids go into the shared telemetry context before the open event is sent.
    TelemetrySvc.SetupContextProject(this.GetProjectId(),
                                     this.GetProjectUuid());

    TelemetrySvc.Send(new ProjOpenEvent(this.Type.ToEnumMember(),
                                        this.GetDatabases()?.Select(static db => db.Info.Type.GetCode()).Join(';'), 
                                        this.GetPrimaryDatabase()?.Info.Type.GetCode()));
  }
  
  /// <summary>
  /// Example: sources with engines A and B and target C give "A:``B→C", using each engine's string
  /// form in dictionary order; with no target the part after the arrow is empty.
  /// </summary>
  public string BuildEngineSummary()
  {
    var srcList = string.Join(":``",
                              this.databases.Select(static entry => entry.Value.Engine));

    return $"{srcList}→{this.GetPrimaryDatabase()?.Engine}";
  }
}
