/*
 * Opens, builds and saves replication projects, and manages a project's source and target database
 * connections. OpenProjectAsync first tries LoadFile, which checks a four-byte header,
 * Blowfish-decrypts the rest, unzips one archive entry and hands the parsed XML to LoadOldGa or
 * LoadGab. If that yields nothing, it reads the file through the package reader: text starting
 * with '<' goes to ProcessXmlAsync, which picks one of four XML loaders from a format node, and
 * anything else is treated as JSON and applied through ApplyProjectAsync. Every loader assigns
 * project settings before connecting, because ConnectSource and ConnectTarget read them. AddTable
 * reads the first database's name comparison mode, so a source has to be connected before tables
 * are added.
 */
using Meta;
using Meta.FileStorage;
using Meta.Interfaces;
using Meta.Model;
using Org.BouncyCastle.Crypto.Engines;
using Org.BouncyCastle.Crypto.Parameters;
using ReplicationEngine;
using ReplicationEngine.Options;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.Json;
using System.Threading.Tasks;
using System.Xml;
using Util;
using Util.Extensions;
using Util.Helpers;
using Util.Json.Converters;
using Helper = Util.Helper;

/// <summary>
/// Файл проекта
/// </summary>
public sealed class ReplicationProject : ReplicationProject3
{
	public ReplicationProject()
	{

	}

	/// <summary>
	/// Root folder for per-project schema files; GetSchemaPath adds a subfolder named from the
	/// project UUID.
	/// </summary>
	private static readonly string backupsDirPath = Path.Combine(FileHelper.AppDir, StringResources.GetString(-1029260781));

	public bool SourceConnectionValid { get; set; }

	public bool TargetConnectionValid { get; set; }

	/// <summary>
	/// The loaders set the fallback name to the file path, and LoadUpdGa can replace it from a name
	/// node.
	/// </summary>
	public override string ResolveName() =>
		GetFallbackName();

	/// <summary>
	/// Project settings must be assigned first, because the command timeout is set to the value of
	/// GetParallelCount. The call then blocks until the asynchronous connect finishes.
	/// </summary>
	public void ConnectSource(ConnInfo cn)
	{
		var server = MetaAdapter.Creator.NewDatabase(cn);
		server.ParentServer.Connection.CommandTimeoutSeconds = GetProjectSettings().GetParallelCount();
		ConnectSourceAsync(server).GetAwaiter().GetResult();
	}

	public Task ConnectSourceAsync(IDatabase server)
	{
		// Clearing first makes the new server the only source database, registered under an empty
		// name.
		ClearDatabases();
		return AddDatabaseAsync(string.Empty, server);
	}

	/// <summary>
	/// Unlike the source path, this does not clear the database list; it only replaces the primary
	/// database.
	/// </summary>
	public void ConnectTarget(ConnInfo cn)
	{
		var client = MetaAdapter.Creator.NewDatabase(cn);
		client.ParentServer.Connection.CommandTimeoutSeconds = GetProjectSettings().GetParallelCount();
		AssignPrimaryDatabase(client);
	}

	/// <summary>
	/// Same as calling ConnectSource and ConnectTarget, but with databases already built, so no
	/// command timeout is changed.
	/// </summary>
	public void AssignConnections(IDatabase server, IDatabase client)
	{
		ConnectSourceAsync(server).GetAwaiter().GetResult();
		AssignPrimaryDatabase(client);
	}

	public void AssignConnectionsUnchecked(IDatabase server, IDatabase client)
	{
		// Adds the server without clearing earlier databases and without the asynchronous connect
		// used by ConnectSourceAsync.
		AddDefaultDatabase(server);
		AssignPrimaryDatabase(client);
	}

	protected async Task ApplyProjectAsync(ReplicationProject2 projectDto)
	{
		// The model has to be applied first: the new settings take their type from Type, and the
		// two lines after the options step index into the databases it created.
		await ApplyModelAsync(projectDto);
		SetProjectSettings(new ReplicationOptionsViewModel(Type));
		ReplicationOptionsViewModel.ApplyOptionData(GetProjectSettings(), projectDto.Options);
		// Indexes element zero, so ApplyModelAsync must have left at least one database; both
		// source and primary storage end up uncompressed.
		GetDatabases()[0].Info.StorageConnInfo.StorageCompression = StorageCompressionType.None;
		GetPrimaryDatabase().Info.StorageConnInfo.StorageCompression = StorageCompressionType.None;
	}

	public static async Task<ReplicationProject> OpenProjectAsync(string filePath, bool allowEmpty, IProjectOverride projectOverride)
	{
		ReplicationProject project = null;

		// Runs over the children of the document's second top-level node and reassigns the outer
		// project variable as it goes. Node order matters: the name node must come before the
		// format node, because two format branches test projectName, and every later branch
		// dereferences project.
		async Task ProcessXmlAsync(string xml)
		{
			XmlDocument document = new();
			document.LoadXml(xml);
			string projectName = null;
			// FirstChild is skipped, so the node that holds the project data is expected to follow
			// it.
			XmlNodeList nodes = document.FirstChild.NextSibling.ChildNodes;

			foreach (XmlNode node in nodes)
			{
				string nodeName = node.Name;
				if (nodeName == StringResources.GetString(-1029261128))
				{
					projectName = node.InnerText;
					// Any name outside the three accepted ones clears the project; the loop still
					// continues with the remaining nodes.
					if (projectName != StringResources.GetString(-1029260514) &&
						projectName != StringResources.GetString(-1029260536) &&
						projectName != StringResources.GetString(-1029260485))
					{
						project = null;
					}
				}
				else if (nodeName == StringResources.GetString(-1029261134))
				{
					string format = node.InnerText;
					if (format == StringResources.GetString(-1029260501))
					{
						project = LoadOldGa(nodes, filePath);
					}
					else if (format == StringResources.GetString(-1029260509))
					{
						project = LoadGab(nodes, filePath);
					}
					else if (format == StringResources.GetString(-1029260453))
					{
						// This format is loaded only for the third accepted name; with any other
						// name the project is left as it was.
						if (projectName == StringResources.GetString(-1029260485))
						{
							project = LoadUpdGa(nodes, filePath, null);
						}
					}
					else if (format == StringResources.GetString(-1029260461) &&
						projectName == StringResources.GetString(-1029260536))
					{
						project = ParseProjectFormat(nodes, filePath, projectOverride);
					}
					else
					{
						// An unrecognised format stops loading; the outer catch logs the exception
						// and rethrows it.
						throw new ArgumentException(StringResources.GetString(-1029260469));
					}
				}
				else if (nodeName == StringResources.GetString(-1029257471))
				{
					project.GetProjectSettings().SetProjectType(node.InnerText.ToEnum<ReplicationProjectType>());
					// A CsvToDb project is dropped unless the caller allows that, and
					// OpenProjectAsync then returns null.
					if (project.Type == ReplicationProjectType.CsvToDb && !allowEmpty)
					{
						project = null;
					}
				}
				else if (nodeName == StringResources.GetString(-1029249978))
				{
					project.Description = node.InnerText;
				}
				else if (nodeName == StringResources.GetString(-1029261106))
				{
					// Settings are rebuilt for the project's current type, so a type node has to
					// come before this node to have any effect.
					project.SetProjectSettings(new ReplicationOptionsViewModel(project.Type));
					project.GetProjectSettings().Model.ReadXml(node, projectOverride);
					// An override wins when it is flagged; otherwise the stored mapping is cleaned
					// with two fixed text replacements.
					project.GetProjectSettings().SetSchemaMapping((projectOverride?.SchemaMappingOverridden ?? false)
						? projectOverride.SchemaMapping
						: project.GetProjectSettings().GetSchemaMapping()
							.Replace(StringResources.GetString(-1029260444), string.Empty)
							.Replace(StringResources.GetString(-1029260399), StringResources.GetString(-1029261271)));
				}
				else if (nodeName == StringResources.GetString(-1029261060))
				{
					// Any exception from reading or connecting is discarded, and the project
					// simply has no source.
					try
					{
						project.ConnectSource(ConnInfo.ReadOldXml(node, projectOverride, false));
					}
					catch { }
				}
				else if (nodeName == StringResources.GetString(-1029261092))
				{
					// Name children set the label for the connection children that follow them, so
					// pairing follows document order; a connection that comes before any name is
					// added with a null name.
					project.ClearDatabases();
					string databaseName = null;
					foreach (XmlNode child in node.ChildNodes)
					{
						string childName = child.Name;
						if (childName == StringResources.GetString(-1029260406))
						{
							// The label remains in effect for every later connection until another
							// name child replaces it.
							databaseName = child.InnerText;
						}
						else if (childName == StringResources.GetString(-1029248844))
						{
							ConnInfo info = ConnInfo.ReadOldXml(child, projectOverride, false);
							IDatabase database = MetaAdapter.Creator.NewDatabase(info);
							try
							{
								await project.AddDatabaseAsync(databaseName, database);
							}
							catch { }
						}
					}
				}
				else if (nodeName == StringResources.GetString(-1029261073))
				{
					// There is no try here, so a target failure goes to the outer catch, is logged
					// and then rethrown.
					ConnInfo target = ConnInfo.ReadOldXml(node, projectOverride, true);
					project.ConnectTarget(target);
				}
				else if (nodeName == StringResources.GetString(-1029256996))
				{
					// The try wraps the whole loop, so the first table that fails ends table
					// loading for this node; tables added before it are kept.
					try
					{
						foreach (XmlNode table in node.ChildNodes)
						{
							TableReplicationConfig config = TableReplicationConfig.ParseTableConfig(project.Type, table);
							project.AddTable(config, project.GetFirstDatabase().NameComparisonMode);
						}
					}
					catch { }
				}
			}
		}

		if (!File.Exists(filePath))
		{
			// The message is built from two resource strings placed around the path.
			throw new FileNotFoundException(StringResources.GetString(-1029260354) + filePath + StringResources.GetString(-1029260379));
		}

		try
		{
			// LoadFile handles only the two encrypted header types. A non-null result is returned
			// unchanged and skips the override step.
			project = LoadFile(filePath);
			if (project != null)
			{
				return project;
			}

			// Baseline for the package path: ID zero, an empty UUID and the file path as its name.
			ReplicationProject emptyProject = new();
			emptyProject.SetFallbackName(filePath);
			emptyProject.SetProjectId(0);
			emptyProject.SetProjectUuid(Guid.Empty);
			project = emptyProject;

			// The same helper bytes are passed to Save, so reading and writing use the same value.
			string content = await DravaTecProject.FromFile(filePath, pkgHelper);

			// Empty or whitespace content counts as a failed load and goes through the
			// log-and-rethrow path.
			if (content.IsNullOrWhiteSpace()) throw new Exception(StringResources.GetString(-1029260330));
			if (content.StartsWithSimple('<'))
			{
				await ProcessXmlAsync(content);
			}
			else
			{
				// The JSON path deserialises with the same options as CreateJsonOptions, so
				// property names are matched case-insensitively.
				var projectData = JsonSerializer.Deserialize<ReplicationProject2>(content, CreateJsonOptions());
				await project.ApplyProjectAsync(projectData);
				// A project whose stored ID is empty is written straight back to the same path
				// after it is applied.
				if (projectData.Id == Guid.Empty)
				{
					project.Save(filePath);
				}

				(projectOverride as ProjectOverrides)?.ApplyOverrides(project);
			}
		}
		catch (Exception ex)
		{
			Helper.DebugLog(ex, null, StringResources.GetString(-1029260770));
			// A bare throw keeps the original stack trace after the log entry is written.
			throw;
		}

		return project;
	}

	/// <summary>
	/// This is a property, so it fetches the resource again on every access instead of caching it.
	/// </summary>
	private static byte[] pkgHelper =>
		(byte[])ResourceLoader.GetSharedInstance().okn(ResourceLoader.LoadResourceStream(), "", null);

	public void Save(string path)
	{
		// Writes with a fixed project name, a fixed format and the same helper bytes used when
		// reading.
		Save(path, StringResources.GetString(-1029260514), StringResources.GetString(-1029260453), pkgHelper);
	}

	/// <summary>
	/// Returns null when the file is missing, when the header is not recognised, or when the chosen
	/// loader rejects the version. The first header type goes to LoadOldGa and the other recognised
	/// one to LoadGab.
	/// </summary>
	private static ReplicationProject LoadFile(string path)
	{
		if (!File.Exists(path)) return null;
		var (type, xd) = ReadProjectXml(path);
		if (type == null) return null;

		var xnl = xd.FirstChild.NextSibling.ChildNodes;
		ReplicationProject res = type == StringResources.GetString(-1029260793)
			? LoadOldGa(xnl, path)
			: LoadGab(xnl, path);
		if (res == null) return null;
		res.SetFallbackName(path);
		return res;
	}

	/// <summary>
	/// Files shorter than four bytes throw. The four header bytes are read as ASCII and compared
	/// with two known values. For a match, everything after the header is decrypted, one named zip
	/// entry is extracted and read as UTF-8 XML. Any other header returns (null, null), and the
	/// caller treats that as "not this format".
	/// </summary>
	protected static (string type, XmlDocument xd) ReadProjectXml(string path)
	{
		byte[] sourceBytes = File.ReadAllBytes(path);
		if (sourceBytes.Length < 4) throw new Exception(StringResources.GetString(-1029260744));
		// For a file of 4 + 16 bytes, [..4] takes bytes 0 to 3 as the type tag and [4..] passes
		// the remaining 16 bytes to DecryptPayload.
		string type = Encoding.ASCII.GetString(sourceBytes[..4]);

		if (type == StringResources.GetString(-1029260793) || type == StringResources.GetString(-1029260708))
		{
			byte[] xmlBytes = Compressor.UnzipArchiveItem(DecryptPayload(sourceBytes[4..]), StringResources.GetString(-1029260719));
			string xmlText = Encoding.UTF8.GetString(xmlBytes);

			XmlDocument xd = new();
			xd.LoadXml(xmlText);
			return (type, xd);
		}

		// Default empty return
		return (null, null);
	}

	/// <summary>
	/// Init(false, ...) puts the Blowfish engine into decrypt mode. The key bytes come from an
	/// ASCII resource string. Each block is decrypted on its own, with no chaining and no padding
	/// removal, so the output has exactly the input length. Because every ProcessBlock call
	/// consumes a whole 8-byte block, the input length has to be a multiple of 8. For example, 24
	/// bytes take three calls, at offsets 0, 8 and 16.
	/// </summary>
	public static byte[] DecryptPayload(byte[] sourceBytes)
	{
		byte[] aesKey = Encoding.ASCII.GetBytes(StringResources.GetString(-1029260726));
		byte[] destBytes = new byte[sourceBytes.Length];

		BlowfishEngine dec = new();
		KeyParameter kp = new(aesKey);
		dec.Init(false, kp);
		for (int i = 0; i < sourceBytes.Length;)
		{
			int processBytes = dec.ProcessBlock(sourceBytes, i, destBytes, i);
			i += processBytes;
		}

		return destBytes;
	}

	/// <summary>
	/// Returns null when the version node does not match. The two connection-type nodes must come
	/// before their connection nodes: otherwise ReadConnInfo receives null, throws, and the empty
	/// catch leaves the connection unset. Table names are only collected during the loop and added
	/// afterwards, so the source connection is in place by the time AddTable needs it.
	/// </summary>
	private static ReplicationProject LoadOldGa(XmlNodeList xnl, string fileName)
	{
		ReplicationProject project = new();
		project.SetFallbackName(fileName);
		project.SetProjectSettings(new ReplicationOptionsViewModel(ReplicationProjectType.CsvToDb));
		ReplicationProject res = project;

		string xnn;
		string sourceConnType = null;
		string targetConnType = null;
		List<QualifiedName> tableNames = new();

		foreach (XmlNode xn in xnl)
		{
			xnn = xn.Name;
			if (xnn == StringResources.GetString(-1029260689))
			{
				if (xn.InnerText != StringResources.GetString(-1029260589)) return null;
			}
			else if (xnn == StringResources.GetString(-1029260643))
			{
				sourceConnType = xn.InnerText;
			}
			else if (xnn == StringResources.GetString(-1029260661))
			{
				targetConnType = xn.InnerText;
			}
			else if (xnn == StringResources.GetString(-1029260617))
			{
				try
				{
					res.ConnectSource(ReadConnInfo(xn, sourceConnType));
				}
				catch { }
			}
			else if (xnn == StringResources.GetString(-1029260630))
			{
				try
				{
					res.ConnectTarget(ReadConnInfo(xn, targetConnType));
				}
				catch { }
			}
			else if (xnn == StringResources.GetString(-1029260577))
			{
				// Takes each matching child and reads the text of its first grandchild with the
				// same name. First throws when that grandchild is missing, and nothing here
				// catches it.
				foreach (string i in from XmlNode y in xn.ChildNodes
									 where y.Name == StringResources.GetString(-1029261199)
									 let first = y.ChildNodes.OfType<XmlNode>().First(static z => z.Name == StringResources.GetString(-1029261199))
									 select first.InnerText)
				{
					tableNames.Add(QualifiedName.SqlServerParse(i));
				}
			}
		}

		foreach (QualifiedName qualifiedName in tableNames)
		{
			QualifiedName rawName;
			if (qualifiedName.Parent != null)
			{
				rawName = qualifiedName;
			}
			else
			{
				// A name without a parent takes the first connection's username in upper case; for
				// example, a user "app" gives the parent "APP". A null username stays null.
				rawName = qualifiedName.WithParent(res.FirstConnectionInfo.Username?.ToUpperInvariant());
			}
			TableReplicationConfig item = new(ReplicationProjectType.CsvToDb, rawName);
			// Every table read from this format is selected.
			item.SetIsSelected(true);
			res.AddTable(item, res.GetFirstDatabase().NameComparisonMode);
		}

		return res;
	}

	/// <summary>
	/// Same version check as LoadOldGa. Here the connection type is an attribute on the connection
	/// node itself, and tables are added inside the loop, so a source connection node has to come
	/// before the tables node.
	/// </summary>
	private static ReplicationProject LoadGab(XmlNodeList xnl, string fileName)
	{
		ReplicationProject project = new();
		project.SetFallbackName(fileName);
		project.SetProjectSettings(new ReplicationOptionsViewModel(ReplicationProjectType.CsvToDb));
		ReplicationProject res = project;

		string xnn;

		foreach (XmlNode xn in xnl)
		{
			xnn = xn.Name;

			if (xnn == StringResources.GetString(-1029260689))
			{
				if (xn.InnerText != StringResources.GetString(-1029260589))
				{
					return null;
				}
			}
			else if (xnn == StringResources.GetString(-1029260617))
			{
				try
				{
					// A missing type attribute makes .Value throw; that exception is caught here,
					// so the connection is left unset.
					res.ConnectSource(ReadConnInfo(xn, xn.Attributes?[StringResources.GetString(-1029261254)].Value));
				}
				catch { }
			}
			else if (xnn == StringResources.GetString(-1029260630))
			{
				try
				{
					res.ConnectTarget(ReadConnInfo(xn, xn.Attributes?[StringResources.GetString(-1029261254)].Value));
				}
				catch { }
			}
			else if (xnn == StringResources.GetString(-1029260603))
			{
				foreach (XmlNode p in xn.ChildNodes.OfType<XmlNode>().Where(y => y.Name == StringResources.GetString(-1029261199)))
				{
					XmlNode first =
						p.ChildNodes.OfType<XmlNode>().First(x => x.Name == StringResources.GetString(-1029261211));
					QualifiedName b = new QualifiedName(
						first.Attributes?[StringResources.GetString(-1029260552)].Value,
						first.Attributes?[StringResources.GetString(-1029260561)].Value);
					TableReplicationConfig replicateTable = new TableReplicationConfig(ReplicationProjectType.CsvToDb, b);
					// This first selection is overwritten at the end of the iteration by a direct
					// text comparison of the same attribute.
					replicateTable.SetIsSelected(p.BoolAttribute(StringResources.GetString(-1029260576)));

					if (p.BoolAttribute(StringResources.GetString(-1029262054)))
					{
						XmlNode fourth = p.ChildNodes.OfType<XmlNode>()
							.First(x => x.Name == StringResources.GetString(-1029261159));

						replicateTable.ManuallyMapped = true;
						// Manually mapped tables read their filter, target name and creation flags
						// from the child element that holds the mapping.
						replicateTable.SourceWhereClause = fourth.Attributes?[StringResources.GetString(-1029262075)].InnerText;

						replicateTable.TargetName =
							QualifiedName.SqlServerParse(fourth.Attributes?[StringResources.GetString(-1029262026)].Value);

						string c = fourth.Attributes?[StringResources.GetString(-1029262048)].Value;
						bool d = fourth.BoolAttribute(StringResources.GetString(-1029261998));
						// The stored attributes are negative flags, so both are inverted: a true
						// attribute turns creation off.
						replicateTable.CreateIndexes = !fourth.BoolAttribute(StringResources.GetString(-1029261965));
						replicateTable.CreateForeignKeys = !fourth.BoolAttribute(StringResources.GetString(-1029261924));

						// A true recreate flag drops and recreates the target table; otherwise the
						// table is expected to exist already.
						replicateTable.TableCreation = d ? TableCreation.Recreate : TableCreation.ExpectExisting;

						// Mode values are checked after the other fields are set. One value throws
						// an Exception, and anything other than the two accepted values throws
						// SwitchExpressionException; neither is caught inside this loader.
						if (c == StringResources.GetString(-1029261903))
						{
							throw new Exception(StringResources.GetString(-1029261871));
						}
						if (c != StringResources.GetString(-1029261947) && c != StringResources.GetString(-1029261917))
						{
							throw new SwitchExpressionException(c);
						}

						foreach (XmlNode o in fourth.FirstChild.ChildNodes.OfType<XmlNode>()
							.Where(e => e.Name == StringResources.GetString(-1029261179)))
						{
							// Column types are resolved for the primary database's engine, so a
							// target connection node needs to come before this one.
							CustomizedColumn customizedColumn = LoadMappedColumn(o, res.GetPrimaryDatabase().Engine);
							replicateTable.AddColumn(customizedColumn);
						}
					}

					replicateTable.SetIsSelected(p.Attributes?[StringResources.GetString(-1029260576)].Value == StringResources.GetString(-1029261849));
					res.AddTable(replicateTable, res.GetFirstDatabase().NameComparisonMode);
				}
			}
			else if (xnn == StringResources.GetString(-1029261159))
			{
				// Settings are read from this node only when its flag attribute is true; otherwise
				// the CsvToDb defaults remain.
				if (xn.BoolAttribute(StringResources.GetString(-1029262312))) res.GetProjectSettings().LoadFromXml(xn);
			}
		}

		return res;
	}

	/// <summary>
	/// Builds a mapped column from attributes. A non-empty value in one attribute throws. Flag
	/// attributes count as true only when their text equals the same constant used for selection.
	/// </summary>
	private static CustomizedColumn LoadMappedColumn(XmlNode el, IEngine engine)
	{
		CustomizedColumn column = new(el.Attributes?[StringResources.GetString(-1029260561)].Value)
		{
			Selected = el.Attributes?[StringResources.GetString(-1029260576)].Value == StringResources.GetString(-1029261849)
		};
		if (!string.IsNullOrEmpty(el.Attributes?[StringResources.GetString(-1029262321)].Value))
		{
			throw new Exception(StringResources.GetString(-1029262274));
		}
		column.TargetName = el.Attributes?[StringResources.GetString(-1029262026)].Value;
		column.TargetNotNull = el.Attributes?[StringResources.GetString(-1029262268)].Value == StringResources.GetString(-1029261849);
		column.TargetDefault = el.Attributes?[StringResources.GetString(-1029262221)].Value;
		column.TargetIncrementing = el.Attributes?[StringResources.GetString(-1029262178)].Value == StringResources.GetString(-1029261849);
		// Two substrings are removed from the type text before parsing, then the matching type
		// definition for the engine supplies the target type name.
		ColumnType columnType = TableColumn.StrToColumnType(el.Attributes?[StringResources.GetString(-1029262204)].Value
			.Replace(StringResources.GetString(-1029262158), string.Empty)
			.Replace(StringResources.GetString(-1029262166), string.Empty));
		column.TargetDataTypeName = ColumnDataTypeDef.FindDefinition(columnType, DatabaseTypes.Get(engine.Type)).Name;
		// Convert.ToInt32 returns 0 for a null string, so a missing precision or scale attribute
		// becomes 0 rather than an error.
		column.TargetPrecision = Convert.ToInt32(el.Attributes?[StringResources.GetString(-1029262174)].Value);
		column.TargetScale = Convert.ToInt32(el.Attributes?[StringResources.GetString(-1029262132)].Value);
		column.Type = CustomizedColumnType.Mapped;
		return column;
	}

	/// <summary>
	/// Starts from a default ConnInfo, and each branch copies it with a with-expression that fills
	/// only the fields its engine type uses. Every required child is looked up with First, so a
	/// missing child throws InvalidOperationException. An unknown type string throws
	/// SwitchExpressionException, and one recognised type throws NotImplementedException.
	/// </summary>
	private static ConnInfo ReadConnInfo(XmlNode el, string connType)
	{
		ConnInfo info = new ConnInfo();

		if (connType == StringResources.GetString(-1029262087))
		{
			info = info with
			{
				Type = EngineType.Access,
				Database = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261804)),
				Password = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261819)),
				AccessSysDatabase = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261766)),
				AccessSysUsername = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261791)),
				AccessSysPassword = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261744)),
			};
		}
		else if (connType == StringResources.GetString(-1029258337) || connType == StringResources.GetString(-1029261546))
		{
			info = info with
			{
				Type = EngineType.CSV,
				Database = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261697)),
				FirstRowColumns = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261710)) == StringResources.GetString(-1029261724),
			};
		}
		else if (connType == StringResources.GetString(-1029261524))
		{
			info = info with
			{
				Type = EngineType.DBF,
				Database = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261697)),
			};
		}
		else if (connType == StringResources.GetString(-1029261485))
		{
			// When the version child is present, 2007 gives Xlsx and any other number gives Xls;
			// when it is absent, Xlsx is the default.
			info = info with
			{
				Type = EngineType.Excel,
				Database = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261697)),
				FirstRowColumns = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261710)) == StringResources.GetString(-1029261724),
				ExcelVersion = XmlNodeHasChildElementWithName(el, StringResources.GetString(-1029260689))
					? XmlNodeFindChildNameValueToInt32(el, StringResources.GetString(-1029260689)) == 2007
						? ExcelVersion.Xlsx
						: ExcelVersion.Xls
					: ExcelVersion.Xlsx,
			};
		}
		else if (connType == StringResources.GetString(-1029261445) || connType == StringResources.GetString(-1029261464))
		{
			info = info with
			{
				Type = EngineType.Firebird,
				Server = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261668)),
				Database = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261677)),
				Username = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261696)),
				Password = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261819)),
				Port = XmlNodeFindChildNameValueToInt32(el, StringResources.GetString(-1029261647)),
				ClientLibrary = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261654)),
				Charset = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261608)),
			};
		}
		else if (connType == StringResources.GetString(-1029261421))
		{
			info = info with
			{
				Type = EngineType.Interbase,
				Server = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261668)),
				Database = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261677)),
				Username = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261696)),
				Password = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261819)),
				Port = XmlNodeFindChildNameValueToInt32(el, StringResources.GetString(-1029261647)),
				ClientLibrary = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261654)),
				Charset = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261608)),
			};
		}
		else if (connType == StringResources.GetString(-1029261497))
		{
			info = info with
			{
				Type = EngineType.MySQL,
				Server = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261668)),
				Database = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261677)),
				Username = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261696)),
				Password = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261819)),
				Port = XmlNodeFindChildNameValueToInt32(el, StringResources.GetString(-1029261647)),
			};
		}
		else if (connType == StringResources.GetString(-1029261509))
		{
			info = info with
			{
				Type = EngineType.ODBC,
				OdbcDsn = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261618)),
				Username = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261632)),
				Password = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261584)),
			};
		}
		else if (connType == StringResources.GetString(-1029262100))
		{
			// This branch uses its own child keys for server and port. The service key is read
			// into OracleSid, and two flag children, compared with the common true constant,
			// choose the connect type and the SID mode.
			info = info with
			{
				Type = EngineType.Oracle,
				Server = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029263076)),
				OracleSid = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261668)),
				Username = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261696)),
				Password = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261819)),
				Port = XmlNodeFindChildNameValueToInt32(el, StringResources.GetString(-1029263089)),
				OracleConnectType = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029263044)) == StringResources.GetString(-1029261849)
					? OracleConnectionType.Direct
					: OracleConnectionType.Client,
				OracleSidMode = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029263053)) == StringResources.GetString(-1029261849)
					? OracleServiceSidMode.Sid
					: OracleServiceSidMode.ServiceName,
			};
		}
		else if (connType == StringResources.GetString(-1029261389))
		{
			info = info with
			{
				Type = EngineType.Paradox,
				Database = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261697)),
			};
		}
		else if (connType == StringResources.GetString(-1029261407))
		{
			info = info with
			{
				Type = EngineType.Postgres,
				Server = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261668)),
				Database = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261677)),
				Username = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261696)),
				Password = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261819)),
				Port = XmlNodeFindChildNameValueToInt32(el, StringResources.GetString(-1029261647)),
			};
		}
		else if (connType == StringResources.GetString(-1029261437) || connType == StringResources.GetString(-1029261360))
		{
			// One branch serves two type strings, and the first string picks SQLServer. Windows
			// authentication is chosen when the child text equals either of two constants; any
			// other text means server authentication.
			string authentication;
			info = info with
			{
				Type = connType == StringResources.GetString(-1029261437) ? EngineType.SQLServer : EngineType.SybaseAse,
				Server = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261668)),
				Database = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261677)),
				Username = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261696)),
				Password = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261819)),
				SqlServerAuthenticationType =
					(authentication = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029263009))) == StringResources.GetString(-1029261849) ||
					authentication == StringResources.GetString(-1029261724)
						? SqlServerAuthenticationType.Windows
						: SqlServerAuthenticationType.SqlServer,
				Port = XmlNodeFindChildNameValueToInt32(el, StringResources.GetString(-1029261647)),
			};
		}
		else if (connType == StringResources.GetString(-1029261373))
		{
			info = info with
			{
				Type = EngineType.SQLCE,
				Database = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261677)),
				Password = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261819)),
			};
		}
		else if (connType == StringResources.GetString(-1029262109))
		{
			info = info with
			{
				Type = EngineType.SQLite,
				Database = XmlNodeFindChildNameValue(el, StringResources.GetString(-1029261804)),
			};
		}
		else if (connType == StringResources.GetString(-1029261342))
		{
			throw new NotImplementedException(StringResources.GetString(-1029263038));
		}
		else
		{
			throw new SwitchExpressionException(connType);
		}

		return info;
	}

	/// <summary>
	/// Returns null unless both the name node and the format node match. Unlike ProcessXmlAsync,
	/// the options node is always cleaned by the same two replacements and never takes an override
	/// mapping. The tables node clears existing tables first, so only its last occurrence counts.
	/// </summary>
	public static ReplicationProject ParseProjectFormat(XmlNodeList xnl, string fileName, IProjectOverride argOverride)
	{
		ReplicationProject project = new();
		project.SetFallbackName(fileName);
		project.SetProjectSettings(new ReplicationOptionsViewModel(ReplicationProjectType.Conversion));
		ReplicationProject res = project;

		foreach (XmlNode xn in xnl)
		{
			string xnn = xn.Name;
			if (xnn == StringResources.GetString(-1029261128))
			{
				if (xn.InnerText != StringResources.GetString(-1029260536)) return null;
			}
			else if (xnn == StringResources.GetString(-1029261134))
			{
				if (xn.InnerText != StringResources.GetString(-1029260461)) return null;
			}
			else if (xnn == StringResources.GetString(-1029249978))
			{
				res.Description = xn.InnerText;
			}
			else if (xnn == StringResources.GetString(-1029256996))
			{
				res.ClearTables();
				foreach (XmlNode table in xn.ChildNodes)
				{
					TableReplicationConfig config = TableReplicationConfig.ParseConversionTableConfig(table);
					res.AddTable(config, res.GetFirstDatabase().NameComparisonMode);
				}
			}
			else if (xnn == StringResources.GetString(-1029261060))
			{
				try
				{
					res.ConnectSource(ConnInfo.ReadOldXml(xn, argOverride, false));
				}
				catch { }
			}
			else if (xnn == StringResources.GetString(-1029261073))
			{
				try
				{
					res.ConnectTarget(ConnInfo.ReadOldXml(xn, argOverride, true));
				}
				catch { }
			}
			else if (xnn == StringResources.GetString(-1029261106))
			{
				res.GetProjectSettings().Model.ReadXml(xn, argOverride);
				res.GetProjectSettings().SetSchemaMapping(res.GetProjectSettings().GetSchemaMapping()
					.Replace(StringResources.GetString(-1029260444), string.Empty)
					.Replace(StringResources.GetString(-1029260399), StringResources.GetString(-1029261271)));
			}
		}

		return res;
	}

	/// <summary>
	/// A version mismatch throws, with the offending value in the message, instead of returning
	/// null. Source and target use their own node names, and failures there are discarded. Two
	/// different table node kinds both add tables, but the second kind clears every table added
	/// before it. A name node replaces the file-path fallback name.
	/// </summary>
	private static ReplicationProject LoadUpdGa(XmlNodeList xnl, string fileName, IProjectOverride argOverride)
	{
		ReplicationProject project = new();
		project.SetFallbackName(fileName);
		project.SetProjectSettings(new ReplicationOptionsViewModel(ReplicationProjectType.Conversion));
		ReplicationProject res = project;

		foreach (XmlNode xn in xnl)
		{
			string xnn = xn.Name;
			if (xnn == StringResources.GetString(-1029249978))
			{
				res.Description = xn.InnerText;
			}
			else if (xnn == StringResources.GetString(-1029254665))
			{
				if (xn.InnerText != StringResources.GetString(-1029262887))
				{
					throw new Exception(
						StringResources.GetString(-1029262904) + xn.InnerText + StringResources.GetString(-1029262860)
						);
				}
			}
			else if (xnn == StringResources.GetString(-1029262975))
			{
				try
				{
					res.ConnectSource(ConnInfo.ReadOldXml(xn, argOverride, false));
				}
				catch { }
			}
			else if (xnn == StringResources.GetString(-1029262931))
			{
				try
				{
					res.ConnectTarget(ConnInfo.ReadOldXml(xn, argOverride, true));
				}
				catch { }
			}
			else if (xnn == StringResources.GetString(-1029262956))
			{
				foreach (XmlNode table in xn.ChildNodes)
				{
					TableReplicationConfig replicateTable = LoadReplicateTable(table);
					res.AddTable(replicateTable, res.GetFirstDatabase().NameComparisonMode);
				}
			}
			else if (xnn == StringResources.GetString(-1029260561))
			{
				res.SetFallbackName(xn.InnerText);
			}
			else if (xnn == StringResources.GetString(-1029256996))
			{
				res.ClearTables();
				foreach (XmlNode table in xn.ChildNodes)
				{
					TableReplicationConfig config = TableReplicationConfig.ParseConversionTableConfig(table);
					res.AddTable(config, res.GetFirstDatabase().NameComparisonMode);
				}
			}
			else if (xnn == StringResources.GetString(-1029261106))
			{
				// Options are read with a null override here, whatever the caller passed in.
				res.GetProjectSettings().Model.ReadXml(xn, null);
			}
		}

		return res;
	}

	/// <summary>
	/// Starts from a placeholder name with ManuallyMapped set to true, and each child element then
	/// overrides one field. Convert.ToBoolean accepts only "True" or "False", ignoring case, and
	/// throws on any other text. Without a custom comparison key, the table options' keys are
	/// copied from the comparison key after all children have been read.
	/// </summary>
	private static TableReplicationConfig LoadReplicateTable(XmlNode el)
	{
		if (el.Attributes == null) throw new Exception(StringResources.GetString(-1029263349));
		TableReplicationConfig replicateTable = new(ReplicationProjectType.Conversion, new QualifiedName(StringResources.GetString(-1029263322), false))
		{
			ManuallyMapped = true
		};

		foreach (XmlNode o in el.ChildNodes)
		{
			string a = o.Name;
			if (a == StringResources.GetString(-1029263279))
			{
				replicateTable.SetIsSelected(Convert.ToBoolean(o.InnerText));
			}
			else if (a == StringResources.GetString(-1029263289))
			{
				replicateTable.Name = LoadQualifiedName(o.InnerText);
			}
			else if (a == StringResources.GetString(-1029263244))
			{
				replicateTable.TargetName = LoadQualifiedName(o.InnerText);
			}
			else if (a == StringResources.GetString(-1029263221))
			{
				replicateTable.ManuallyMapped = Convert.ToBoolean(o.InnerText);
			}
			else if (a == StringResources.GetString(-1029263197))
			{
				replicateTable.UsingCustomComparisonKey = Convert.ToBoolean(o.InnerText);
			}
			else if (a == StringResources.GetString(-1029263259))
			{
				replicateTable.SourceWhereClause = o.InnerText;
			}
			else if (a == StringResources.GetString(-1029263206))
			{
				replicateTable.TargetWhereClause = o.InnerText;
			}
			else if (a == StringResources.GetString(-1029263177))
			{
				foreach (XmlNode n in o.ChildNodes)
				{
					CustomizedColumn v = LoadCustomizedColumn(n);
					replicateTable.AddColumn(v);
				}
			}
			else if (a == StringResources.GetString(-1029263150))
			{
				// Every child's text becomes one comparison key part, in document order.
				replicateTable.SetComparisonKey([.. from XmlNode m in o.ChildNodes select m.InnerText]);
			}
		}

		if (!replicateTable.UsingCustomComparisonKey)
		{
			replicateTable.GetTableOptions().Keys = replicateTable.GetComparisonKey();
		}

		return replicateTable;
	}

	/// <summary>
	/// Splits on a fixed separator and keeps the last two parts as parent and name; parts [x, y, z]
	/// give parent y and name z. Input with fewer than two parts throws IndexOutOfRangeException.
	/// </summary>
	private static QualifiedName LoadQualifiedName(string data)
	{
		string[] dataParts = data.Split(new[] { StringResources.GetString(-1029262166) }, StringSplitOptions.None);
		return new QualifiedName(dataParts[^2], dataParts[^1]);
	}

	/// <summary>
	/// Only the selection, source name and target name are read. Each name keeps just the final
	/// part of its parsed qualified name.
	/// </summary>
	private static CustomizedColumn LoadCustomizedColumn(XmlNode el)
	{
		CustomizedColumn k = new(StringResources.GetString(-1029263322));
		foreach (XmlNode element in el.ChildNodes)
		{
			string a = element.Name;
			if (a == StringResources.GetString(-1029263279))
			{
				k.Selected = Convert.ToBoolean(element.InnerText);
			}
			else if (a == StringResources.GetString(-1029263289))
			{
				k.Name = QualifiedName.SqlServerParse(element.InnerText).Name;
			}
			else if (a == StringResources.GetString(-1029263244))
			{
				k.TargetName = QualifiedName.SqlServerParse(element.InnerText).Name;
			}
		}
		return k;
	}

	private static bool XmlNodeHasChildElementWithName(XmlNode el, string name) =>
		el.ChildNodes.OfType<XmlNode>().Any(x => x.Name == name);

	/// <summary>
	/// First throws InvalidOperationException when no child has the name; callers rely on that to
	/// reject incomplete connection nodes.
	/// </summary>
	private static string XmlNodeFindChildNameValue(XmlNode el, string name)
	{
		string e = name;
		return el.ChildNodes.OfType<XmlNode>().First(x => x.Name == e).InnerText;
	}

	/// <summary>
	/// InnerText of an empty element is an empty string, so Convert.ToInt32 throws FormatException
	/// for it.
	/// </summary>
	private static int XmlNodeFindChildNameValueToInt32(XmlNode el, string name) =>
		Convert.ToInt32(XmlNodeFindChildNameValue(el, name));

	/// <summary>
	/// Every name gets a new config built for the current project type, and isManual sets its
	/// selection flag.
	/// </summary>
	public void AddTableMappings(QualifiedName[] argNames, bool isManual, IdentifierComparisonMode comparison)
	{
		foreach (QualifiedName name in argNames)
		{
			var rt = new TableReplicationConfig(Type, name);
			rt.SetIsSelected(isManual);
			TableReplicationConfig item = rt;
			AddTable(item, comparison);
		}
	}

	/// <summary>
	/// Path is backups folder, then shortened UUID, then a fixed file name, so projects with an
	/// empty UUID all share one path.
	/// </summary>
	private static string GetSchemaPath(Guid guid) =>
		Path.Combine(backupsDirPath, guid.Shortened(), StringResources.GetString(-1029263166));

	/// <summary>
	/// The base class reads and writes the model JSON through this compressed file keyed by the
	/// project UUID.
	/// </summary>
	protected override Task<string> ReadModelJsonAsync() =>
		FileHelper.LoadAndDecompressAsync(GetSchemaPath(GetProjectUuid()));

	protected override Task<ResultTuple> WriteModelJsonAsync(string data) =>
		FileHelper.CompressAndSaveAsync(GetSchemaPath(GetProjectUuid()), data);

	/// <summary>
	/// Returns a new instance on each call: camelCase names, case-insensitive reading, trailing
	/// commas allowed, indented output, and enums handled by EnumMemberConverter.
	/// </summary>
	public static JsonSerializerOptions CreateJsonOptions()
	{
		return new JsonSerializerOptions
		{
			AllowTrailingCommas = true,
			PropertyNameCaseInsensitive = true,
			WriteIndented = true,
			PropertyNamingPolicy = JsonNamingPolicy.CamelCase,
			Converters = { new EnumMemberConverter() }
		};
	}
}
