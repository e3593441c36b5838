/*
 * Streams the rows of one table out of a SIARD zip archive and reads that table's columns, primary
 * key, candidate keys and foreign keys from the archive's metadata XML. The constructor opens the
 * table's data XML entry right away and works out how the database-wide LOB folder is to be
 * resolved. ReadColumns fills the column list that Read, the field accessors and GetSchemaTable
 * index into, so it has to run before rows are read if values are to be typed. Each Read call
 * pulls the next row element from the shared XmlReader, converts its cell elements into _dataRow,
 * and either loads LOB cells from files or zip entries and checks their digests or reads them
 * inline.
 */
using System.Xml;
using System.Xml.Linq;
using System.IO.Compression;
using System.Security.Cryptography;
using System.Data;
using System.Globalization;
using MetaAdapter.Base.Readers;
using Meta;
using Meta.Databases.Siard;
using Meta.Extensions;
using Meta.Model;
using Util;
using Util.Extensions;
using Index = Meta.Model.Index;
using Constraint = Meta.Model.Constraint;

#nullable disable
namespace MetaAdapter.Dbs.Siard.NativeSiardReader;

/// <summary>
/// Reads one SIARD table by streaming through the table-data XML.
/// </summary>
public sealed class SiardTableReader : BaseReader
{
    /// <summary>
    /// Hash instances are created once and reused for every LOB digest check in Read, instead of
    /// being created per cell.
    /// </summary>
    private readonly MD5 _md5 = MD5.Create();
    private readonly SHA1 _sha1 = SHA1.Create();
    private readonly SHA256 _sha256 = SHA256.Create();

    private readonly XElement _meta;
    private readonly QualifiedName _tableName;
    private readonly SiardEngine _engine = new();
    private readonly string _tableDataFolderPath;

    /// <summary>
    /// Database-wide LOB folder as given by the database reader. It is normalized in the
    /// constructor, and the normalized form appears in digest error messages.
    /// </summary>
    private readonly string _dbLobFolder;
    /// <summary>
    /// True when the database LOB folder is an absolute URI or starts with the archive delimiter.
    /// Only then does Read root a column-level LOB folder under _lobFolderAbsolutePath.
    /// </summary>
    private readonly bool _lobFolderIsAbsolute;
    private readonly string _lobFolderAbsolutePath;

    private readonly string _siardFilePath;
    /// <summary>
    /// Archive is taken from the SiardDatabaseReader and is disposed by this reader's Dispose.
    /// </summary>
    private readonly ZipArchive _archive;

    /// <summary>
    /// Values of the current row, indexed by zero-based column position. Starts empty, so the
    /// indexer has nothing to return before the first Read.
    /// </summary>
    private object[] _dataRow = [];
    private readonly XmlReader _xmlReader;
    private readonly List<SiardColumn> _columns = new();
    /// <summary>
    /// One-based count of Read calls, used only in error messages.
    /// </summary>
    private int _rowNumber;

    public SiardTableReader(SiardDatabaseReader reader, QualifiedName tableName, string schemaFolder,
        string tableFolder)
    {
        // _tableDataFolderPath must be assigned before GetTableXmlDataReader runs, because that
        // method builds the entry name from it.
        _archive = reader.ZipArchive;
        _meta = reader.Meta;
        _tableName = tableName;
        _dbLobFolder = reader.DbLobFolder;
        // The entry name repeats the table folder. For schemaFolder "schema0" and tableFolder
        // "table1" it becomes content/schema0/table1/table1, with ".xml" added when the entry is
        // opened.
        var actTableFolderContent = Path.Combine(schemaFolder, tableFolder);
        var actSchemaContent = Path.Combine("content", actTableFolderContent);
        _tableDataFolderPath = Path.Combine(actSchemaContent, tableFolder);
        _xmlReader = GetTableXmlDataReader();
        _siardFilePath = reader.SiardFilePath;

        _dbLobFolder = PathHelper.NormalizeFolderPath(_dbLobFolder);

        // An absolute URI is kept as is and marked absolute, and the remaining checks are skipped.
        if (Uri.TryCreate(_dbLobFolder, UriKind.RelativeOrAbsolute, out var uri) && uri.IsAbsoluteUri)
        {
            _lobFolderAbsolutePath = _dbLobFolder;
            _lobFolderIsAbsolute = true;
            return;
        }

        var lobDir = PathHelper.TrimPathSegments(_dbLobFolder);

        // A folder that starts with the archive delimiter is resolved against the SIARD file's own
        // path and counts as absolute.
        if (_dbLobFolder.StartsWithSimple(SiardGeneralHelpers.ArchivePathDelimiter))
        {
            _lobFolderIsAbsolute = true;
            _lobFolderAbsolutePath = Path.Combine(reader.SiardFilePath, lobDir);
            return;
        }

        // Any other non-empty folder stays relative, with its path segments trimmed. An empty
        // folder leaves the absolute path null.
        if (_dbLobFolder.HasContent())
        {
            _lobFolderAbsolutePath = lobDir;
            return;
        }

        _lobFolderAbsolutePath = null;
    }

    public IEnumerable<SiardColumn> Columns => _columns;

    public override string[] FieldNames => _columns.Select(c => c.Name).ToArray();

    public override string GetDataTypeName(int i) => _columns[i].DataType.TypeName;

    public override Type GetFieldType(int i) => _columns[i].DataType.SystemType;

    private ColumnDataType GetDataType(int i) => _columns[i].DataType;
    private string GetColumnName(int i) => _columns[i].ColumnName;
    private string GetColumnLobFolder(int i) => _columns[i].LobFolder;

    /// <summary>
    /// Reads column definitions from metadata.xml. Independent of the table XML read.
    /// </summary>
    public void ReadColumns()
    {
        // Clearing first makes repeated calls replace the list instead of appending duplicates.
        _columns.Clear();
        var nsMeta = _meta.Name.Namespace;
        // Walks schemas/schema/tables/table/columns/column. Columns keep document order, so list
        // index i corresponds to the data element named c(i+1).
        var tableData = _meta
            .Elements(nsMeta + SiardXml.SchemasElement)
            .Elements(nsMeta + SiardXml.SchemaElement)
            .Elements(nsMeta + SiardXml.TablesElement)
            .Elements(nsMeta + SiardXml.TableElement)
            .Elements(nsMeta + SiardXml.Columns)
            .Elements(nsMeta + SiardXml.ColumnElement)
            .Select(e => new
            {
                column = e,
                columnName = e.Element(nsMeta + SiardXml.Name)?.Value,
                type = e.Element(nsMeta + SiardXml.TypeElement)?.Value ?? string.Empty,
                notNull = e.Element(nsMeta + SiardXml.NotNull)?.Value
                          ?? bool.FalseString,
                lobFolder = e.Element(nsMeta + SiardXml.LobFolderElement)?.Value,
                description = e.Element(nsMeta + SiardXml.DescriptionElement)?.Value
            })
            .Select(e => new
            {
                e.columnName,
                e.type,
                e.notNull,
                e.lobFolder,
                e.description,
                tableName = e.column.Parent?.Parent?.Element(nsMeta + SiardXml.Name)?.Value,
                schemaName = e.column.Parent?.Parent?.Parent?.Parent?.Element(nsMeta + SiardXml.Name)?.Value
            })
            .Where(a => a.tableName == _tableName.Name && a.schemaName == _tableName.Parent)
            .Select(c => new
            {
                c.schemaName,
                c.tableName,
                c.columnName,
                column = new SiardColumn(c.columnName, _engine)
                {
                    DataType = DataExtensions.ParseColumnDataType(c.type),
                    NotNull = !Convert.ToBoolean(c.notNull),
                    LobFolder = c.lobFolder,
                    Comment = c.description
                }
            });

        _columns.AddRange(tableData.Select(a => a.column));
    }

    /// <summary>
    /// Constructs the Meta.Model.Index for this table's PRIMARY KEY constraint.
    /// Returns null for tables without a primary key.
    /// </summary>
    public Index GetPrimaryKey()
    {
        // The primary key element sits directly under the table, so the table is one parent up and
        // the schema three parents up.
        var nsMeta = _meta.Name.Namespace;
        Index result = null;

        var pkInfo = _meta
            .Elements(nsMeta + SiardXml.SchemasElement)
            .Elements(nsMeta + SiardXml.SchemaElement)
            .Elements(nsMeta + SiardXml.TablesElement)
            .Elements(nsMeta + SiardXml.TableElement)
            .Elements(nsMeta + SiardXml.PrimaryKeyElement)
            .Select(e => new
            {
                primaryKey = e,
                primaryKeyName = e.Element(nsMeta + SiardXml.Name)?.Value,
                columns = e.Elements(nsMeta + SiardXml.ColumnElement)
            })
            .Select(a => new
            {
                a.primaryKeyName,
                a.columns,
                tableName = a.primaryKey.Parent?.Element(nsMeta + SiardXml.Name)?.Value,
                schemaName = a.primaryKey.Parent?.Parent?.Parent?.Element(nsMeta + SiardXml.Name)?.Value
            })
            .Where(a => a.tableName == _tableName.Name && a.schemaName == _tableName.Parent)
            .Select(a => new
            {
                a.primaryKeyName,
                columns = a.columns
                    .Select(e => e.Value)
                    .ToArray()
            })
            .FirstOrDefault();

        if (pkInfo != null)
        {
            result = new Index(pkInfo.primaryKeyName, _tableName, IndexType.Primary);
            // Columns are added in document order, which gives the key's column order.
            Array.ForEach(pkInfo.columns, column => result.AddColumn(column));
        }

        return result;
    }

    /// <summary>
    /// Constructs Meta.Model.Index objects for this table's candidate keys.
    /// </summary>
    public IEnumerable<Index> GetUniqueIndexes()
    {
        var nsMeta = _meta.Name.Namespace;
        List<Index> results = new();

        // Candidate keys are nested in a container element, so the table is two parents up and the
        // schema four, as with columns.
        var candidateKeys = _meta
            .Elements(nsMeta + SiardXml.SchemasElement)
            .Elements(nsMeta + SiardXml.SchemaElement)
            .Elements(nsMeta + SiardXml.TablesElement)
            .Elements(nsMeta + SiardXml.TableElement)
            .Elements(nsMeta + SiardXml.CandidateKeys)
            .Elements(nsMeta + SiardXml.CandidateKeyElement)
            .Select(e => new
            {
                candidateKey = e,
                candidateKeyName = e.Element(nsMeta + SiardXml.Name)?.Value,
                columnNames = e.Elements(nsMeta + SiardXml.ColumnElement)
                    .Select(column => column?.Value)
                    .ToArray()
            })
            .Select(a => new
            {
                a.candidateKeyName,
                a.columnNames,
                tableName = a.candidateKey.Parent?.Parent?.Element(nsMeta + SiardXml.Name)?.Value,
                schemaName = a.candidateKey.Parent?.Parent?.Parent?.Parent?.Element(nsMeta + SiardXml.Name)?.Value
            })
            .Where(a => a.tableName == _tableName.Name && a.schemaName == _tableName.Parent);

        // Each matching candidate key becomes one Unique index. A table without candidate keys
        // yields an empty list.
        foreach (var candidateKey in candidateKeys)
        {
            var index = new Index(candidateKey.candidateKeyName, _tableName, IndexType.Unique);
            Array.ForEach(candidateKey.columnNames, column => index.AddColumn(column));
            results.Add(index);
        }

        return results;
    }

    /// <summary>
    /// Constructs Meta.Model.Constraint objects for this table's FOREIGN KEY constraints.
    /// </summary>
    public IEnumerable<Constraint> GetForeignKeys()
    {
        var nsMeta = _meta.Name.Namespace;
        List<Constraint> results = new();

        // Each constraint element carries a referenced schema and table and one reference element
        // per column pair.
        var fkConstraints = _meta
            .Elements(nsMeta + SiardXml.SchemasElement)
            .Elements(nsMeta + SiardXml.SchemaElement)
            .Elements(nsMeta + SiardXml.TablesElement)
            .Elements(nsMeta + SiardXml.TableElement)
            .Elements(nsMeta + SiardXml.Constraints)
            .Elements(nsMeta + SiardXml.ConstraintElement)
            .Select(e => new
            {
                constraint_ = e,
                name = e.Element(nsMeta + SiardXml.Name)?.Value,
                referenceTableQualifiedName = new QualifiedName(
                    e.Element(nsMeta + SiardXml.ReferencedSchema)?.Value,
                    e.Element(nsMeta + SiardXml.ReferencedTable)?.Value),
                references = e.Elements(nsMeta + SiardXml.Reference)
            })
            .Select(a => new
            {
                a.constraint_,
                a.name,
                a.referenceTableQualifiedName,
                colName = a.references
                    .Select(e => e.Element(nsMeta + SiardXml.ColumnElement)?.Value)
                    .ToArray(),
                referencedColumn = a.references
                    .Select(e => e.Element(nsMeta + SiardXml.ColumnTarget)?.Value)
                    .ToArray()
            })
            .Select(a => new
            {
                a.name,
                a.referenceTableQualifiedName,
                a.colName,
                a.referencedColumn,
                onUpdateAction = a.constraint_.Element(nsMeta + SiardXml.OnUpdateElement)?.Value,
                onDeleteAction = a.constraint_.Element(nsMeta + SiardXml.OnDeleteElement)?.Value,
                tableName = a.constraint_.Parent?.Parent?.Element(nsMeta + SiardXml.Name)?.Value,
                schemaName = a.constraint_.Parent?.Parent?.Parent?.Parent?.Element(nsMeta + SiardXml.Name)?.Value
            })
            .Where(a => a.tableName == _tableName.Name && a.schemaName == _tableName.Parent)
            .Select(a => new
            {
                a.name,
                a.referenceTableQualifiedName,
                a.colName,
                a.referencedColumn,
                cols = a.colName
                    .Zip(a.referencedColumn, (colName, referencedCol) =>
                        new Tuple<string, string>(colName, referencedCol))
                    .ToArray(),
                a.onDeleteAction,
                a.onUpdateAction
            });

        // Update and delete actions come from the on-update and on-delete element text and are
        // parsed by Constraint.ParseForeignKeyAction.
        foreach (var fk in fkConstraints)
        {
            var constraint = new Constraint
            {
                Type = ConstraintType.ForeignKey,
                Name = new QualifiedName(fk.name, false),
                TableName = _tableName,
                ForeignTableName = fk.referenceTableQualifiedName,
                UpdateAction = Constraint.ParseForeignKeyAction(fk.onUpdateAction),
                DeleteAction = Constraint.ParseForeignKeyAction(fk.onDeleteAction)
            };

            foreach (var column in fk.cols)
            {
                // Each pair adds a local column and the referenced column it maps to.
                constraint.AddFkColumn(column.Item1, column.Item2);
            }

            results.Add(constraint);
        }

        return results;
    }

    /// <summary>
    /// Both the table XML reader and the shared archive are disposed, whatever the value of
    /// disposing.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
        _xmlReader.Dispose();
        _archive.Dispose();
    }

    /// <summary>
    /// Returns the value from the latest Read, or null for a cell absent in that row. Reading past
    /// the array's length throws.
    /// </summary>
    public override object this[int i] => _dataRow[i];

    /// <summary>
    /// Zip entry names use forward slashes, while Path.Combine on Windows builds them with
    /// backslashes.
    /// </summary>
    private static string NormalizeZipPath(string path) => path.Replace('\\', '/');

    public XmlReader GetTableXmlDataReader()
    {
        var tableDatafolderName = _tableDataFolderPath + ".xml";
        // A missing table data entry throws here, so construction of the reader fails.
        var streamTableData = OpenTableFileStream(tableDatafolderName)
                              ?? throw new Exception(
                                  "SIARD file does not contain a valid table data folder for " +
                                  _tableDataFolderPath +
                                  ". Aborting.");

        return DataExtensions.OpenXmlReader(streamTableData);
    }

    private Stream OpenTableFileStream(string tableDataXmlName)
    {
        // The slash-normalized name is tried first and the unchanged name second, so entries
        // stored with either separator are found. Returns null when neither exists.
        var entryStream = _archive.GetEntry(NormalizeZipPath(tableDataXmlName))?.Open();
        if (entryStream == null)
        {
            var entry = _archive.GetEntry(tableDataXmlName);
            if (entry == null)
            {
                return null;
            }

            entryStream = entry.Open();
        }

        return entryStream;
    }

    public override DataTable GetSchemaTable()
    {
        var dt = new DataTable();

        dt.Columns.Add(columnName: "ColumnName", typeof(string));
        dt.Columns.Add("ColumnOrdinal", typeof(int));
        dt.Columns.Add("ColumnSize", typeof(int));
        dt.Columns.Add("NumericPrecision", typeof(int));
        dt.Columns.Add("NumericScale", typeof(int));
        dt.Columns.Add("DataType", typeof(Type));
        dt.Columns.Add("ProviderDataType");
        dt.Columns.Add("AllowDBNull", typeof(bool));
        dt.Columns.Add("IsUnique", typeof(bool));
        dt.Columns.Add("IsKey", typeof(bool));
        dt.Columns.Add("IsAutoIncrement", typeof(bool));
        dt.Columns.Add("IsRowVersion", typeof(bool));
        dt.Columns.Add("IsLong", typeof(bool));
        dt.Columns.Add("IsReadOnly", typeof(bool));
        dt.Columns.Add("BaseSchemaName");
        dt.Columns.Add("BaseTableName");
        dt.Columns.Add("BaseColumnName");
        dt.Columns.Add("BaseServerName");
        dt.Columns.Add("BaseCatalogName", typeof(int));
        dt.Columns.Add("NumericPrecisionRadix", typeof(int));
        dt.Columns.Add("IsHidden");
        dt.Columns.Add("IsDeferredLoad");
        dt.Columns.Add("IsIdentity");
        dt.Columns.Add("IsComputed");
        dt.Columns.Add("Unknown");

        // One schema row per column in ordinal order. Precision also serves as ColumnSize.
        for (var i = 0; i < FieldCount; i++)
        {
            var column = _columns[i];
            var row = dt.NewRow();

            row["ColumnName"] = column.Name;
            row["ColumnOrdinal"] = i;
            row["ColumnSize"] = column.DataType.Precision;
            row["NumericPrecision"] = column.DataType.Precision;
            row["NumericScale"] = column.DataType.Scale;
            var type = TableColumn.GetSystemType(column.DataType.ColumnType);
            // Columns whose system type is char are reported as string.
            type = type == typeof(char) ? typeof(string) : type; //siard can't handle chars
            row["DataType"] = type;
            row["ProviderDataType"] = DBNull.Value;
            row["AllowDBNull"] = !column.NotNull;
            row["IsUnique"] = false;
            row["IsKey"] = false;
            row["IsAutoIncrement"] = false;
            row["IsRowVersion"] = false;
            row["IsLong"] = false;
            row["IsReadOnly"] = false;
            row["BaseSchemaName"] = DBNull.Value;
            row["BaseTableName"] = DBNull.Value;
            row["BaseColumnName"] = DBNull.Value;
            row["BaseServerName"] = column.Name;
            row["BaseCatalogName"] = 1;
            row["NumericPrecisionRadix"] = 1;
            row["IsHidden"] = DBNull.Value;
            row["IsDeferredLoad"] = DBNull.Value;
            row["IsIdentity"] = DBNull.Value;
            row["IsComputed"] = DBNull.Value;
            row["Unknown"] = DBNull.Value;
            dt.Rows.Add(row);
        }

        return dt;
    }

    public override bool Read()
    {
        // Counts each call, including the final call that finds no row, so error messages give the
        // one-based row being read.
        _rowNumber++;
        //Row data to be read:
        _dataRow = new object[FieldCount];

        // Only the first row element is consumed. Returning from inside the loop abandons the
        // iterator, and the next call starts a new one at the XmlReader's current position.
        foreach (var rowElement in EnumerateRowElements())
        {
            // Only leaf elements whose local name starts with c are taken. A structured cell is
            // therefore skipped itself, and its innermost c-named descendants are read by their
            // own numbers.
            foreach (var rowFromOrPElement in rowElement.Descendants().ToList()
                         .Where(e => e.Name.LocalName.StartsWithSimple('c') && !e.HasElements))
            {
                // The number after the c is one-based: c3 gives index 2. Convert.ToInt32 throws if
                // the rest of the name is not numeric.
                var columnNumberRaw = Convert.ToInt32(rowFromOrPElement.Name.LocalName.Substring(1));
                var columnIndex = columnNumberRaw - 1;
                ColumnDataType columnType;
                bool isBinaryDataType;

                // Columns known from ReadColumns use their declared type. Anything else, including
                // every cell when ReadColumns was not called, is read as NTEXT.
                if (columnIndex < _columns.Count)
                {
                    columnType = GetDataType(columnIndex);
                    isBinaryDataType = GetFieldType(columnIndex) == typeof(byte[]);
                }
                else
                {
                    Util.Helper.DebugLog($"Unmapped column in table {_tableName} (siard: no columns schema, use string)! " +
                                    $"Data value will be read from XML @ c{rowFromOrPElement.Name.LocalName.Substring(1)}. " +
                                    $"Columns defined: {_columns.Count}.");

                    columnType = new ColumnDataType(EngineType.Siard, ColumnType.NTEXT);
                    isBinaryDataType = false;
                    // The row array grows to fit unmapped cells. With 3 known columns, c5 resizes
                    // it to length 5.
                    if (columnIndex >= _dataRow.Length)
                    {
                        Array.Resize(ref _dataRow, columnIndex + 1);
                    }
                }

                if (isBinaryDataType || columnType.ColumnType.IsLargeObject())
                {
                    // A cell without a file attribute holds its LOB inline. Text is SIARD-decoded,
                    // and binary content is parsed as hex after adding a 0x prefix.
                    var fileAttribute = rowFromOrPElement.Attribute(SiardXml.ColumnFile);
                    if (fileAttribute == null)
                    {
                        _dataRow[columnIndex] = !isBinaryDataType
                            ? rowFromOrPElement.Value.DecodeSiard()
                            : Util.Helper.ParseHexString("0x" + rowFromOrPElement.Value);
                    }
                    else
                    {
                        //LOB was written as file. Get the path from metadata.xml

                        var isPathAbsolute = false;
                        string p = null;
                        // The column's own LOB folder is resolved first, in the same order as the
                        // constructor: absolute URI, archive delimiter, relative delimiter, then
                        // plain relative.
                        var lobFolderNamePath = GetColumnLobFolder(columnIndex);
                        lobFolderNamePath = PathHelper.NormalizeFolderPath(lobFolderNamePath);
                        var localPlatformFolder = PathHelper.TrimPathSegments(lobFolderNamePath);

                        if (Uri.TryCreate(lobFolderNamePath, UriKind.RelativeOrAbsolute, out var uri) && uri.IsAbsoluteUri)
                        {
                            isPathAbsolute = true;
                            p = lobFolderNamePath;
                        }
                        else if (lobFolderNamePath.StartsWithSimple(SiardGeneralHelpers.ArchivePathDelimiter))
                        {
                            isPathAbsolute = true;
                            p = Path.Combine(_siardFilePath, localPlatformFolder);
                        }
                        else if (lobFolderNamePath.StartsWithSimple(SiardGeneralHelpers.RelativePathDelimiter))
                        {
                            // Path.Combine with a single argument returns it unchanged, so p is
                            // just the trimmed relative folder.
                            p = Path.Combine(localPlatformFolder);
                        }
                        else if (lobFolderNamePath.HasContent())
                        {
                            // A plain relative column folder is placed under the database LOB
                            // folder only when that folder resolved as absolute. Otherwise it
                            // stays relative and is looked up inside the archive.
                            if (_lobFolderIsAbsolute && _lobFolderAbsolutePath.HasContent())
                            {
                                isPathAbsolute = true;
                                p = Path.Combine(_lobFolderAbsolutePath, localPlatformFolder);
                            }
                            else
                            {
                                p = localPlatformFolder;
                            }
                        }

                        var isFilePathAbsolute = false;
                        string fileName = null;
                        // The file attribute is resolved by the same rules. A plain relative name
                        // is appended to the column folder p and inherits whether p was absolute.
                        var columnNameRef = fileAttribute.Value;
                        columnNameRef = PathHelper.NormalizeFolderPath(columnNameRef);
                        var localPlatformAttribute = PathHelper.TrimPathSegments(columnNameRef);

                        if (Uri.TryCreate(columnNameRef, UriKind.RelativeOrAbsolute, out var columnUri) && columnUri.IsAbsoluteUri)
                        {
                            isFilePathAbsolute = true;
                            fileName = columnNameRef;
                        }
                        else if (columnNameRef.StartsWithSimple(SiardGeneralHelpers.ArchivePathDelimiter))
                        {
                            isFilePathAbsolute = true;
                            fileName = Path.Combine(_siardFilePath, localPlatformAttribute);
                        }
                        else if (columnNameRef.StartsWithSimple(SiardGeneralHelpers.RelativePathDelimiter))
                        {
                            fileName = Path.Combine(localPlatformAttribute);
                        }
                        else if (columnNameRef.HasContent())
                        {
                            if (p.HasContent())
                            {
                                isFilePathAbsolute = isPathAbsolute;
                                fileName = Path.Combine(p, localPlatformAttribute);
                            }
                            else
                            {
                                fileName = localPlatformAttribute;
                            }
                        }

                        // An empty file attribute leaves fileName null, and the cell value then
                        // stays null.
                        if (fileName != null)
                        {
                            if (isFilePathAbsolute)
                            {
                                // Absolute paths are read from the file system, and a missing file
                                // raises an exception naming the column, row and table.
                                if (!File.Exists(fileName))
                                {
                                    throw new Exception($"Lob file {fileName} for column {GetColumnName(columnIndex)}, " +
                                                        $"row {_rowNumber} of table {_tableName} not found!");
                                }

                                _dataRow[columnIndex] = File.ReadAllBytes(fileName);
                            }
                            else
                            {
                                // Relative names are looked up inside the archive under four
                                // candidates in order: the combined path, the bare attribute path,
                                // and each of those under content. The first entry found wins.
                                var zipEntryStream = OpenTableFileStream(fileName)
                                                     ?? OpenTableFileStream(localPlatformAttribute)
                                                     ?? OpenTableFileStream(Path.Combine(
                                                         "content", fileName))
                                                     ?? OpenTableFileStream(Path.Combine(
                                                         "content",
                                                         localPlatformAttribute));

                                if (zipEntryStream == null)
                                {
                                    throw new Exception($"Lob file {fileName} for column {GetColumnName(columnIndex)}, " +
                                                        $"row {_rowNumber} of table {_tableName} not found!");
                                }

                                _dataRow[columnIndex] = DataExtensions.ReadColumnValue(
                                    zipEntryStream,
                                    _columns[columnIndex]);
                            }
                        }

                        var digestTypeAttribute = rowFromOrPElement.Attribute(SiardXml.DigestTypeElement);
                        var digestAttribute = rowFromOrPElement.Attribute(SiardXml.DigestElement);
                        var digestType = SiardDigestType.Unknown;
                        string digest = null;

                        // Without a digest-type attribute, the type is inferred from the digest
                        // value's prefix. A value starting with the Md5 member's name loses its
                        // first 3 characters, and one starting with Sha1 loses 4, leaving the hex
                        // text.
                        if (digestTypeAttribute == null)
                        {
                            if (digestAttribute != null)
                            {
                                if (digestAttribute.Value.StartsWithSimple(SiardDigestType.Md5.ToString()))
                                {
                                    digestType = SiardDigestType.Md5;
                                    digest = digestAttribute.Value.Substring(3);
                                }
                                else if (digestAttribute.Value.StartsWithSimple(SiardDigestType.Sha1.ToString()))
                                {
                                    digestType = SiardDigestType.Sha1;
                                    digest = digestAttribute.Value.Substring(4);
                                }
                            }
                        }
                        else
                        {
                            // An explicit digest type is parsed as an enum, with Unknown as the
                            // fallback. The whole digest attribute is then the expected hex.
                            digestType = digestTypeAttribute.Value.ToEnum(SiardDigestType.Unknown);
                        }

                        // Only cells with a recognised digest type are checked. The check runs on
                        // the value just loaded from the file or zip entry.
                        if (digestType != SiardDigestType.Unknown)
                        {
                            // If a type is given without a digest attribute, digest stays null,
                            // never equals the computed text, and the exception below is raised.
                            digest ??= digestAttribute?.Value;

                            var bytes = Util.Helper.AsBytes(_dataRow[columnIndex]);
                            var calcDigest = digestType switch
                            {
                                SiardDigestType.Md5 => Util.Helper.AsBytesHexString(_md5.ComputeHash(bytes)),
                                SiardDigestType.Sha1 => Util.Helper.AsBytesHexString(_sha1.ComputeHash(bytes)),
                                SiardDigestType.Sha256 => Util.Helper.AsBytesHexString(_sha256.ComputeHash(bytes)),
                                _ => string.Empty
                            };

                            // Expected and computed hex strings are compared case-insensitively.
                            if (digest?.ToLowerInvariant() != calcDigest.ToLowerInvariant())
                            {
                                throw new Exception(
                                    $"Error on column {GetColumnName(columnIndex)}, row {_rowNumber}.{Environment.NewLine}" +
                                    $"Digest does not match for lob file {fileAttribute.Value}, database might be corrupt.{Environment.NewLine}" +
                                    $"Tabledata folder {_tableDataFolderPath}.{Environment.NewLine}" +
                                    $"Database Lob Folder {_dbLobFolder}.");
                            }
                        }
                    }
                }
                else
                {
                    var value = rowFromOrPElement.Value.DecodeSiard();
                    // Decimal and floating values go through helpers that accept either decimal
                    // delimiter. Booleans accept only true or false. Types not listed stay as
                    // decoded strings.
                    _dataRow[columnIndex] = columnType.ColumnType switch
                    {
                        ColumnType.DECIMAL => Util.Helper.StrToDecimalAnyDelimiter(value),
                        ColumnType.FLOAT or ColumnType.DOUBLE => Util.Helper.StrToDoubleAnyDelimiter(value),
                        ColumnType.BIT or ColumnType.BOOLEAN => Convert.ToBoolean(value),
                        ColumnType.TIME or ColumnType.DATE or ColumnType.DATETIME or ColumnType.TIMESTAMP_WITH_TZ =>
                            value.HasContent()
                                ? DateTime.SpecifyKind(DateTime.Parse(
                                        value.TrimEnd('Z', 'z'), CultureInfo.CurrentCulture,
                                        DateTimeStyles.AdjustToUniversal),
                                    DateTimeKind.Utc)
                                : null,
                        _ => value
                    };
                }
            }

            // Reaching this line means one row was read. Running out of row elements instead
            // returns false below.
            return true;
        }

        return false;
    }

    private IEnumerable<XElement> EnumerateRowElements()
    {
        // Only element nodes whose name equals the row name are materialised. XNode.ReadFrom moves
        // the reader past the element, so a row that directly follows is seen on the next check.
        while (!_xmlReader.EOF)
        {
            if (_xmlReader is not null && _xmlReader.NodeType == XmlNodeType.Element && _xmlReader.Name == SiardXml.Row &&
                XNode.ReadFrom(_xmlReader) is XElement rowElement)
            {
                yield return rowElement;
            }

            // This advance runs only for nodes that were not yielded, because Read abandons the
            // iterator after each yielded row and never resumes it here.
            _xmlReader.Read();
        }
    }

    /// <summary>
    /// Only the XML reader is closed here. The archive stays open until Dispose.
    /// </summary>
    public override void Close() => _xmlReader.Close();
}
