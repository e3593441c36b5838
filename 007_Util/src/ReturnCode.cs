using System.ComponentModel.DataAnnotations;

namespace Util;

/// <summary>
/// Indicates a conversion attempt's return value.
/// This only helps communicating the return state to the outside world.
/// </summary>
public enum ReturnCode
{
    /// <summary>
    /// The conversion ran perfectly.
    /// </summary>
    [Display(Description = "Perfect run")]
    Perfect = 0,

    /// <summary>
    /// The conversion ran but has errors.
    /// </summary>
    [Display(Description = "Run finished, but with some errors")]
    DoneWithErrors = 1,

    /// <summary>
    /// There is a critical error in the converstion.
    /// </summary>
    [Display(Description = "Critical error happened")]
    ShowstopperError = 2,

    /// <summary>
    /// The application license is invalid.
    /// </summary>
    [Display(Description = "Application license was invalid")]
    InvalidLicense = 3,

    /// <summary>
    /// The arguments are incomplete or invalid.
    /// </summary>
    [Display(Description = "Arguments were invalid")]
    InvalidArguments = 4,

    /// <summary>
    /// There were no tables to process.
    /// </summary>
    [Display(Description = "There were no tables to process")]
    NoTablesSelected = 5,

    /// <summary>
    /// The project could not be opened.
    /// </summary>
    [Display(Description = "The project could not be opened")]
    ErrorOpeningProject = 6
}
