/*
 * Runs up to two SQL script files around a transfer by wrapping each one in a run-script work item
 * for the callbacks. ExecuteAsync picks the paths and drains the callbacks after each stage, so
 * the first script's work finishes before the second is queued.
 */
using System.IO;
using System.Threading.Tasks;
using ReplicationEngine.WorkItems;
using Util;
using Util.Extensions;

internal static class ScriptTasks
{
	/// <summary>
	/// The first script is sent with isPrimary false and the second with true. Each is skipped when
	/// its settings flag is true, both stages still drain, and the result is always Successful.
	/// </summary>
	internal static async Task<ResultTuple> ExecuteAsync(bool useAlternate, ReplicationSettings settings, ExportOptions callbacks)
	{
		bool useFailurePath = settings.GetVerboseLogging();

		if (!settings.GetMailerCertCheck())
		{
			await RunScriptAsync(useAlternate ? settings.GetPreScript() : settings.GetNotifyAddress(), isPrimary: false, useFailurePath, callbacks);
		}
		await callbacks.DrainAsync();

		if (!settings.GetMailerNotify())
		{
			await RunScriptAsync(useAlternate ? settings.GetPostScript() : settings.GetNotifySubject(), isPrimary: true, useFailurePath, callbacks);
		}
		await callbacks.DrainAsync();

		return Result.Successful;
	}

	private static async Task RunScriptAsync(string path, bool isPrimary, bool useFailurePath, ExportOptions callbacks)
	{
		// A null or blank path means no script is configured, so nothing is queued or logged.
		if (path.IsNullOrWhiteSpace())
		{
			return;
		}

		string? message = null;

		if (File.Exists(path))
		{
			// Trimmed so that a file holding only whitespace is reported as empty instead of being
			// run.
			var scriptText = (await File.ReadAllTextAsync(path))?.Trim();
			if (scriptText.HasContent())
			{
				var formatOptions = new SqlFormatOptions
				{
					IsEnabled = isPrimary,
					Format = scriptText,
					FallbackFormat = ResourceStrings.GetString(-1948841433)
								  + (isPrimary ? ResourceStrings.GetString(-1948841013) : ResourceStrings.GetString(-1948805062))
								  + ResourceStrings.GetString(-1948840968)
				};

				var workItem = new WorkItemState();
				workItem.SetWorkItemType(WorkItemType.RunScript);
				workItem.SetForeignKeyInfo(formatOptions);

				// useFailurePath comes from GetVerboseLogging and sends the item to OnImportItem
				// instead of OnExportItem.
				if (useFailurePath)
				{
					callbacks.OnImportItem(workItem);
				}
				else
				{
					callbacks.OnExportItem(workItem);
				}
			}
			else
			{
				message = ResourceStrings.GetString(-1948840983) + path + ResourceStrings.GetString(-1948841076);
			}
		}
		else
		{
			message = ResourceStrings.GetString(-1948840983) + path + ResourceStrings.GetString(-1948841026);
		}

		if (message.HasContent())
		{
			callbacks.InfoLogger(null, message);
		}
	}
}
