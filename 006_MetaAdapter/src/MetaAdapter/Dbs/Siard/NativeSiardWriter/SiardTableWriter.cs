/*
 * Streams one table's rows into a SIARD table XML file and, on Finish, writes its matching .xsd
 * from an embedded template. The constructor clears and recreates the table folder under
 * _siard/content, in the work folder that SiardDatabaseWriter zips, opens both writers and starts
 * the open table element. Each WriteRow serialises one row element and stores a large value
 * either inline or as a separate file with an MD5 digest.
 * Finish or DisposeAsync then adds closing comments, writes the schema and disposes the writers,
 * which closes the table element. Row values must line up by position with Columns.
 */
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using MetaAdapter.Dbs.Siard;
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Databases.Siard;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.Siard.NativeSiardWriter;

public sealed class SiardTableWriter : IDirectDataWriter
{
    private const string SIARD = "_siard";
    private const string CONTENT = "content";
    private const string fileExt = ".bin";
    private const string xmlExt = ".xml";
    private const string txtExt = ".txt";

    private static readonly XNamespace ns = "http://www.bar.admin.ch/xmlns/siard/2/table.xsd";
    private static readonly XmlWriterSettings xmlSettings = new()
    { Indent = true, IndentChars = "    ", NamespaceHandling = NamespaceHandling.OmitDuplicates, CheckCharacters = true, Encoding = Encoding.UTF8, WriteEndDocumentOnClose = true };
    private readonly SiardTableWriterOptions writerOptions;
    /// <summary>
    /// Holds the LOB root folder for this table, as returned by CheckAndTransformLobFolder, not the
    /// path of the database file.
    /// </summary>
    private readonly string dbFile = string.Empty;
    private readonly string baseFolder = string.Empty;
    private readonly XmlWriter xmlWriter;
    private readonly FileStream fileStream;
    private readonly XmlWriter metaXmlWriter;
    private readonly FileStream metaFileStream;
    /// <summary>
    /// One MD5 instance and rowCounter are shared by all rows, so each WriteRow call should
    /// complete before the next one starts.
    /// </summary>
    private readonly MD5 md5;
    /// <summary>
    /// Zero-based index of the next row; it names external LOB files, so the first row's files are
    /// R0.
    /// </summary>
    private ulong rowCounter;
    private bool isFinished = false;

    public SiardTableWriter(SiardTableWriterOptions writerOptions)
    {
        md5 = MD5.Create();
        this.writerOptions = writerOptions;
        string dir = Path.GetDirectoryName(writerOptions.DbFile)!;

        // Example: SchemaFolder schema0 and TableFolder table3 give baseFolder schema0/table3 and
        // root <DbFile dir>/_siard/content/schema0/table3.
        baseFolder = Path.Combine(writerOptions.SchemaFolder, writerOptions.TableFolder);
        string root = Path.Combine(dir, SIARD, CONTENT, baseFolder);
        // baseFolder must already be set here, because CheckAndTransformLobFolder appends it to
        // the LOB root.
        this.dbFile = CheckAndTransformLobFolder();
        // Any previous export in this table folder is deleted recursively so that stale rows or
        // schema files do not remain.
        if (System.IO.Directory.Exists(root))
        {
            System.IO.Directory.Delete(root, true);
        }

        System.IO.Directory.CreateDirectory(root);

        string fileName = Path.Combine(root, writerOptions.TableFolder + ".xml");

        this.fileStream = new(fileName, FileMode.Create);
        // WriteEndDocumentOnClose makes disposing this writer close the table element that
        // PrepareTable leaves open.
        this.xmlWriter = XmlWriter.Create(fileStream, xmlSettings);

        string fileName2 = Path.Combine(root, writerOptions.TableFolder + ".xsd");

        this.metaFileStream = new(fileName2, FileMode.Create);
        this.metaXmlWriter = XmlWriter.Create(metaFileStream, xmlSettings);
        PrepareTable();
    }

    /// <summary>
    /// Writes header comments before the root, then opens the table element, which stays open until
    /// FinishXml disposes the writer; schemaLocation pairs the table namespace with the .xsd
    /// written beside the XML.
    /// </summary>
    private void PrepareTable()
    {
        xmlWriter.WriteComment($"Exported at {DateTime.Now}");
        xmlWriter.WriteComment($"/{baseFolder}/{writerOptions.TableName}.xml");

        xmlWriter.WriteStartElement("table", ns.NamespaceName);
        xmlWriter.WriteAttributeString("xsi", "schemaLocation", System.Xml.Schema.XmlSchema.InstanceNamespace, $"{ns} {writerOptions.TableFolder}.xsd");
        xmlWriter.WriteAttributeString("version", EnumExtensions.ToEnumMember(writerOptions.SiardVersion));
    }

    public async ValueTask WriteRow(object?[] values, long bytesRead)
    {
        var row = new XElement(ns + "row");
        XElement? cell = null;
        // Null and DBNull values get no cell at all, while the others are named by position, so
        // values [5, null, "x"] yield only c1 and c3.
        for (var i = 0; i < values.Length; i++)
        {
            var o = values[i];
            if (o is null or DBNull)
            {
                continue;
            }

            var colIndex = i + 1;

            cell = new XElement(ns + ("c" + colIndex));

            var dataType = writerOptions.Columns[i].DataType;
            var colType = dataType.ColumnType;

            // Large object column types and byte[] columns take the LOB path; everything else is
            // written inline through SanitizeXmlValue.
            if (colType.IsLargeObject() || dataType.SystemType == typeof(byte[]))
            {
                var isBinary = colType.IsBinaryOrBlob();
                // DateTime and TimeSpan are first rendered as sanitised text before the conversion
                // to bytes, and a null result becomes an empty array, so data is never null.
                var data = o switch
                {
                    DateTime dateTime => SiardEngine.SanitizeXmlValue(dateTime, dataType)?.AsBytes(),
                    TimeSpan timeSpan => SiardEngine.SanitizeXmlValue(timeSpan, dataType)?.AsBytes(),
                    var other => other.AsBytes()
                } ?? [];

                // When InlineLobMaxBytes is null the comparison is false, so with InlineLob set
                // every value goes inline; with a limit of 4096, a 5000-byte value goes to a file
                // instead.
                if (writerOptions.InlineLob && !(data.Length > writerOptions.InlineLobMaxBytes))
                {
                    // Binary columns inline the byte array, and other columns inline the original
                    // value.
                    var inlineValue = isBinary
                        ? SiardEngine.SanitizeXmlValue(data, dataType)
                        : SiardEngine.SanitizeXmlValue(o, dataType);

                    cell.Add(inlineValue);
                }
                else
                {
                    string? text = null;
                    long dataLength;
                    string extension;
                    if (isBinary)
                    {
                        dataLength = data.Length;
                        extension = fileExt;
                    }
                    else
                    {
                        // For text columns the file holds o.ToString() and length counts its
                        // characters, while the digest below is still computed over data.
                        text = o.ToString();
                        dataLength = text?.Length ?? 0;
                        extension = colType == ColumnType.XML ? xmlExt : txtExt;
                    }

                    // Files go to <LOB root>/R{column number}/R{row index}, so the third column of
                    // the first row becomes R3/R0.txt.
                    var fileName = $"R{rowCounter}{extension}";
                    var root = $"R{colIndex}";

                    var rootPath = Path.Combine(this.dbFile, root);
                    var filePath = Path.Combine(rootPath, fileName);

                    System.IO.Directory.CreateDirectory(rootPath);
                    // The write is started before hashing and awaited only after the attributes
                    // are added, so hashing overlaps the file write.
                    var task = isBinary
                        ? File.WriteAllBytesAsync(filePath, data)
                        : File.WriteAllTextAsync(filePath, text);

                    var digest = md5.ComputeHash(data).AsBytesHexString();

                    cell.Add(new XAttribute("file", fileName));
                    cell.Add(new XAttribute("length", dataLength));
                    cell.Add(new XAttribute("digestType", SiardDigestType.Md5.ToEnumMember()));
                    cell.Add(new XAttribute("digest", digest));
                    await task;
                }
            }
            else
            {
                var value = SiardEngine.SanitizeXmlValue(o, dataType);
                cell.Add(value);
            }

            row.Add(cell);
            cell = null;
        }
        // Each row is written straight to the stream, so no more than one row element is held in
        // memory.
        row.WriteTo(xmlWriter);
        rowCounter++;
    }

    /// <summary>
    /// Runs its body only once because of isFinished, so later calls and DisposeAsync do nothing.
    /// The ending comments must go inside the table element before FinishXml disposes the writer
    /// and closes it.
    /// </summary>
    public ValueTask Finish()
    {
        if (!isFinished)
        {
            isFinished = true;
            WriteEnding();
            WriteMeta();
            FinishXml();
        }

        return ValueTask.CompletedTask;
    }

    private void WriteMeta()
    {
        const string colStart = "c";
        XNamespace metaNs = "http://www.bar.admin.ch/xmlns/siard/2/meta.xsd";

        // Picks the embedded template by format version; any other version throws.
        var document = writerOptions.SiardVersion switch
        {
            SiardVersion.V21=> XDocument.Parse(Properties.Resources.ComposedTableSchema),
            SiardVersion.V22 => XDocument.Parse(Properties.Resources.ComposedTableSchema21),
            _ => throw new SwitchExpressionException(writerOptions.SiardVersion)
        };

        document.Root.SetAttributeValue(XNamespace.Xmlns + "ns0", ns);
        document.Root.SetAttributeValue(XNamespace.Xmlns + "ns", ns);
        document.Root.Add(new XComment($"Exported at {DateTime.Now}"));
        document.Root.Add(new XComment($"/{baseFolder}/{writerOptions.TableName}"));

        // Works on the first meta table element that has any attribute with the value "table"; if
        // none is found, no columns are added and only the namespace and comment changes are
        // written.
        var table = document.Descendants(metaNs + "table").FirstOrDefault(a => a.Attributes().Any(x => x.Value == "table"));
        // Removes every element nested below the table's direct children, clearing the template's
        // content before the new columns are added.
        foreach (var el in (table?.Descendants().Descendants()).NullToEmpty().Select(a => new
        {
            Element = a,
            ElName = a.Attribute("name"),
            ElType = a.Attribute("type"),
        })
            .ToList())
        {
            el.Element.Remove();
        }

        // Column names use ColumnIndex + 1, which matches the c{i+1} cell names of WriteRow only
        // when ColumnIndex equals the column's position in Columns; XElement skips the null passed
        // when NotNull is true.
        var columns = writerOptions.Columns.Select(a => new XElement(metaNs + "column",
                new XAttribute("name", colStart + (a.ColumnIndex + 1)),
                a.NotNull ? null : new XAttribute("nullable", 0),
                new XAttribute("type", a.AsSiardXmlDataType())));

        var rec = table?.Descendants(metaNs + "columns").FirstOrDefault();

        rec?.Add(columns);

        document.WriteTo(metaXmlWriter);
    }

    /// <summary>
    /// Each XmlWriter is disposed before its stream so that buffered output reaches the file.
    /// </summary>
    private void FinishXml()
    {
        xmlWriter.Dispose();
        fileStream.Dispose();
        metaXmlWriter.Dispose();
        metaFileStream.Dispose();
    }

    public async ValueTask DisposeAsync()
    {
        await Finish();
    }

    /// <summary>
    /// Resolves where external LOB files go. An absolute LobFolder is used as is, one starting with
    /// "./" is resolved against the directory of DbFile, other values for which HasContent holds go
    /// under _siard, and the rest go under _siard/content; baseFolder is then appended.
    /// </summary>
    private string CheckAndTransformLobFolder()
    {
        var dir = Path.GetDirectoryName(writerOptions.DbFile)!;
        var lobFolder = PathHelper.NormalizeFolderPath(writerOptions.LobFolder);
        string result;
        if (Uri.TryCreate(lobFolder, UriKind.RelativeOrAbsolute, out var uri) && uri.IsAbsoluteUri)
        {
            result = lobFolder;
        }
        else
        {
            var trimmed = PathHelper.TrimPathSegments(lobFolder);
            if (lobFolder.StartsWithSimple("./"))
            {
                result = Path.Combine(dir, trimmed);
            }
            else if (lobFolder.HasContent())
            {
                result = Path.Combine(dir, SIARD, trimmed);
            }
            else
            {
                result = Path.Combine(dir, SIARD, CONTENT, trimmed);
            }
        }

        var baseRoot = Path.Combine(result, baseFolder);
        return baseRoot;
    }

    /// <summary>
    /// Written inside the still-open table element, just before FinishXml closes it.
    /// </summary>
    private void WriteEnding()
    {
        xmlWriter.WriteComment($"Row count: {rowCounter}");
        xmlWriter.WriteComment($"Finished at: {DateTime.Now}");
    }
}
