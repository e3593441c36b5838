using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

using Util.Attributes;

namespace Util;

/// <summary>
/// The possible log path-building strategies.
/// </summary>
public enum LogSavingStrategy
{
    /// <summary>
    /// No filing logging.
    /// </summary>
    [EnumMember(Value = nameof(NoLogging)), Display(Name = "No logging", Description = "Suspend logging.")]
    NoLogging = 0,

    /// <summary>
    /// Overwrite the log file every time.
    /// </summary>
    [EnumMember(Value = nameof(Overwrite)), Display(Name = "Overwrite", Description = "Use the exact file name and path, and overwrite existing files.")]
    Overwrite = 1,

    /// <summary>
    /// Use the exact file name, but make a new timestamped subfolder.
    /// </summary>
    [EnumMember(Value = nameof(TimestampedFolder)), Display(Name = "Timestamped folder", Description = "Use the exact file name, but make a new timestamped subfolder for each run.")]
    [EnumMemberFallback("NewFolder")]
    TimestampedFolder = 2,

    /// <summary>
    /// Make a new file with the timestamp in the name.
    /// </summary>
    [EnumMember(Value = nameof(TimestampedFiles)), Display(Name = "Timestamped files", Description = "Use exact path, but make a new file with a timestamp in the name for each run.")]
    TimestampedFiles = 3,

    /// <summary>
    /// Append to existing files.
    /// </summary>
    [EnumMember(Value = nameof(Append)), Display(Name = "Append", Description = "Use the exact file name and path, and append to existing files.")]
    Append = 4,

    /// <summary>
    /// Save the log as a script.
    /// </summary>
    [EnumMember(Value = nameof(Script)), Display(Name = "Script", Description = "Save the log as a script.")]
    Script = 5,
}
