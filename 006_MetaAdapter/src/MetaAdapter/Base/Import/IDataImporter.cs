/*
 * Keeps one shared importer per engine type and runs an import against it. The static members look
 * up the importer for a database's engine, run its setup after first cleaning up every registered
 * importer, and clean up one or all of them. Each importer chooses hot or warm table scripts.
 * Process then runs the scripts from the settings in order, stopping at the first failure, and
 * writes each one to the log after masking it.
 */
using System.Diagnostics.CodeAnalysis;
using System.Text.RegularExpressions;
using Meta;
using Meta.FileStorage;
using Meta.Interfaces;
using Util;
using Util.Extensions;

namespace MetaAdapter.Base.Import;

public interface IDataImporter
{
	/// <summary>
	/// The registry, keyed by engine type and shared by every static lookup below. Each engine maps
	/// to a single importer instance.
	/// </summary>
	private static readonly Dictionary<EngineType, IDataImporter> importerCreators = new Dictionary<EngineType, IDataImporter>();
	/// <summary>
	/// Compiled, case-insensitive, with a one-second match timeout. A match that runs longer throws
	/// RegexMatchTimeoutException.
	/// </summary>
	private static readonly Regex sanitizeRegex = new Regex(StringResolver.GetString(1332240521), RegexOptions.IgnoreCase | RegexOptions.Compiled, TimeSpan.FromSeconds(1.0));
	public static Dictionary<EngineType, IDataImporter> Creators => importerCreators;

	public static bool TryNewImporter(EngineType engineType, [NotNullWhen(true)] out IDataImporter value) => Creators.TryGetValue(engineType, out value);

	/// <summary>
	/// Uses the dictionary indexer, so an engine with no registered importer throws
	/// KeyNotFoundException.
	/// </summary>
	public static IDataImporter NewImporter(IDatabase db) => Creators[db.Engine.Type];

	/// <summary>
	/// Returns null instead of throwing when the engine has no importer.
	/// </summary>
	public static IDataImporter? TryNewmporter(IDatabase db)
	{
		IDataImporter value;
		TryNewImporter(db.Engine.Type, out value);
		return value;
	}

	/// <summary>
	/// Cleans up every registered importer before setting up the one for this database's engine. An
	/// engine without an importer counts as a successful setup.
	/// </summary>
	public static async ValueTask<Result> SetupAll(IDatabase db, CancellationToken cancellation)
	{
		await CleanupAll();
		Result result = ((TryNewmporter(db) != null) ? (await NewImporter(db).Setup(db, cancellation)) : Result.Successful);
		return result;
	}

	/// <summary>
	/// DB adapter needs to perform something before proceeding with import
	/// </summary>
	/// <param name="db"></param>
	/// <param name="cancellation"></param>
	public ValueTask<Result> Setup(IDatabase db, CancellationToken cancellation)
	{
		return Result.SuccessfulValueTask;
	}

	/// <summary>
	/// With a database, only that engine's importer is cleaned up, if one exists. Without one, all
	/// registered importers are cleaned up in parallel.
	/// </summary>
	public static async ValueTask CleanupAll(IDatabase? db = null)
	{
		if (db != null)
		{
			IDataImporter? dataImporter = TryNewmporter(db);
			if (dataImporter != null)
			{
				await dataImporter.Cleanup();
			}
		}
		else
		{
			await Parallel.ForEachAsync(Creators, async delegate(KeyValuePair<EngineType, IDataImporter> x, CancellationToken _)
			{
				await x.Value.Cleanup();
			});
		}
	}

	public ValueTask Cleanup()
	{
		return ValueTask.CompletedTask;
	}

	/// <summary>
	/// Any temperature other than Warm takes the hot-table scripts.
	/// </summary>
	public string[] GetScripts(StorageTemperature temp, IDatabase db, DataImportSettings settings)
	{
		if (temp != StorageTemperature.Warm)
		{
			return GetHotTableScripts(db, settings);
		}
		return GetWarmTableScripts(db, settings);
	}

	protected string[] GetHotTableScripts(IDatabase db, DataImportSettings settings);

	protected string[] GetWarmTableScripts(IDatabase db, DataImportSettings settings);

	/// <summary>
	/// The connection of the intermediate files that the import reads, under the target's storage; pathInfix names the character-set variant.
	/// </summary>
	public ConnInfo GetIntermediateConnInfo(ConnInfo targetInfo, string pathInfix);

	/// <summary>
	/// Some importer require single script for all source (EX : bigquery)
	/// </summary>
	/// <param name="db"></param>
	/// <returns></returns>
	public bool CanIngestPerSlice(IDatabase db)
	{
		return true;
	}

	/// <summary>
	/// Null or empty scripts are returned unchanged. Otherwise every regex match is replaced, so
	/// secrets inside the script do not reach the log.
	/// </summary>
	[return: NotNullIfNotNull("script")]
	protected static string? SanitizeScriptForLog(string? script)
	{
		if (!script.HasContent())
		{
			return script;
		}
		return sanitizeRegex.Replace(script, StringResolver.GetString(1332240551));
	}

	/// <summary>
	/// An empty script list returns Successful. Otherwise the result is that of the last script
	/// run, which is the failing one if any fails.
	/// </summary>
	public async ValueTask<Result> Process(IDatabase db, DataImportSettings settings, CancellationToken cancellation)
	{
		Result result = Result.Successful;
		// SQL error reporting stays off while the scripts run and is turned back on once the loop
		// ends.
		db.ShouldReportSqlError = false;
		string[] sqlScripts = settings.SqlScripts;
		foreach (string sqlScript in sqlScripts)
		{
			// The check comes before each script, so one failure skips all later scripts.
			if (cancellation.IsCancellationRequested || result.IsFailure)
			{
				break;
			}
			// Dry runs and local storage execute nothing and count every script as a success, but
			// they are still logged.
			Result result2 = ((!db.DryRun && db.Info.StorageConnInfo.StorageType != StorageType.LocalStorage) ? (await db.ExecuteSqlSafeAsync(sqlScript).ConfigureAwait(continueOnCapturedContext: false)) : ResultTuple.Success);
			string arg = SanitizeScriptForLog(sqlScript);
			if (result2.IsSuccess)
			{
				db.Logger.LogSql(arg);
			}
			else
			{
				db.Logger.LogSqlError(arg, result2.Message);
			}
			result = result2;
		}
		db.ShouldReportSqlError = true;
		return result;
	}
}
