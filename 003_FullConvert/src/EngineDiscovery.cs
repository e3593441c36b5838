/*
 * Finds which database engine dropped or picked files belong to (EngineSelectionViewModel's file
 * detection), by their extensions: the first file whose extension names a file-based engine decides.
 * The answer says what was found and gives the connection to open: the file itself, or its folder for
 * the engines that read a folder of files (CSV, JSON, Parquet).
 */
using System.IO;
using Meta;

public sealed class EngineDiscovery {
	private static readonly Dictionary<string, EngineType> EnginesByExtension = new(StringComparer.OrdinalIgnoreCase) {
		[".mdb"] = EngineType.Access, [".accdb"] = EngineType.Access,
		[".sqlite"] = EngineType.SQLite, [".sqlite3"] = EngineType.SQLite, [".db3"] = EngineType.SQLite,
		[".sdf"] = EngineType.SQLCE, [".fdb"] = EngineType.Firebird, [".gdb"] = EngineType.Interbase,
		[".dbf"] = EngineType.DBF, [".dbc"] = EngineType.FoxPro, [".xls"] = EngineType.Excel, [".xlsx"] = EngineType.Excel,
		[".csv"] = EngineType.CSV, [".json"] = EngineType.Json, [".parquet"] = EngineType.Parquet,
		[".siard"] = EngineType.Siard, [".vdb6"] = EngineType.VistaDB, [".add"] = EngineType.Advantage,
	};

	private static readonly HashSet<EngineType> FolderEngines = [EngineType.CSV, EngineType.Json, EngineType.Parquet];

	public static Task<EngineDiscoveryResult> DiscoverEnginesAsync(IEnumerable<string> paths) => Task.Run(() => {
		foreach (var path in paths) {
			if (EnginesByExtension.TryGetValue(Path.GetExtension(path), out var engine)) {
				var database = FolderEngines.Contains(engine) ? Path.GetDirectoryName(path) : path;
				return new EngineDiscoveryResult($"Detected {BaseEngine.NameFromType(engine)}: {database}", engine, database);
			}
		}
		return new EngineDiscoveryResult("No supported database file was found among the files.", null, null);
	});
}

public sealed record EngineDiscoveryResult(string Description, EngineType? DetectedEngine, string DatabasePath) {
	public bool Success() => DetectedEngine.HasValue;

	public EngineType Engine() => DetectedEngine ?? EngineType.Unknown;

	public ConnInfo FilePath() => new() { Type = Engine(), Database = DatabasePath };
}
