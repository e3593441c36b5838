/*
 * Builds a SIARD archive from a source database in two calls that must run in order. CreateHeader
 * fills a work folder named _siard beside the target archive path with a header folder holding a
 * version file, the schema text and metadata.xml. CompressDatabase then zips that work folder into
 * the archive file and deletes the folder. The constructor derives all paths once, so both calls
 * share them. The metadata is one XDocument: local functions build its schema, table, column and
 * key elements from the target tables, while the user, server version and connection come from the
 * source database.
 */
using System;
using System.Linq;
using System.IO;
using System.IO.Compression;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Schema;

using Meta.Databases.Siard;
using MetaAdapter.Properties;

using Util.Extensions;

using Meta;
using Meta.Interfaces;
using Meta.Databases;
using Meta.Model;
using TableColumn = Meta.Model.TableColumn;
using Type = System.Type;

namespace MetaAdapter.Dbs.Siard.NativeSiardWriter
{
	public partial class SiardDatabaseWriter
	{
		/// <summary>
		/// Supplies the database name, server version, user, connection text and original column
		/// types written into the metadata.
		/// </summary>
		readonly IDatabase _sourceDb;
		readonly string _producer;
		readonly string _databasePath;
		/// <summary>
		/// Normalized, then given a trailing slash; it reaches the metadata only when it looks like
		/// a URL.
		/// </summary>
		readonly string _lobFolder;
		readonly SiardVersion _version;
		readonly string _versionName;
		/// <summary>
		/// Everything in this folder becomes the zip's content, and the whole folder is deleted
		/// after compression.
		/// </summary>
		readonly string _workFolder;
		readonly string _headerFolder;
		readonly string _schemaPath;
		readonly string _metadataPath;
		readonly string _versionPath;


		/// <summary>
		/// Throws ArgumentNullException when the target has no database path, before any path is
		/// derived. For example, a target "C:\arc\db.siard" gives the work folder "C:\arc\_siard"
		/// and the metadata path "C:\arc\_siard\header\metadata.xml".
		/// </summary>
		public SiardDatabaseWriter(IDatabase sourceDb, SiardDatabase targetDb, string producer)
		{
			_sourceDb = sourceDb;
			TargetDb = targetDb;
			_producer = producer;

			ArgumentNullException.ThrowIfNull(targetDb.Info.Database);

			_databasePath = targetDb.Info.Database;
			var folder = Path.GetDirectoryName(_databasePath);
			_lobFolder = PathHelper.NormalizeFolderPath(targetDb.Info.SiardInfo.LobFolder) + "/";
			_workFolder = Path.Combine(folder, "_siard");
			_headerFolder = Path.Combine(_workFolder, "header");
			_versionPath = Path.Combine(_headerFolder, "version");
			_schemaPath = Path.Combine(_headerFolder, "database.xsd");
			_metadataPath = Path.Combine(_headerFolder, "metadata.xml");

			_version = targetDb.Info.SiardInfo.Version;
			// This text names both the content subfolder created by CreateHeader and the version
			// attribute on the metadata root.
			_versionName = _version.ToEnumMember();
		}


		internal static readonly XNamespace SiardNamespace = "http://www.bar.admin.ch/xmlns/siard/2/siard.xsd";
		/// <summary>
		/// CheckCharacters makes writing fail on characters that are invalid in XML instead of
		/// emitting them, and WriteEndDocumentOnClose closes any open elements when the writer is
		/// disposed.
		/// </summary>
		private static readonly XmlWriterSettings XmlSettings = new XmlWriterSettings() { Indent = true, IndentChars = ("  "), NamespaceHandling = NamespaceHandling.OmitDuplicates, CheckCharacters = true, Encoding = System.Text.Encoding.UTF8, WriteEndDocumentOnClose = true };

		/// <summary>
		/// CreateDirectory also creates the missing intermediate folders and does nothing if they
		/// already exist. This must run before CompressDatabase, which zips whatever the work
		/// folder holds.
		/// </summary>
		public void CreateHeader()
		{
			Directory.CreateDirectory(Path.Combine(_headerFolder, "content", _versionName));

			WriteVersionFile();
			WriteSchemaFile();
			WriteMetadata();

		}

		private void WriteVersionFile()
		{
			// Only V10 maps to "1.0"; every other version value writes "2.1".
			string versionText = _version == SiardVersion.V10 ? "1.0" : "2.1";
			File.WriteAllText(_versionPath, versionText, System.Text.Encoding.UTF8);
		}

		private void WriteSchemaFile() //database.xsd
		{
			// As with the version file, every version other than V10 gets the second schema text.
			string text = _version == SiardVersion.V10 ? Resources.SiardDb : Resources.SiardDb20;
			File.WriteAllText(_schemaPath, text, System.Text.Encoding.UTF8);
		}

		private void WriteMetadata()
		{
			using var stream = new FileStream(_metadataPath, FileMode.Create, FileAccess.Write, FileShare.None);
			using var xw = XmlWriter.Create(stream, XmlSettings);
			XNamespace ns = "urn:org:cream:ns:data:siard:2.1:ext:tocDir";
			XNamespace schemaLocation = StringResolver.GetString(1332407103);
			// Cast throws InvalidCastException if any target table is not a SiardTable.
			var tables = TargetDb.Tables.Cast<SiardTable>().ToArray();
			// The archive needs at least one table, and each table needs a schema and at least one
			// column; any failure throws before XML is written.
			if (tables.Length == 0)
			{
				throw new InvalidOperationException("No target SIARD tables configured.");
			}

			if (tables.Any(a => a.Schema == null))
			{
				throw new InvalidOperationException("Missing schema assignment when writing siard archive!");
			}

			if (tables.Any(a => a.Columns.Length == 0))
			{
				throw new InvalidOperationException("Missing column assignment when writing siard archive!");
			}

			// Given the check above, the HasItems filter keeps every table. Distinct removes
			// schemas shared by several tables, and the schemas are ordered by folder. The Select
			// is deferred and runs when the schemas element consumes it.
			var schemas = tables.Where(a => a.Columns.HasItems()).Select(a => a.Schema).Distinct().OrderBy(a => a.Folder).Select(BuildSchemaElement);

			string userName = GetDatabaseUser(_sourceDb);
			string nativeVersion = GetServerVersion(_sourceDb);
			string connectionString = GetConnectionString(_sourceDb);
			var userElement = new XElement(ns + XmlConvert.EncodeLocalName(StringResolver.GetString(1332269049)), new XElement(ns + "name", userName));

			// XElement skips null content, so lobFolder appears only for URL-like folders. The two
			// comments carry the table count and the summed rows; a table with null Records counts
			// as 0, so tables with 10, null and 5 records give 15.
			XNamespace xsi = XmlSchema.InstanceNamespace;
			var xroot = new XDocument(new XElement(ns + "siardArchive", new XAttribute(XNamespace.Xmlns + "xsi", xsi), new XAttribute(xsi + "schemaLocation", schemaLocation), new XAttribute("version", _versionName), new XComment($"{StringResolver.GetString(1332406471)}{tables.Count(a => a.Columns.HasItems())}"),
				new XComment($"{StringResolver.GetString(1332406508)}{tables.Sum(a => System.Convert.ToDecimal(a.Records.GetValueOrDefault())).ToString(StringResolver.GetString(1332406527))}"),
				new XElement(ns + "dbname", $"{_sourceDb.Name}"), new XElement(ns + "description", TargetDb.Info.SiardInfo.Description), new XElement(ns + "archiver", TargetDb.Info.SiardInfo.Archiver), new XElement(ns + "archiverContact", TargetDb.Info.SiardInfo.ArchiverContact), new XElement(ns + "dataOwner", TargetDb.Info.SiardInfo.DataOwner), new XElement(ns + "dataOriginTimespan", TargetDb.Info.SiardInfo.DataOriginTimespan), PathHelper.IsUrlLike(_lobFolder) ? new XElement(ns + "lobFolder", _lobFolder) : null,
				new XElement(ns + "producerApplication", _producer), new XElement(ns + "archivalDate", DateTime.Today.ToString("yyyy-MM-dd")), new XElement(ns + "clientMachine", Environment.MachineName ?? string.Empty), new XElement(ns + "databaseProduct", nativeVersion ?? string.Empty), new XElement(ns + "connection", connectionString ?? string.Empty), new XElement(ns + "databaseUser", userName ?? string.Empty), new XElement(ns + "schemas", schemas),
				new XElement(ns + "contentTimestamp", userElement)));

			// Using-declarations dispose in reverse order, so the writer flushes and ends the
			// document before the stream closes.
			xroot.WriteTo(xw);

			// An empty schema name falls back to the source database name. A table is listed under
			// a schema when its Schema == this schema.
			XElement BuildSchemaElement(SiardSchema schema)
			{
				return new XElement(ns + "schema",
					new XElement(ns + "name", !schema.Name.IsEmpty() ? schema.Name : _sourceDb.Name.Name),
					new XElement(ns + "folder", schema.Folder),
					new XElement(ns + "tables", tables.Where(table => table.Schema == schema && table.Columns.HasItems()).OrderBy(table => table.Folder).Select(table => BuildTableElement(schema, table))));
			}

			// Null parts such as a missing primary key, foreign keys, candidate keys or checks are
			// left out. Foreign keys without a foreign table name or columns are filtered out, so
			// foreignKeys can be present yet empty. A missing record count writes rows as 0.
			XElement BuildTableElement(SiardSchema schema, SiardTable table)
			{
				return new XElement(ns + "table",
					new XElement(ns + "name", table.Name.Name),
					new XElement(ns + "folder", table.Folder),
					new XElement(ns + "description", SiardEngine.SanitizeXmlValue(table.Comment, null)),
					new XComment(StringResolver.GetString(1332444165) + schema.Folder + "/" + table.Folder),
					new XComment($"Table: {table.Name}"),
					new XElement(ns + "columns", table.Columns.Cast<SiardColumn>().Select(column => BuildColumnElement(table, column))),
					table.PrimaryKey == null ? null : new XElement(ns + "primaryKey", new XElement(ns + "name", table.PrimaryKey.Name), (table.PrimaryKey?.Columns).NullToEmpty().Select(column => new XElement(ns + "column", column.Name))),
					!table.ForeignKeys.AnySimple() ? null : new XElement(ns + "foreignKeys", table.ForeignKeys.Where(constraint => constraint.ForeignTableName != null && constraint.Columns.HasItems()).Select(BuildForeignKeyElement)),
					!table.CandidateKeys.AnySimple() ? null : new XElement(ns + "candidateKeys", table.CandidateKeys.Select(index => new XElement(ns + "candidateKey", new XElement(ns + "name", index.Name), index.Columns.Select(column => new XElement(ns + "column", column.Name))))),
					!table.CheckConstraints.AnySimple() ? null : new XElement(ns + "checks", table.CheckConstraints.Select(constraint => new XElement(ns + "check", new XElement(ns + "name", constraint.Name), new XElement(ns + "condition", constraint.Definition)))),
					new XElement(ns + "rows", table.Records.GetValueOrDefault()));
			}

			// lobFolder is written only when the column has one and always ends in a single slash.
			// nullable is the inverse of NotNull. The description is left out only for a null
			// comment; an empty comment still writes the element.
			XElement BuildColumnElement(SiardTable table, SiardColumn column)
			{
				return new XElement(ns + "column",
					new XElement(ns + "name", column.Name),
					column.LobFolder.HasContent() ? new XElement(ns + "lobFolder", EnsureTrailingSlash(column.LobFolder)) : null,
					new XElement(ns + "type", ColumnExtensions.GetColumnTypeName(column)),
					new XElement(ns + "typeOriginal", ColumnExtensions.GetOriginalTypeName(column, _sourceDb, table)),
					new XElement(ns + "nullable", !column.NotNull),
					column.Comment != null ? new XElement(ns + "description", SiardEngine.SanitizeXmlValue(column.Comment, null)) : null);
			}

			// When the referenced table has no parent, the source database name stands in as its
			// schema. An action whose text is empty or whitespace is replaced by a fixed resolver
			// string, then trimmed.
			XElement BuildForeignKeyElement(Constraint constraint)
			{
				return new XElement(ns + "foreignKey",
					new XElement(ns + "name", constraint.Name),
					new XElement(ns + "referencedSchema", constraint.ForeignTableName.HasParent() ? constraint.ForeignTableName.Parent : _sourceDb.Name.Name),
					new XElement(ns + "referencedTable", constraint.ForeignTableName.Name),
					constraint.Columns.Select(column => new XElement(ns + "reference", new XElement(ns + "column", column), new XElement(ns + "referenced", constraint.ReferencedColumn(column)))),
					new XElement(ns + "deleteAction", Constraint.StrForeignKeyAction(Constraint.ForeignKeyActionType.None, constraint.DeleteAction).IfEmptyOrWhitespace(StringResolver.GetString(1332272675)).Trim()),
					new XElement(ns + "updateAction", Constraint.StrForeignKeyAction(Constraint.ForeignKeyActionType.None, constraint.UpdateAction).IfEmptyOrWhitespace(StringResolver.GetString(1332272675)).Trim()));
			}
		}

		/// <summary>
		/// "a/b//" becomes "a/b/", and null becomes "/".
		/// </summary>
		private static string EnsureTrailingSlash(string a)
		{
			return a?.TrimEnd('/') + "/";
		}

		/// <summary>
		/// File- and folder-based engines report their database path; all others report the
		/// server's native connection string, or empty when there is no server or connection.
		/// </summary>
		private static string GetConnectionString(IDatabase a)
		{
			return a.Engine.Type.ToEngineKind() switch
			{
				EngineKind.FileBased => a.Info.Database,
				EngineKind.FolderBased => a.Info.Database,
				_ => a.ParentServer?.Connection?.NativeConnectionString ?? string.Empty
			};
		}


		/// <summary>
		/// Trailing whitespace is trimmed. A blank version falls back to the server description,
		/// and to empty when there is no parent server.
		/// </summary>
		private static string GetServerVersion(IDatabase a)
		{
			var nativeVersion = a.ParentServer?.NativeVersion?.TrimEnd();
			if (nativeVersion.IsNullOrWhiteSpace())
			{
				nativeVersion = a.ParentServer?.Description ?? string.Empty;
			}
			return nativeVersion;
		}
		
		private static string GetDatabaseUser(IDatabase a)
		{
			string username = a.ParentServer?.Connection?.ConnectionInfo?.Username;
			switch (a.Engine.Type)
			{
				case EngineType.SqlAzure:
				case EngineType.SQLCE:
				case EngineType.SQLServer:
				case EngineType.AzureSqlHyperscale:
					username = (a.ParentServer?.Connection?.ConnectionInfo?.SqlServerAuthenticationType is SqlServerAuthenticationType.Default or SqlServerAuthenticationType.AadIntegrated) ? $"{Environment.UserDomainName}\\{Environment.UserName}" : a.ParentServer?.Connection?.ConnectionInfo?.Username;
					break;
				default:
					if (username.IsNullOrWhiteSpace())
					{
						username = $"{Environment.UserDomainName}\\{Environment.UserName}";
					}
					break;
			}
			if (username.IsNullOrWhiteSpace())
			{
				username = string.Empty;
			}
			return username;
		}

		/// <summary>
		/// File.Delete does nothing when the archive is absent. An unknown level maps to no
		/// compression. Passing false for the base directory puts header at the zip root, as in
		/// "header/metadata.xml". The work folder is then deleted recursively.
		/// </summary>
		public void CompressDatabase()
		{
			File.Delete(_databasePath);

			var compressionLevel = TargetDb.Info.SiardInfo.SiardCompressionLevel switch
			{
				SiardCompressionLevel.NoCompression => CompressionLevel.NoCompression,
				SiardCompressionLevel.Optimal       => CompressionLevel.Optimal,
				SiardCompressionLevel.Fastest       => CompressionLevel.Fastest,
				_                                   => CompressionLevel.NoCompression
			};

			ZipFile.CreateFromDirectory(_workFolder, _databasePath, compressionLevel, false);
			Directory.Delete(_workFolder, true);
		}
	}
}
