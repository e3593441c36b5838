/*
 * The options of a scheduled task that ApplicationViewModel.GetTaskParameters turns into console
 * arguments, written from that caller.
 */
using Util;

namespace FullConvert.ViewModels;

/// <summary>
/// What ApplicationViewModel.GetTaskParameters turns into console arguments; a blank file name leaves
/// its argument out.
/// </summary>
public class ScheduleOptions
{
    public LogSavingStrategy LogSavingStrategy { get; set; }

    public string ProjectSources { get; set; }

    public string DestinationFolder { get; set; }

    public string ExportedMetadataFilename { get; set; }

    public string ExportedScriptsFilename { get; set; }

    public string ExportedLogFilename { get; set; }

    public string ExportedTransactionFilename { get; set; }
}
