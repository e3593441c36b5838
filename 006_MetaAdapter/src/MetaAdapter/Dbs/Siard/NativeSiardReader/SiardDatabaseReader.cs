/*
 * Opens a zip package for reading and parses the XML entry header/metadata.xml into an element
 * tree that later lookups query. The constructor's order matters: the archive must be open before
 * the metadata entry can be read, and the metadata must be loaded before the lob folder can be
 * found. The archive stays open until Dispose.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Linq.Expressions;
using System.Xml.Linq;
using Meta;
using MetaAdapter.Dbs.Siard.NativeSiardReader;

namespace MetaAdapter.Dbs.Siard.NativeSiardReader;

public sealed class SiardDatabaseReader : IDisposable
{
    private readonly string _databaseFile;
    private ZipArchive _zipArchive;
    private readonly XElement _xDatabaseMetaData;
    private readonly string _dbLobFolder;
    private readonly string _siardFilePath;

    public SiardDatabaseReader(string databaseFile)
    {
        _databaseFile = databaseFile ?? throw new ArgumentNullException(nameof(databaseFile));
        // Holds the folder that contains the package, not the package path itself.
        _siardFilePath = Path.GetDirectoryName(_databaseFile);
        ZipArchive = GetZipArchive();
        try
        {
            _xDatabaseMetaData = GetMetadata();
            _dbLobFolder = GetLobFolder();
        }
        catch
        {
            ZipArchive.Dispose();
            throw;
        }
    }

    public ZipArchive ZipArchive
    {
        get
        {
            return _zipArchive; }
        set
        {
            _zipArchive = value;
        }
    }

    public XElement Meta
    {
        get { return _xDatabaseMetaData; }
    }

    public string DbLobFolder
    {
        get { return _dbLobFolder; }
    }

    public string SiardFilePath
    {
        get { return _siardFilePath; }
    }

    private ZipArchive GetZipArchive()
    {
        try
        {
            return ZipFile.OpenRead(_databaseFile);
        }
        catch (Exception ex)
        {
            throw new FileLoadException($"Can't open file {_databaseFile}{Environment.NewLine}{ex.Message}");
        }
    }

    private string GetLobFolder()
    { 
        const string name = "lobFolder";
        var xmlNs = this.Meta.Name.Namespace;
        // Takes the first lobFolder child of the root, in the root's namespace, and yields null
        // when there is none.
        return Meta.Elements(xmlNs + name).Select(s => s?.Value).FirstOrDefault();
    }

    public long ReadRecordCount(QualifiedName tableName)
    {
        var xmlNs = this.Meta.Name.Namespace;
        // A table matches when its name equals tableName.Name and the name of its enclosing Schema
        // equals tableName.Parent. For example, table orders under schema sales with rows 42
        // yields 42; a missing rows element or no matching table yields 0.
        return Meta.Elements(xmlNs + "schemas").Elements(xmlNs + "schema").Elements(xmlNs + "tables").Elements(xmlNs + "table")
            .Where(w =>w.Element(xmlNs + "name")?.Value == tableName.Name &&
                       w.Parent?.Parent?.Element(xmlNs + "name")?.Value == tableName.Parent)
            .Select(s => Convert.ToInt64(s.Element(xmlNs + "rows")?.Value ?? "0")).FirstOrDefault();
    }

    public XElement GetMetadata()
    {
        using var entryStream = GetSiardMetadataEntry().Open();
        using var xmlReader = DataExtensions.OpenXmlReader(entryStream);
        return XElement.Load(xmlReader);
    }

    public void Dispose()
    {
        this.ZipArchive.Dispose();
    }

    private ZipArchiveEntry GetSiardMetadataEntry()
    {
        // Tries forward-slash and then backslash entry names, so either separator is found.
        return this.ZipArchive.GetEntry("header/metadata.xml")
               ?? this.ZipArchive.GetEntry(@"header\metadata.xml")
               ?? throw new FileLoadException("Didn't found metadata.xml inside SIARD archive");
    }

}
