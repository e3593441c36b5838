namespace FullConvert.ViewModels.ScheduledTasks
{
    /// <summary>
    ///     The valid values for scheduler frequency.
    /// </summary>
    public enum SchedulerFrequency
    {
        /// <summary>Invalid value that probably has never been initialized.</summary>
        Invalid = 0,
        /// <summary>Repeating on a constant number of minutes, basically anything from every minute.</summary>
        Minutes = 1,
        /// <summary>Repeating daily. Basically every day at some absolute time.</summary>
        Daily = 2,
        /// <summary>Repeating weekly on certain weekdays of each week.</summary>
        Weekly = 3,
        /// <summary>Repeating monthly based on each month maybe a certain week day or day number of the month.</summary>
        Monthly = 4,
        /// <summary>Fires only once in a date to set.</summary>
        Once = 5
    }
}
