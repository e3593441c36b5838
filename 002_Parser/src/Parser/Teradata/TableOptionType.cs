/*
 * Option kinds on CREATE, SHOW or ALTER TABLE; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Table option type for CREATE/SHOW/ALTER TABLE.</summary>
    internal enum TableOptionType
    {
        Invalid,
        Map,
        Fallback,
        ResetDown,
        SetDown,
        RowFormat,
        PathPattern,
        Location,
        Manifest,
        Journal,
        AutoColumn,
        Log,
        /// <summary>
        /// PrimaryIndex here (12) belongs to a different type from
        /// TableIndexOptionType.PrimaryIndex (3), so values must be mapped by name, not cast.
        /// </summary>
        PrimaryIndex,
        LocalAfterJournal,
        IsolatedLoading,
        JournalTable,
        Checksum,
        FreeSpace,
        MergeBlockRatio,
        DataBlockSize,
        BlockCompression,
        ExternalSecurity,
        Queue
    }
}
