/*
 * Exports database objects to SQL script files. When source databases are given, each one is first
 * mapped in parallel: schemas, user data types, sequences and tables, plus functions, views and
 * procedures for parsing databases, get a definition and a mapped definition for the target
 * engine, with casing applied and replication scripts interpolated. Generation then writes one
 * file per object kind with the original definitions and, in separate-directory mode, a second
 * file with the mapped ones. Mapping must finish before generation, because the writers read
 * DefinitionMapped. Files left empty are deleted when their writer closes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Util.Extensions;
using Util.Helpers;

internal static class DatabaseScriptExporter
{
	internal static async Task<Util.ResultTuple> ExportScriptsAsync(IDatabase[] databases, IDatabase targetDatabase, CasingMode casingMode, bool generateFiles, ReplicationTable[] mappings, string outputDir, string outputName)
	{
		// The presence of source databases selects separate-directory mode. With none, only the
		// target database is exported, no mapping runs and no mapped files are written.
		bool useSeparateDirectories = databases is { Length: > 0 };

		// Map identifiers to/from source/target databases based on schema mappings
		if (useSeparateDirectories)
		{
			databases.ForEachParallel(database =>
			{
				DatabaseMapSchemas(database, targetDatabase, casingMode, mappings, outputName);
			});
		}

		if (generateFiles)
		{
			if (useSeparateDirectories)
			{
				// Each source database is written concurrently, always with the target engine
				// type, so mapped output is formatted for the target.
				await databases.ForEachParallelAsync(database => Generate(database, outputDir, targetDatabase.Engine.Type, useSeparateDirectories));
			}
			else
			{
				await Generate(targetDatabase, outputDir, targetDatabase.Engine.Type, useSeparateDirectories);
			}
		}

		return Util.ResultTuple.Success;
	}

	/// <summary>
	/// databaseName receives the export's output name and is used only for schema name mapping.
	/// </summary>
	private static void DatabaseMapSchemas(IDatabase database, IDatabase targetDatabase,
		CasingMode casingMode, ReplicationTable[] mappings, string databaseName)
	{
		// Every mapped definition is cleared first, so an object with no match, or whose mapping
		// throws, ends with a null mapped definition.
		database.DatabaseObjects.ForEach(table => table.DefinitionMapped = null);
		MapObjects(database.Schemas);
		MapObjects(database.UserDataTypes);
		MapObjects(database.Sequences);
		MapObjects(database.Tables);
		if (database is IParsingDatabase pdb)
		{
			MapObjects(pdb.Functions);
			MapObjects(pdb.Views);
			MapObjects(pdb.Procedures);
		}
		return;

		void MapObjects(IEnumerable<IDatabaseObject> dbObjects)
		{
			// Unnamed objects are dropped and the rest sorted by uppercased name. Each object is
			// mapped on its own, so this order does not change any result.
			dbObjects = dbObjects
				.Where(s => !s.Name.IsEmpty())
				.OrderBy(@do => @do.Name.Uppercased())
				.ToArray();

			foreach (IDatabaseObject dbObj in dbObjects)
			{
				try
				{
					switch (dbObj)
					{
						// Tables and views get a mapped definition only from the replication
						// script whose object name equals theirs, qualified with the source
						// database alias. Their original Definition is left untouched.
						case Table or View:
							{
								// match the script info to the db object
								ReplicationTable? scriptInfo = mappings.FirstOrDefault(fd => fd.GetSourceName() == dbObj.Name.WithDatabaseAlias(database.Name.DatabaseAlias));
								if (scriptInfo == null)
								{
									continue;
								}

								// the script definition interpolated
								dbObj.DefinitionMapped = scriptInfo
									.GetSourceSchema(targetDatabase, scriptInfo.GetTargetName());
								continue;
							}
						case Schema s:
						{
							string name = s.Name.Name;
							// The source database regenerates the original schema SQL, and the
							// target database builds the mapped SQL from the cased name.
							s.Definition = database.SchemaSql(name);
						
							// apply casing to the schema name
							QualifiedName namem = Meta.Helper.SchemaMappedName(new(name, ResourceStrings.GetString(-1948841240)), database, targetDatabase, databaseName, string.Empty, string.Empty);
							// The cased name is taken from the parent part of the mapped qualified
							// name.
							string name2 = targetDatabase.ApplyCasing(namem.Parent, false, casingMode);
							s.DefinitionMapped = targetDatabase.SchemaSql(name2);
							continue;
						}
						case UserDataType udt:
						{
							udt.Definition = database.UserDataTypeDdlCreate(udt);
							
							// if the target engine supports user-defined data types, apply casing to the name
							if (targetDatabase.SupportsUserDataTypes)
							{
								QualifiedName name = targetDatabase.ApplyCasing(udt.Name, casingMode);
								udt.DefinitionMapped = targetDatabase.UserDataTypeDdlCreate(udt, name);
							}
							else
							{
								// This message becomes the mapped text, so it is written into the
								// mapped file in place of DDL.
								udt.DefinitionMapped = $"User-defined data types are not supported in {targetDatabase.Engine.Name}.";
							}
							
							continue;
						}
						default:
							continue;
					}
				}
				catch (Exception ex)
				{
					// A failure on one object is logged, and mapping continues with the next one.
					Util.Helper.DebugLog(ex, null, ResourceStrings.GetString(-1948841298));
				}
			}
		}
	}

	private static async Task<Util.ResultTuple> Generate(IDatabase database, string? schemasDirectory, EngineType engineType, bool useSeparateDirectories)
	{
		// write the definitions of each kind of object to its own file, and the mapped definitions to a separate file if specified
		string targetDirectory = !useSeparateDirectories && schemasDirectory.HasContent()
			? schemasDirectory!
			: GetReportDirectory(database, schemasDirectory, false);
		string? substitutionsDirectory = null;
		if (useSeparateDirectories)
		{
			// Under the same root, mapped output goes to the database folder name plus a fixed
			// suffix, and that folder is not cleared again.
			substitutionsDirectory = GetReportDirectory(database, schemasDirectory, true);
		}

		try
		{
			await WriteObjectsAsync(ResourceStrings.GetString(-1948841393), database.Schemas);
			await WriteObjectsAsync(ResourceStrings.GetString(-1948802517), database.UserDataTypes);
			await WriteObjectsAsync(ResourceStrings.GetString(-1948841347), database.Sequences);
			await WriteObjectsAsync(ResourceStrings.GetString(-1948804664), database.Tables);

			if (database is IParsingDatabase pdb)
			{
				await WriteObjectsAsync(ResourceStrings.GetString(-1948841363), pdb.Functions);
				await WriteObjectsAsync(ResourceStrings.GetString(-1948841443), pdb.Views);
				await WriteObjectsAsync(ResourceStrings.GetString(-1948841455), pdb.Procedures);
			}

			return Util.ResultTuple.Success;
		}
		catch (Exception ex)
		{
			Util.Helper.DebugLog(ex, null, ResourceStrings.GetString(-1948841470));
			return Util.ResultTuple.Failure(ex, ResourceStrings.GetString(-1948841470));
		}

		async Task WriteObjectsAsync(string baseName, IEnumerable<IDatabaseObject> objects)
		{
			IDatabaseObject[] dbObjs = objects
				.Where(s => s.Name.Name.HasContent())
				.OrderBy(@do => @do.Name.Uppercased())
				.ToArray();

			// No file is created for a kind that has no named objects.
			if (dbObjs.Length == 0)
			{
				return;
			}

			string filePath = Path.Combine(targetDirectory, baseName + ResourceStrings.GetString(-1948841309));
			string? substitutionsPath = substitutionsDirectory != null
				? Path.Combine(substitutionsDirectory, baseName + ResourceStrings.GetString(-1948841309))
				: null;

			await using StreamWriter writer = new(filePath);
			await using StreamWriter? writer2 = substitutionsPath != null
				? new StreamWriter(substitutionsPath)
				: null;

			foreach (IDatabaseObject dbObj in dbObjs)
			{
				await writer.WriteLineAsync(dbObj.Definition);

				// Without separate directories, writer2 is null, so only original definitions are
				// written.
				if (!useSeparateDirectories)
				{
					continue;
				}

				// SQL Server engines get a batch separator after each object except schemas
				string? definition = engineType.IsSqlServerEngine() && dbObj is not Schema && dbObj.DefinitionMapped.HasContent()
					? dbObj.DefinitionMapped + Environment.NewLine + "GO" + Environment.NewLine
					: dbObj.DefinitionMapped;
				if (!definition.HasContent())
				{
					continue;
				}

				await writer2!.WriteLineAsync(definition);
			}

			await CloseWriterAsync(writer, filePath);
			// Each file that received nothing is deleted on close.
			await CloseWriterAsync(writer2!, substitutionsPath!);
		}
	}

	private static string GetReportDirectory(IDatabase database, string? schemasDirectory, bool allowOverwrites)
	{
		// A non-empty directory is used as the root, and nothing under it is cleared.
		// Otherwise create a temporary directory structure to save the results
		string resultsDirectory = schemasDirectory.HasContent()
			? schemasDirectory!
			: Path.Combine(FileHelper.TempDirApp, ResourceStrings.GetString(-1948782902));

		// name the subdirectory based on the name of the source database
		string rfolder = database.Name.DatabaseAlias.HasContent() ? database.Name.DatabaseAlias : database.Name.Name;
		rfolder = FileHelper.SanitizeFilename(rfolder);
		// Only the call for original definitions clears this database's folders under the
		// temporary root before its subfolder is created.
		if (!allowOverwrites && !schemasDirectory.HasContent())
		{
			FileHelper.DirectoryTryClear(Path.Combine(resultsDirectory, rfolder));
			FileHelper.DirectoryTryClear(Path.Combine(resultsDirectory, rfolder + ResourceStrings.GetString(-1948841423)));
		}
		if (allowOverwrites)
		{
			rfolder += ResourceStrings.GetString(-1948841423);
		}

		// join all the pieces together
		resultsDirectory = Path.Combine(resultsDirectory, rfolder);

		// create the directory
		Directory.CreateDirectory(resultsDirectory);

		return resultsDirectory;
	}

	internal static async ValueTask CloseWriterAsync(StreamWriter writer, string filePath)
	{
		if (writer == null || filePath == null)
		{
			return;
		}

		await writer.FlushAsync();
		// Length is read after flushing so that buffered text counts. A file with nothing written
		// has length 0.
		bool isEmpty = writer.BaseStream.Length == 0L;
		writer.Close();

		// drop files that received no content
		if (isEmpty)
		{
			FileHelper.TryDelete(filePath);
		}
	}
}
