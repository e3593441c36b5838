/*
 * Opens a migration project from disk by trying formats in turn. ReadProjectContent checks a
 * four-byte signature for the two encrypted legacy formats; on a match it decrypts with Blowfish,
 * unzips, parses the XML and hands it to the legacy readers. Otherwise the text is read through
 * ProjectFile.FromFile and handled as XML when it starts with '<', or as JSON. Every XML reader walks
 * the root's children in document order, so elements that set versions, types and connections must
 * come before the elements that depend on them. Most connection errors are swallowed so a project
 * can load partially, while version and format mismatches return null or throw. SaveProjectFile
 * writes through SaveEncrypted, and model JSON is kept compressed in a per-project folder beside
 * the application.
 */
using System.Xml;
using System.Threading.Tasks;
using System.IO;
using System.Linq;
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text.Json;
using System.Text;
using JetBrains.Annotations;
using Meta;
using Meta.FileStorage;
using ReplicationEngine;
using ReplicationEngine.Options;
using Util.Helpers;
using Meta.Interfaces;
using MetaAdapter;
using Org.BouncyCastle.Crypto.Engines;
using Org.BouncyCastle.Crypto.Parameters;
using Util;
using Util.Extensions;
using Util.Json.Converters;
using static MetaAdapter.Creator;
using Console = System.Console;
using Convert = System.Convert;
using Exception = System.Exception;
using static ResourceStrings;
using File = System.IO.File;
using static Meta.Model.TableColumn;
using Helper = Util.Helper;

/// <summary>
///   Contains all data specific to a databases to database or csv to database project.
/// </summary>
public sealed class ReplicationProject3 : ReplicationProject
{
    /// <summary>
    /// Plain flags with no other logic; they are read and written only through the Get/Set pairs
    /// below.
    /// </summary>
    private bool syncEnabled;
    private bool autoRefresh;

    public ReplicationProject3() { }

    /// <summary>
    /// Computed once when the type is initialised. Every project's model folder is created beneath
    /// this directory by GetModelPath.
    /// </summary>
    private static readonly string ModelDirectory = Path.Combine(FileHelper.AppDir, ResourceStrings.GetString(-1948804970));

    public bool GetSyncEnabled() => syncEnabled;
    public void SetSyncEnabled(bool value) => syncEnabled = value;

    public bool GetAutoRefresh() => autoRefresh;
    public void SetAutoRefresh(bool value) => autoRefresh = value;

    /// <summary>
    /// The project is identified by its file path, so two projects opened from the same path
    /// resolve to the same name.
    /// </summary>
    public override string ResolveName() => GetFilePath();

    public void AddConnection(ConnInfo info)
    {
        // The command timeout is copied from the options' GetRetentionDays value, so options must
        // already be set before a connection is added or this call fails on the options lookup.
        var database = NewDatabase(info);
        database.ParentServer.Connection.CommandTimeoutSeconds = GetOptions().GetRetentionDays();
        // AddDatabaseAsync clears existing sources first, so each call leaves the project with
        // this one source.
        AddDatabaseAsync(database).RunSync();
    }

    public Task AddDatabaseAsync(IDatabase database)
    {
        // Clearing before registering keeps the project to a single source database; the empty
        // string is passed as the database name.
        ClearDatabases();
        return RegisterDatabaseAsync(string.Empty, database);
    }

    public void AddTargetConnection(ConnInfo info)
    {
        // Built the same way as a source connection, with the same timeout taken from the options,
        // but handed to SetDatabase as the target.
        var database = NewDatabase(info);
        database.ParentServer.Connection.CommandTimeoutSeconds = GetOptions().GetRetentionDays();
        SetDatabase(database);
    }

    public void AddSourceAndTarget(IDatabase source, IDatabase target)
    {
        // The source goes through AddDatabaseAsync, so any earlier sources are dropped before the
        // target is set.
        AddDatabaseAsync(source).RunSync();
        SetDatabase(target);
    }

    public void ReplaceSourceAndTarget(IDatabase source, IDatabase target)
    {
        // Unlike AddSourceAndTarget, this uses AddUnnamedDatabase and makes no ClearDatabases call
        // of its own.
        AddUnnamedDatabase(source);
        SetDatabase(target);
    }

    protected async Task ApplyProjectDtoAsync(ReplicationProject2 dto)
    {
        // Base loading runs first; the options are then replaced and refilled from the DTO, so any
        // options LoadProjectAsync set are overwritten.
        await LoadProjectAsync(dto);
        // A fresh HiddenOptionsPage is built for the project type that LoadProjectAsync produced,
        // and LoadOptionData then copies the DTO's option values into it.
        SetOptions(new HiddenOptionsPage(GetProjectType()));
        ReplicationSettings.LoadOptionData(GetOptions(), dto.Options);
        // Storage compression is forced off on the first source and the target. An empty database
        // list or a missing target makes these lines throw.
        GetDatabases()[0].Info.StorageConnInfo.StorageCompression = StorageCompressionType.None;
        GetTargetDatabase().Info.StorageConnInfo.StorageCompression = StorageCompressionType.None;
    }

    public static async Task<ReplicationProject3> OpenProjectAsync(string filePath, bool forceLoad, IProjectOverride projectOverride)
    {
        // A missing file is reported up front with the path placed between two resource strings,
        // before any format detection runs.
        if (!File.Exists(filePath))
        {
            throw new FileNotFoundException(ResourceStrings.GetString(-1948804349) + filePath + ResourceStrings.GetString(-1948804312));
        }

        try
        {
            // Encrypted legacy files are tried first. A null result means either that the
            // signature did not match or that the legacy reader rejected the version, and both
            // cases fall through to the text path below.
            var project = ReadEncryptedProject(filePath);
            if (project is not null)
            {
                return project;
            }

            // This default project carries project id 0 and Guid.Empty as its UUID. It is what the
            // method returns when an XML file names a format that no branch replaces.
            project = new ReplicationProject3();
            project.SetFilePath(filePath);
            project.SetProjectId(0);
            project.SetProjectUuid(Guid.Empty);
            // The file is read a second time here, as text, through ProjectFile.FromFile with the
            // project password.
            var content = await ProjectFile.FromFile(filePath, ProjectPassword);
            // Empty or whitespace-only content is rejected with an exception, which the outer
            // catch logs and rethrows.
            if (content.IsNullOrWhiteSpace())
            {
                throw new Exception(ResourceStrings.GetString(-1948804901));
            }

            // A leading '<' selects the XML path; any other content is parsed as JSON.
            if (content.StartsWithSimple('<'))
            {
                await ApplyXmlContentAsync(content);
            }
            else
            {
                // The serializer options read leniently: property names match without case and
                // trailing commas are allowed.
                var dto = JsonSerializer.Deserialize<ReplicationProject2>(content, CreateJsonOptions())!;
                await project.ApplyProjectDtoAsync(dto);

                // A DTO with Guid.Empty as its id triggers an immediate re-save to the same path,
                // and that save writes the encrypted format through SaveProjectFile.
                if (dto.Id == Guid.Empty)
                {
                    project.SaveProjectFile(filePath);
                }

                // Only a ProjectOverrideSettings instance gets Apply called. Other IProjectOverride
                // implementations are ignored on the JSON path.
                if (projectOverride is ProjectOverrideSettings overrideSettings)
                {
                    overrideSettings.Apply(project);
                }
            }

            return project;

            // A local function that assigns the enclosing project variable. Whatever project it
            // leaves there is the value returned after the await.
            async Task ApplyXmlContentAsync(string xml)
            {
                var document = new XmlDocument();
                document.LoadXml(xml);
                string? version = null;
                // The children of the root's second top-level node are the project elements. The
                // first child is skipped, and each of the two must exist or a null dereference
                // follows.
                var nodes = document.FirstChild!.NextSibling!.ChildNodes;

                foreach (XmlNode node in nodes)
                {
                    var nodeName = node.Name;
                    // The version element must come before the format element, because the format
                    // branches compare against the version seen so far and it starts out null.
                    if (nodeName == ResourceStrings.GetString(-1948804486))
                    {
                        version = node.InnerText;
                        if (version != ResourceStrings.GetString(-1948804110)
                            && version != ResourceStrings.GetString(-1948804196)
                            && version != ResourceStrings.GetString(-1948804211))
                        {
                            // A version outside the three accepted values clears the captured
                            // project.
                            project = null;
                            return;
                        }
                    }
                    else if (nodeName == ResourceStrings.GetString(-1948804500))
                    {
                        var format = node.InnerText;
                        if (format == ResourceStrings.GetString(-1948804163))
                        {
                            // The two legacy formats are dispatched without any version check,
                            // unlike the two formats below.
                            project = ReadLegacyFileProject(nodes, filePath);
                        }
                        else if (format == ResourceStrings.GetString(-1948804171))
                        {
                            project = ReadLegacyDatabaseProject(nodes, filePath);
                        }
                        else if (format == ResourceStrings.GetString(-1948804179) && version == ResourceStrings.GetString(-1948804211))
                        {
                            // This reader is passed null in place of projectOverride, so no
                            // overrides reach its connections or options.
                            project = ReadDatabaseProjectXml(nodes, filePath, null);
                            return;
                        }
                        else if (format == ResourceStrings.GetString(-1948804187) && version == ResourceStrings.GetString(-1948804196))
                        {
                            project = ReadProjectXml(nodes, filePath, projectOverride);
                        }
                        else if (format != ResourceStrings.GetString(-1948804179))
                        {
                            throw new ArgumentException(ResourceStrings.GetString(-1948804259));
                        }
                    }
                    else if (nodeName == ResourceStrings.GetString(-1948804550))
                    {
                        // Text that cannot be parsed falls back to SchemaAndOrTransfer. The type
                        // is stored on the current options, which the options element below
                        // replaces.
                        project.GetOptions().SetProjectType(node.InnerText.ToEnum(ReplicationProjectType.Conversion));
                        // A CsvToDb project is refused, leaving project null, unless the caller
                        // forces the load.
                        if (project.GetProjectType() == ReplicationProjectType.CsvToDb && !forceLoad)
                        {
                            project = null;
                            return;
                        }
                    }
                    else if (nodeName == ResourceStrings.GetString(-1948804578))
                    {
                        project.SetDescription(node.InnerText);
                    }
                    else if (nodeName == ResourceStrings.GetString(-1948804563))
                    {
                        // The options are rebuilt for the project type already read, so the type
                        // element has to come before this one to take effect.
                        project.SetOptions(new HiddenOptionsPage(project.GetProjectType()));
                        project.GetOptions().Options.ReadXml(node, projectOverride);
                        // When the override marks the schema mapping as overridden, its mapping
                        // becomes the object suffix. Otherwise the suffix that was read has one
                        // resource token removed and another replaced.
                        project.GetOptions().SetObjectSuffix((projectOverride?.SchemaMappingOverridden ?? false)
                            ? projectOverride!.SchemaMapping
                            : project.GetOptions().GetObjectSuffix()
                                .Replace(ResourceStrings.GetString(-1948804232), string.Empty)
                                .Replace(ResourceStrings.GetString(-1948804245), ResourceStrings.GetString(-1948804375)));
                    }
                    else if (nodeName == ResourceStrings.GetString(-1948804573))
                    {
                        // A source connection that fails to read or add is skipped without notice,
                        // and the project continues to load without it.
                        try
                        {
                            project.AddConnection(ConnInfo.ReadOldXml(node, projectOverride, false));
                        }
                        catch
                        {
                            // ignore
                        }
                    }
                    else if (nodeName == ResourceStrings.GetString(-1948804600))
                    {
                        // Existing sources are dropped, then each connection child is registered
                        // under the name of the most recent preceding name child. A connection
                        // with no name before it is registered with a null name.
                        project.ClearDatabases();
                        string? databaseName = null;
                        foreach (XmlNode child in node.ChildNodes)
                        {
                            var childName = child.Name;
                            if (childName == ResourceStrings.GetString(-1948804322))
                            {
                                databaseName = child.InnerText;
                            }
                            else if (childName == ResourceStrings.GetString(-1948804334))
                            {
                                var info = ConnInfo.ReadOldXml(child, projectOverride, false);
                                var database = NewDatabase(info);
                                // A registration failure skips only that one database; the other
                                // connection children are still processed.
                                try
                                {
                                    await project.RegisterDatabaseAsync(databaseName, database);
                                }
                                catch
                                {
                                    // ignore
                                }
                            }
                        }
                    }
                    else if (nodeName == ResourceStrings.GetString(-1948804148))
                    {
                        // Read with destination set. This call has no try block, so a failure here
                        // reaches the outer catch and aborts the whole open.
                        var info = ConnInfo.ReadOldXml(node, projectOverride, true);
                        project.AddTargetConnection(info);
                    }
                    else if (nodeName == ResourceStrings.GetString(-1948804099))
                    {
                        // Each table has its own try, so a table that fails to parse or add is
                        // skipped and the later tables in this element are still read.
                        foreach (XmlNode child in node.ChildNodes)
                        {
                            try
                            {
                                var table = ReplicationTable.ParseTableFromXml(project.GetProjectType(), child);
                                // AddTable uses the first source database's name comparison mode,
                                // so at least one source must be registered before the tables
                                // element.
                                project.AddTable(table, project.GetFirstDatabase().NameComparisonMode);
                            }
                            catch
                            {
                                // ignore
                            }
                        }
                    }
                }
            }
        }
        catch (Exception ex)
        {
            // The exception is logged with a resource message, and a bare rethrow keeps the
            // original stack trace for the caller.
            Helper.DebugLog(ex, null, ResourceStrings.GetString(-1948804893));
            throw;
        }
    }

    /// <summary>
    /// A new array is created on every access, so no caller shares or mutates a common buffer.
    /// </summary>
    private static byte[] ProjectPassword => "PROJECT_PASSWORD_PLACEHOLDER"u8.ToArray();

    /// <summary>
    /// Always saves in the encrypted form, using the version value -1948804110 and the format value
    /// -1948804179.
    /// </summary>
    public void SaveProjectFile(string filePath) =>
        SaveEncrypted(filePath, ResourceStrings.GetString(-1948804110), ResourceStrings.GetString(-1948804179), ProjectPassword);

    /// <summary>
    ///   Reads from and XML file, the designated encrypted converter project file.
    /// </summary>
    /// <param name="filePath">
    ///   The converter project file name.
    /// </param>
    /// <returns>
    ///   The loaded converter project object or null.
    /// </returns>
    private static ReplicationProject3? ReadEncryptedProject(string filePath)
    {
        // Returns null rather than throwing, so OpenProjectAsync can move on to its next format.
        if (!File.Exists(filePath))
        {
            return null;
        }

        var (signature, document) = ReadProjectContent(filePath);

        // A null signature means the file is not in either encrypted format.
        if (signature == null)
        {
            return null;
        }

        // Same layout as the XML path: the project elements are the children of the root's second
        // top-level node.
        var nodes = document!.FirstChild!.NextSibling!.ChildNodes;

        // Signature -1948804982 selects the file-based reader. The only other signature
        // ReadProjectContent returns, -1948804959, selects the database reader.
        var project = signature == ResourceStrings.GetString(-1948804982)
            ? ReadLegacyFileProject(nodes, filePath)
            : ReadLegacyDatabaseProject(nodes, filePath);

        if (project == null)
        {
            return null;
        }

        // Set again here even though both legacy readers already set the same path.
        project.SetFilePath(filePath);

        return project;
    }

    protected static (string? Signature, XmlDocument? Document) ReadProjectContent(string filePath)
    {
        var bytes = File.ReadAllBytes(filePath);
        // Files shorter than the four-byte signature throw at this point, so they never reach the
        // text-based readers in OpenProjectAsync.
        if (bytes.Length < 4)
        {
            throw new Exception(ResourceStrings.GetString(-1948804931));
        }

        // For example, a file whose first four bytes match neither resource signature returns
        // (null, null) without any decryption.
        var signature = Encoding.ASCII.GetString(bytes[..4]);

        if (signature == ResourceStrings.GetString(-1948804982) || signature == ResourceStrings.GetString(-1948804959))
        {
            // Everything after the four-byte signature is decrypted, the named item is taken from
            // the resulting archive, and its bytes are decoded as UTF-8 XML.
            var decrypted = DecryptBlowfish(bytes[4..]);
            var archiveItem = Compressor.UnzipArchiveItem(decrypted, ResourceStrings.GetString(-1948805036));
            var xml = Encoding.UTF8.GetString(archiveItem);
            XmlDocument document = [];
            document.LoadXml(xml);
            return (signature, document);
        }

        return (null, null);
    }

    /// <summary>
    ///   Decrypts the given data with Blowfish.
    /// </summary>
    /// <param name="data">The encrypted data.</param>
    /// <returns>
    ///   Decrypted data.
    /// </returns>
    public static byte[] DecryptBlowfish(byte[] data)
    {
        // The key is the ASCII bytes of a resource string, and the engine is initialised with
        // false, which selects decryption.
        var key = Encoding.ASCII.GetBytes(ResourceStrings.GetString(-1948805041));
        var output = new byte[data.Length];
        var engine = new BlowfishEngine();
        // The whole key array is used, from offset 0 through its full length.
        engine.Init(false, new KeyParameter(key, 0, key.Length));

        // Each pass decrypts one cipher block into the same offset of the output, and ProcessBlock
        // returns the block size to advance by. The input length must be a whole number of blocks,
        // or the engine throws on the final short block.
        var offset = 0;
        while (offset < data.Length)
        {
            var processed = engine.ProcessBlock(data, offset, output, offset);
            offset += processed;
        }

        return output;
    }

    /// <summary>
    ///   Reads from an XML Root node and interprets formatted connection information for a
    ///   Databases To Database or CSV To database project.
    /// </summary>
    /// <param name="nodes">XML root node.</param>
    /// <param name="filePath">The project file path.</param>
    /// <returns>
    ///   The legacy converter project object.
    /// </returns>
    private static ReplicationProject3? ReadLegacyFileProject(XmlNodeList nodes, string filePath)
    {
        // File-based legacy projects are always typed CsvToDb through their options.
        ReplicationProject3 newProject = new();
        newProject.SetFilePath(filePath);
        newProject.SetOptions(new ReplicationSettings(ReplicationProjectType.CsvToDb));
        var project = newProject;

        // The source and target types are captured as their elements appear. A connection element
        // that comes before its type passes null, which ReadLegacyConnection rejects, and the
        // catch then skips that connection.
        string sourceType = null!, targetType = null!;
        // Table names are only collected during the loop and turned into tables afterwards,
        // because a name without a parent needs the source connection's username.
        var tableNames = new List<QualifiedName>();
        foreach (XmlNode node in nodes)
        {
            var nodeName = node.Name;
            if (nodeName == ResourceStrings.GetString(-1948805006))
            {
                // A version other than the expected one returns null, and OpenProjectAsync then
                // tries the text formats.
                if (node.InnerText != ResourceStrings.GetString(-1948804650))
                {
                    return null;
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948805024))
            {
                sourceType = node.InnerText;
            }
            else if (nodeName == ResourceStrings.GetString(-1948805106))
            {
                targetType = node.InnerText;
            }
            else if (nodeName == ResourceStrings.GetString(-1948805062))
            {
                try
                {
                    project.AddConnection(ReadLegacyConnection(node, sourceType));
                }
                catch
                {
                    // ignore
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948805073))
            {
                try
                {
                    project.AddTargetConnection(ReadLegacyConnection(node, targetType));
                }
                catch
                {
                    // ignore
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948805086))
            {
                // Only children with the table element name are used. Each takes its name from its
                // first child bearing that same element name, and First throws when none exists.
                foreach (var tableNode in node.ChildNodes.OfType<XmlNode>()
                             .Where(static n => n.Name == ResourceStrings.GetString(-1948804431)))
                {
                    var nameNode = tableNode.ChildNodes.OfType<XmlNode>()
                        .First(static n => n.Name == ResourceStrings.GetString(-1948804431));
                    // Parsed with SQL Server naming rules, so a name may or may not carry a parent
                    // part.
                    var tableName = QualifiedName.SqlServerParse(nameNode.InnerText);
                    tableNames.Add(tableName);
                }
            }
        }

        foreach (var value in tableNames)
        {
            QualifiedName name;
            if (value.Parent != null)
            {
                name = value;
            }
            else
            {
                // WithParent copies the name before Parent is set, so the parsed entry in
                // tableNames is left unchanged. The parent becomes the upper-cased source
                // username. For example, table Orders with username app becomes APP.Orders; with
                // no username the parent stays null.
                name = value?.WithParent(project.ConnectionInfo.Username?.ToUpperInvariant());
            }

            var qualifiedTableName = name;
            var table = new ReplicationTable(ReplicationProjectType.CsvToDb, qualifiedTableName);
            // SetIsSelected is set to true for every table read from a file-based project.
            table.SetIsSelected(true);

            project.AddTable(table, project.GetFirstDatabase().NameComparisonMode);
        }

        return project;
    }

    /// <summary>
    ///   Reads from an XML Root node and interprets formatted connection information for a
    ///   Databases To Database project.
    /// </summary>
    /// <param name="nodes">XML root node.</param>
    /// <param name="filePath">The project file path.</param>
    /// <returns>
    ///   The legacy converter project object.
    /// </returns>
    private static ReplicationProject3? ReadLegacyDatabaseProject(XmlNodeList nodes, string filePath)
    {
        ReplicationProject3 project = new();
        project.SetFilePath(filePath);
        // Database legacy projects are also built with CsvToDb options, the same as the file-based
        // reader.
        project.SetOptions(new ReplicationSettings(ReplicationProjectType.CsvToDb));
        foreach (XmlNode node in nodes)
        {
            var nodeName = node.Name;
            if (nodeName == ResourceStrings.GetString(-1948805006))
            {
                if (node.InnerText != ResourceStrings.GetString(-1948804650))
                {
                    return null;
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948805062))
            {
                try
                {
                    // The connection type comes from an attribute on the node itself. A missing
                    // attribute ends in an exception that the catch swallows, so that connection
                    // is skipped.
                    project.AddConnection(ReadLegacyConnection(node, node.Attributes?[ResourceStrings.GetString(-1948804364)].Value!));
                }
                catch
                {
                    // ignore
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948805073))
            {
                try
                {
                    project.AddTargetConnection(ReadLegacyConnection(node, node.Attributes?[ResourceStrings.GetString(-1948804364)].Value!));
                }
                catch
                {
                    // ignore
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948804664))
            {
                foreach (var tableNode in node.ChildNodes.OfType<XmlNode>()
                             .Where(static n => n.Name == ResourceStrings.GetString(-1948804431)))
                {
                    // The table's parent and name are read from two attributes of its first child
                    // bearing the column element name.
                    var columnNode = tableNode.ChildNodes.OfType<XmlNode>()
                        .First(static n => n.Name == ResourceStrings.GetString(-1948804443));
                    var tableName = new QualifiedName(columnNode.Attributes?[ResourceStrings.GetString(-1948804611)].Value!,
                        columnNode.Attributes?[ResourceStrings.GetString(-1948804622)].Value!);
                    var newTable = new ReplicationTable(ReplicationProjectType.CsvToDb, tableName);
                    newTable.SetIsSelected(tableNode.BoolAttribute(ResourceStrings.GetString(-1948804635)));

                    var table = newTable;

                    // Detailed settings are read only when this flag attribute is true; otherwise
                    // the table keeps its constructor defaults.
                    if (tableNode.BoolAttribute(ResourceStrings.GetString(-1948804705)))
                    {
                        var settingsNode = tableNode.ChildNodes.OfType<XmlNode>().First(id => id.Name == ResourceStrings.GetString(-1948804519));
                        table.SetIsManuallyMapped(true);
                        table.SourceWhereClause = settingsNode.Attributes?[ResourceStrings.GetString(-1948804728)].InnerText;
                        table.SetTargetName(QualifiedName.SqlServerParse(settingsNode.Attributes?[ResourceStrings.GetString(-1948804677)].Value!));
                        var mode = settingsNode.Attributes?[ResourceStrings.GetString(-1948804699)].Value!;
                        var createNew = settingsNode.BoolAttribute(ResourceStrings.GetString(-1948804777));
                        // The two flags are stored inverted, so a true attribute turns the
                        // corresponding setting off.
                        table.SetCreateIndexes(!settingsNode.BoolAttribute(ResourceStrings.GetString(-1948804746)));
                        table.SetCreateForeignKeys(!settingsNode.BoolAttribute(ResourceStrings.GetString(-1948804767)));
                        // A true createNew flag maps to CreateNew, and anything else maps to
                        // CreateOrUseExisting.
                        table.SetTableCreation(createNew ? TableCreation.Recreate : TableCreation.ExpectExisting);
                        // Only two mode values are accepted. A third known mode throws its own
                        // message, and any other value throws SwitchExpressionException, which
                        // stops the whole load.
                        if (mode != ResourceStrings.GetString(-1948804856) && mode != ResourceStrings.GetString(-1948804826))
                        {
                            if (mode == ResourceStrings.GetString(-1948804812))
                            {
                                throw new Exception(ResourceStrings.GetString(-1948803372));
                            }

                            throw new SwitchExpressionException(mode);
                        }

                        // Mappings are the children with the mapping element name under the
                        // settings node's first child.
                        foreach (var mappingNode in from XmlNode add in settingsNode.FirstChild!.ChildNodes
                                                    where add.Name == ResourceStrings.GetString(-1948804539)
                                                    select add)
                        {
                            // Column types are resolved against the target engine, so the target
                            // connection element must come before the tables element.
                            var column = ReadColumnMapping(mappingNode, project.GetTargetDatabase().Engine);
                            table.AddColumnMapping(column);
                        }
                    }

                    // This overwrites the SetIsSelected value set from the same attribute above, using a
                    // string equality check.
                    table.SetIsSelected(tableNode.Attributes?[ResourceStrings.GetString(-1948804635)].Value == ResourceStrings.GetString(-1948803350));

                    project.AddTable(table, project.GetFirstDatabase().NameComparisonMode);
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948804519))
            {
                // Stored options are loaded only when this flag attribute is true; otherwise the
                // CsvToDb defaults from the constructor remain.
                if (node.BoolAttribute(ResourceStrings.GetString(-1948803427)))
                {
                    project.GetOptions().LoadFromXml(node);
                }
            }
        }

        return project;
    }

    private static ColumnDefinition ReadColumnMapping(XmlNode node, IEngine engine)
    {
        ColumnDefinition column = new(node.Attributes?[ResourceStrings.GetString(-1948804622)].Value!);
        // Nullability holds only when the attribute text equals the resource string -1948803350
        // exactly.
        column.SetIsNullable(node.Attributes?[ResourceStrings.GetString(-1948804635)].Value == ResourceStrings.GetString(-1948803350));

        // A non-empty value in this attribute is rejected with an exception instead of being
        // mapped.
        if (!string.IsNullOrEmpty(node.Attributes?[ResourceStrings.GetString(-1948803438)].Value))
        {
            throw new Exception(ResourceStrings.GetString(-1948803453));
        }

        column.SetDataType(node.Attributes?[ResourceStrings.GetString(-1948804677)].Value!);
        column.SetNotNull(node.Attributes?[ResourceStrings.GetString(-1948803511)].Value == ResourceStrings.GetString(-1948803350));
        column.DefaultValue = node.Attributes?[ResourceStrings.GetString(-1948803466)].Value;
        column.SetIncrementing(node.Attributes?[ResourceStrings.GetString(-1948803485)].Value == ResourceStrings.GetString(-1948803350));

        // Two resource tokens are stripped from the type attribute before StrToColumnType converts
        // it. The matching definition for the engine's database type then supplies the stored type
        // name.
        var columnType = StrToColumnType(node.Attributes?[ResourceStrings.GetString(-1948803575)].Value!
            .Replace(ResourceStrings.GetString(-1948803529), string.Empty)
            .Replace(ResourceStrings.GetString(-1948803537), string.Empty));
        column.SetTypeName(ColumnDataTypeDef.FindDefinition(columnType, DatabaseTypes.Get(engine.Type)).Name);
        // Convert.ToInt32 turns a missing attribute value into 0 and throws FormatException on
        // text that is not numeric; the same holds for scale.
        column.SetPrecision(Convert.ToInt32(node.Attributes?[ResourceStrings.GetString(-1948803545)].Value));
        column.SetScale(Convert.ToInt32(node.Attributes?[ResourceStrings.GetString(-1948803119)].Value));
        column.SetColumnKind(CustomizedColumnType.Mapped);

        return column;
    }

    /// <summary>
    ///   Reads legacy XmlProject connection information from xml.
    /// </summary>
    /// <param name="node">
    ///   The XML node to read from.
    /// </param>
    /// <param name="connectionType">inputType</param>
    /// <returns>
    ///   Connection information.
    /// </returns>
    /// <exception cref="SwitchExpressionException">
    ///   Invalid source or destination file type.
    /// </exception>
    private static ConnInfo ReadLegacyConnection(XmlNode node, string? connectionType)
    {
        // Each branch starts from a default ConnInfo and copies it with a with expression that
        // sets the engine type and the fields that engine uses.
        ConnInfo info = new();
        // Every GetChildText call below throws when its child element is missing, so a node
        // without a field its type needs fails the whole connection read.
        if (connectionType == ResourceStrings.GetString(-1948803076))
        {
            info = info with
            {
                Type = EngineType.Access,
                Database = GetChildText(node, ResourceStrings.GetString(-1948803956)),
                Password = GetChildText(node, ResourceStrings.GetString(-1948803965)),
                AccessSysDatabase = GetChildText(node, ResourceStrings.GetString(-1948803918)),
                AccessSysUsername = GetChildText(node, ResourceStrings.GetString(-1948804001)),
                AccessSysPassword = GetChildText(node, ResourceStrings.GetString(-1948804024))
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803138) || connectionType == ResourceStrings.GetString(-1948803173))
        {
            info = info with
            {
                Type = EngineType.CSV,
                Database = GetChildText(node, ResourceStrings.GetString(-1948803979)),
                FirstRowColumns = GetChildText(node, ResourceStrings.GetString(-1948803990)) == ResourceStrings.GetString(-1948804068)
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803164))
        {
            info = info with
            {
                Type = EngineType.DBF,
                Database = GetChildText(node, ResourceStrings.GetString(-1948803979))
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803255))
        {
            info = info with
            {
                Type = EngineType.Excel,
                Database = GetChildText(node, ResourceStrings.GetString(-1948803979)),
                FirstRowColumns = GetChildText(node, ResourceStrings.GetString(-1948803990)) == ResourceStrings.GetString(-1948804068),
                ExcelVersion = HasChild(node, ResourceStrings.GetString(-1948805006))
                    ? GetChildInt(node, ResourceStrings.GetString(-1948805006)) == 2007
                        ? ExcelVersion.Xlsx
                        : ExcelVersion.Xls
                    : ExcelVersion.Xlsx
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803215) || connectionType == ResourceStrings.GetString(-1948803232))
        {
            info = info with
            {
                Type = EngineType.Firebird,
                Server = GetChildText(node, ResourceStrings.GetString(-1948804076)),
                Database = GetChildText(node, ResourceStrings.GetString(-1948804087)),
                Username = GetChildText(node, ResourceStrings.GetString(-1948804040)),
                Password = GetChildText(node, ResourceStrings.GetString(-1948803965)),
                Port = GetChildInt(node, ResourceStrings.GetString(-1948804049)),
                ClientLibrary = GetChildText(node, ResourceStrings.GetString(-1948804062)),
                Charset = GetChildText(node, ResourceStrings.GetString(-1948803632))
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803319))
        {
            info = info with
            {
                Type = EngineType.Interbase,
                Server = GetChildText(node, ResourceStrings.GetString(-1948804076)),
                Database = GetChildText(node, ResourceStrings.GetString(-1948804087)),
                Username = GetChildText(node, ResourceStrings.GetString(-1948804040)),
                Password = GetChildText(node, ResourceStrings.GetString(-1948803965)),
                Port = GetChildInt(node, ResourceStrings.GetString(-1948804049)),
                ClientLibrary = GetChildText(node, ResourceStrings.GetString(-1948804062)),
                Charset = GetChildText(node, ResourceStrings.GetString(-1948803632))
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803203))
        {
            info = info with
            {
                Type = EngineType.MySQL,
                Server = GetChildText(node, ResourceStrings.GetString(-1948804076)),
                Database = GetChildText(node, ResourceStrings.GetString(-1948804087)),
                Username = GetChildText(node, ResourceStrings.GetString(-1948804040)),
                Password = GetChildText(node, ResourceStrings.GetString(-1948803965)),
                Port = GetChildInt(node, ResourceStrings.GetString(-1948804049))
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803151))
        {
            info = info with
            {
                Type = EngineType.ODBC,
                OdbcDsn = GetChildText(node, ResourceStrings.GetString(-1948803642)),
                Username = GetChildText(node, ResourceStrings.GetString(-1948803592)),
                Password = GetChildText(node, ResourceStrings.GetString(-1948803608))
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803087))
        {
            info = info with
            {
                Type = EngineType.Oracle,
                Server = GetChildText(node, ResourceStrings.GetString(-1948803692)),
                OracleSid = GetChildText(node, ResourceStrings.GetString(-1948804076)),
                Username = GetChildText(node, ResourceStrings.GetString(-1948804040)),
                Password = GetChildText(node, ResourceStrings.GetString(-1948803965)),
                Port = GetChildInt(node, ResourceStrings.GetString(-1948803707)),
                OracleConnectType = GetChildText(node, ResourceStrings.GetString(-1948803660)) == ResourceStrings.GetString(-1948803350)
                    ? OracleConnectionType.Basic
                    : OracleConnectionType.TNS,
                OracleSidMode = GetChildText(node, ResourceStrings.GetString(-1948803671)) == ResourceStrings.GetString(-1948803350)
                    ? OracleServiceSidMode.Sid
                    : OracleServiceSidMode.ServiceName
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803287))
        {
            info = info with
            {
                Type = EngineType.Paradox,
                Database = GetChildText(node, ResourceStrings.GetString(-1948803979))
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803873))
        {
            info = info with
            {
                Type = EngineType.Postgres,
                Server = GetChildText(node, ResourceStrings.GetString(-1948804076)),
                Database = GetChildText(node, ResourceStrings.GetString(-1948804087)),
                Username = GetChildText(node, ResourceStrings.GetString(-1948804040)),
                Password = GetChildText(node, ResourceStrings.GetString(-1948803965)),
                Port = GetChildInt(node, ResourceStrings.GetString(-1948804049))
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803271))
        {
            var authentication = GetChildText(node, ResourceStrings.GetString(-1948803755));
            // Either of two resource values selects Standard authentication, and any other text,
            // including an empty string, selects Windows.
            info = info with
            {
                Type = EngineType.SqlAzure,
                Server = GetChildText(node, ResourceStrings.GetString(-1948804076)),
                Database = GetChildText(node, ResourceStrings.GetString(-1948804087)),
                Username = GetChildText(node, ResourceStrings.GetString(-1948804040)),
                Password = GetChildText(node, ResourceStrings.GetString(-1948803965)),
                SqlServerAuthenticationType = (authentication == ResourceStrings.GetString(-1948803350) || authentication == ResourceStrings.GetString(-1948804068)) ? SqlServerAuthenticationType.SqlServer : SqlServerAuthenticationType.Windows,
                Port = GetChildInt(node, ResourceStrings.GetString(-1948804049))
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803847))
        {
            info = info with
            {
                Type = EngineType.SQLCE,
                Database = GetChildText(node, ResourceStrings.GetString(-1948804087)),
                Password = GetChildText(node, ResourceStrings.GetString(-1948803965))
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803896))
        {
            var authentication = GetChildText(node, ResourceStrings.GetString(-1948803755));
            info = info with
            {
                Type = EngineType.SQLServer,
                Server = GetChildText(node, ResourceStrings.GetString(-1948804076)),
                Database = GetChildText(node, ResourceStrings.GetString(-1948804087)),
                Username = GetChildText(node, ResourceStrings.GetString(-1948804040)),
                Password = GetChildText(node, ResourceStrings.GetString(-1948803965)),
                SqlServerAuthenticationType = (authentication == ResourceStrings.GetString(-1948803350) || authentication == ResourceStrings.GetString(-1948804068)) ? SqlServerAuthenticationType.SqlServer : SqlServerAuthenticationType.Windows,
                Port = GetChildInt(node, ResourceStrings.GetString(-1948804049))
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803098))
        {
            info = info with
            {
                Type = EngineType.SQLite,
                Database = GetChildText(node, ResourceStrings.GetString(-1948803956))
            };
        }
        else if (connectionType == ResourceStrings.GetString(-1948803942))
        {
            // This connection type is recognised but throws NotImplementedException. Callers that
            // wrap the read in a catch skip that connection.
            throw new NotImplementedException(ResourceStrings.GetString(-1948803718));
        }
        else
        {
            // An unknown type, including null, throws SwitchExpressionException carrying the type
            // value.
            throw new SwitchExpressionException(connectionType);
        }

        return info;
    }

    /// <summary>
    ///   Reads from an XML Node and interprets formatted connection information for an XML Project
    ///   for Databases To Database or CSV To database project.
    /// </summary>
    /// <param name="nodes">
    ///   XML node to read from.
    /// </param>
    /// <param name="filePath">The project file path.</param>
    /// <param name="projectOverride">Overrides applied to the loaded project.</param>
    /// <returns>
    ///   The XML project object.
    /// </returns>
    public static ReplicationProject3? ReadProjectXml(XmlNodeList nodes, string filePath, IProjectOverride? projectOverride)
    {
        ReplicationProject3 newProject = new();
        newProject.SetFilePath(filePath);
        // Projects read here are always typed DbToDb.
        newProject.SetOptions(new ReplicationSettings(ReplicationProjectType.Conversion));
        var project = newProject;

        foreach (XmlNode node in nodes)
        {
            var nodeName = node.Name;
            if (nodeName == ResourceStrings.GetString(-1948804486))
            {
                // The version and format are checked again here, so the method returns null when
                // called on nodes that do not match, even though OpenProjectAsync calls it only
                // after both checks pass.
                if (node.InnerText != ResourceStrings.GetString(-1948804196))
                {
                    return null;
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948804500))
            {
                if (node.InnerText != ResourceStrings.GetString(-1948804187))
                {
                    return null;
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948804578))
            {
                project.SetDescription(node.InnerText);
            }
            else if (nodeName == ResourceStrings.GetString(-1948804099))
            {
                // Tables read earlier are cleared first, so only the last tables element in the
                // document takes effect.
                project.ClearTables();
                foreach (XmlNode child in node.ChildNodes)
                {
                    var table = ReplicationTable.ParseTableFromXmlNode(child);
                    project.AddTable(table, project.GetFirstDatabase().NameComparisonMode);
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948804573))
            {
                try
                {
                    project.AddConnection(ConnInfo.ReadOldXml(node, projectOverride, false));
                }
                catch
                {
                    // ignore
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948804148))
            {
                try
                {
                    project.AddTargetConnection(ConnInfo.ReadOldXml(node, projectOverride, true));
                }
                catch
                {
                    // ignore
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948804563))
            {
                // The override is passed to option reading, but unlike the options branch in
                // OpenProjectAsync its schema mapping is never used for the object suffix; the
                // suffix always gets the same token cleanup.
                project.GetOptions().Options.ReadXml(node, projectOverride);
                project.GetOptions().SetObjectSuffix(project.GetOptions().GetObjectSuffix()
                    .Replace(ResourceStrings.GetString(-1948804232), string.Empty)
                    .Replace(ResourceStrings.GetString(-1948804245), ResourceStrings.GetString(-1948804375)));
            }
        }

        return project;
    }

    /// <summary>
    ///   Reads from an XML Node and interprets formatted connection information for an XML Project
    ///   for Databases To Database project.
    /// </summary>
    /// <param name="nodes">
    ///   XML node to read from.
    /// </param>
    /// <param name="filePath">The project file path.</param>
    /// <param name="projectOverride">Overrides applied to the connections.</param>
    /// <returns>
    ///   The XML project object.
    /// </returns>
    private static ReplicationProject3 ReadDatabaseProjectXml(XmlNodeList nodes, string filePath, IProjectOverride? projectOverride)
    {
        ReplicationProject3 newProject = new();
        newProject.SetFilePath(filePath);
        newProject.SetOptions(new ReplicationSettings(ReplicationProjectType.Conversion));
        var project = newProject;

        foreach (XmlNode node in nodes)
        {
            var nodeName = node.Name;
            // A node with this name replaces the file path passed in with its own text.
            if (nodeName == ResourceStrings.GetString(-1948804622))
            {
                project.SetFilePath(node.InnerText);
            }
            else if (nodeName == ResourceStrings.GetString(-1948804578))
            {
                project.SetDescription(node.InnerText);
            }
            else if (nodeName == ResourceStrings.GetString(-1948803828))
            {
                // Legacy transformations are appended. A later tables element clears them, because
                // that branch calls ClearTables first.
                foreach (XmlNode child in node.ChildNodes)
                {
                    var table = ReadLegacyTable(child);
                    project.AddTable(table, project.GetFirstDatabase().NameComparisonMode);
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948804099))
            {
                project.ClearTables();
                foreach (XmlNode child in node.ChildNodes)
                {
                    var table = ReplicationTable.ParseTableFromXmlNode(child);
                    project.AddTable(table, project.GetFirstDatabase().NameComparisonMode);
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948803777))
            {
                // A value other than the expected one throws, with the found text placed between
                // two resource strings.
                if (node.InnerText != ResourceStrings.GetString(-1948806463))
                {
                    throw new Exception(ResourceStrings.GetString(-1948806414) + node.InnerText + ResourceStrings.GetString(-1948806498));
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948803799))
            {
                try
                {
                    project.AddConnection(ConnInfo.ReadOldXml(node, projectOverride, false));
                }
                catch
                {
                    // ignore
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948806443))
            {
                try
                {
                    project.AddTargetConnection(ConnInfo.ReadOldXml(node, projectOverride, true));
                }
                catch
                {
                    // ignore
                }
            }
            else if (nodeName == ResourceStrings.GetString(-1948804563))
            {
                // Options are always read with a null override, whatever the caller passed to this
                // method.
                project.GetOptions().Options.ReadXml(node, null);
            }
        }

        return project;
    }

    /// <summary>
    ///   Reads a legacy schema transformation from XML.
    /// </summary>
    /// <param name="node">
    ///   XML node.
    /// </param>
    /// <returns>
    ///   The table read from the transformation.
    /// </returns>
    /// <exception cref="Exception">
    ///   Invalid XML.
    /// </exception>
    private static ReplicationTable ReadLegacyTable(XmlNode node)
    {
        // XmlNode.Attributes is null for nodes that are not elements, so such a child aborts the
        // read.
        if (node.Attributes == null)
        {
            throw new Exception(ResourceStrings.GetString(-1948806477));
        }

        // The table is constructed with a fixed resource name, and SetIsManuallyMapped is set to true before any
        // child is read so that a later child can change it.
        ReplicationTable newTable = new(ReplicationProjectType.Conversion, new QualifiedName(ResourceStrings.GetString(-1948806584), false));
        newTable.SetIsManuallyMapped(true);
        var table = newTable;

        foreach (XmlNode child in node.ChildNodes)
        {
            var childName = child.Name;
            if (childName == ResourceStrings.GetString(-1948806535))
            {
                // Convert.ToBoolean accepts True or False in any letter case and throws
                // FormatException on other text.
                table.SetIsSelected(Convert.ToBoolean(child.InnerText));
            }
            else if (childName == ResourceStrings.GetString(-1948806545))
            {
                table.SetSourceName(ParseQualifiedName(child.InnerText));
            }
            else if (childName == ResourceStrings.GetString(-1948806626))
            {
                table.SetTargetName(ParseQualifiedName(child.InnerText));
            }
            else if (childName == ResourceStrings.GetString(-1948806605))
            {
                table.SetIsManuallyMapped(Convert.ToBoolean(child.InnerText));
            }
            else if (childName == ResourceStrings.GetString(-1948806197))
            {
                table.SetUsingCustomComparisonKey(Convert.ToBoolean(child.InnerText));
            }
            else if (childName == ResourceStrings.GetString(-1948806643))
            {
                table.SourceWhereClause = child.InnerText;
            }
            else if (childName == ResourceStrings.GetString(-1948806596))
            {
                table.TargetWhereClause = child.InnerText;
            }
            else if (childName == ResourceStrings.GetString(-1948806177))
            {
                foreach (var columnNode in child.ChildNodes.OfType<XmlNode>())
                {
                    table.AddColumnMapping(ReadLegacyColumn(columnNode));
                }
            }
            else if (childName == ResourceStrings.GetString(-1948806156))
            {
                // Every key child contributes its inner text, in document order.
                table.SetSourceComparisonKey((from XmlNode keyNode in child.ChildNodes
                           select keyNode.InnerText).ToArray());
            }
        }

        // When IsUsingCustomComparisonKey returns false, the settings' Keys are filled from GetSourceComparisonKey after all children have
        // been read.
        if (!table.IsUsingCustomComparisonKey())
        {
            table.GetTableSettings().Keys = table.GetSourceComparisonKey();
        }

        return table;
    }

    private static QualifiedName ParseQualifiedName(string text)
    {
        // The last two split parts become the parent and the name; for parts A, B and C the result
        // is built from B and C. Text without the separator yields one part, so index ^2 is out of
        // range and throws.
        var parts = text.Split([ResourceStrings.GetString(-1948803537)], StringSplitOptions.None);
        return new(parts[^2], parts[^1]);
    }

    private static ColumnDefinition ReadLegacyColumn(XmlNode node)
    {
        // Starts from the same fixed resource name that ReadLegacyTable uses, and the name child,
        // when present, replaces it.
        ColumnDefinition column = new(ResourceStrings.GetString(-1948806584));
        foreach (XmlNode child in node.ChildNodes)
        {
            var childName = child.Name;
            if (childName == ResourceStrings.GetString(-1948806535))
            {
                column.SetIsNullable(Convert.ToBoolean(child.InnerText));
            }
            else if (childName == ResourceStrings.GetString(-1948806545))
            {
                // Only the final name part survives SQL Server parsing, so any parent qualifier is
                // dropped; the data type is parsed the same way.
                column.SetColumnName(QualifiedName.SqlServerParse(child.InnerText).Name);
            }
            else if (childName == ResourceStrings.GetString(-1948806626))
            {
                column.SetDataType(QualifiedName.SqlServerParse(child.InnerText).Name);
            }
        }

        return column;
    }

    private static bool HasChild(XmlNode node, string childName)
    {
        // Only direct children are searched, and the match is by exact element name.
        return node.ChildNodes.OfType<XmlNode>().Any(child => child.Name == childName);
    }

    private static string GetChildText(XmlNode node, string childName)
    {
        // Returns the first matching direct child's text and throws InvalidOperationException when
        // no child matches.
        return node.ChildNodes.OfType<XmlNode>().First(child => child.Name == childName).InnerText;
    }

    private static int GetChildInt(XmlNode node, string childName)
    {
        // Convert.ToInt32 throws FormatException on empty or non-numeric text, and a missing child
        // throws before conversion.
        return Convert.ToInt32(GetChildText(node, childName));
    }

    /// <summary>
    ///   Adds legacy schema transformation mappings to the operation.
    /// </summary>
    /// <param name="names">
    ///   List of qualified source identifiers.
    /// </param>
    /// <param name="include">
    ///   Flag applied to each added table.
    /// </param>
    /// <param name="comparisonMode">
    ///   The comparison to use when checking for conflicts in
    ///   destination identifiers.
    /// </param>
    public void AddQualifiedNames(QualifiedName[] names, bool include, IdentifierComparisonMode comparisonMode)
    {
        foreach (var name in names)
        {
            // Every table takes the project's current type, so the options must already be set
            // before this is called.
            var table = new ReplicationTable(GetProjectType(), name);
            table.SetIsSelected(include);
            AddTable(table, comparisonMode);
        }
    }

    /// <summary>
    /// The model file sits at the model directory, then a folder named from the shortened project
    /// UUID, then a fixed file name.
    /// </summary>
    private static string GetModelPath(Guid projectUuid) =>
        Path.Combine(ModelDirectory, Helper.Shortened(projectUuid), ResourceStrings.GetString(-1948806172));

    /// <summary>
    /// The model JSON is read from that path and decompressed, and saving below compresses it back
    /// to the same path.
    /// </summary>
    protected override Task<string> GetModelJsonAsync() => FileHelper.LoadAndDecompressAsync(GetModelPath(GetProjectUuid()));

    protected override Task<ResultTuple> SaveModelJsonAsync(string json) =>
        FileHelper.CompressAndSaveAsync(GetModelPath(GetProjectUuid()), json);

    /// <summary>
    /// A new options instance is returned on every call. Reading is lenient, writing is indented
    /// with camelCase names, and enums go through EnumMemberConverter.
    /// </summary>
    public static JsonSerializerOptions CreateJsonOptions() => new()
    {
        AllowTrailingCommas = true,
        PropertyNameCaseInsensitive = true,
        WriteIndented = true,
        PropertyNamingPolicy = JsonNamingPolicy.CamelCase,
        Converters = { new EnumMemberConverter() }
    };
}
