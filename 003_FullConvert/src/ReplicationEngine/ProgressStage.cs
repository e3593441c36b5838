/*
 * Stages under which a run reports its progress. The order of declaration and the order of values
 * differ: Connecting is 1, but ConversionPrepare, listed before DroppingTables (10), is 48.
 * Comparing the numbers therefore does not tell which stage comes first. Any code that holds stage
 * numbers depends on each exact value.
 */
#nullable enable

namespace ReplicationEngine
{
    public enum ProgressStage
    {
        /// <summary>
        ///     Generic value for all sorts of operations that can't be sensibly grouped in more refined ways.
        /// </summary>
        Unknown = 0,
        /// <summary>
        /// Invalid is 32, not zero, so a default-initialized value reads as Unknown rather than
        /// Invalid.
        /// </summary>
        Invalid = 32,

        Connecting = 1,
        Disconnecting = 2,
        /// <summary>
        /// The four custom script and command stages use 33 to 36, in an order unlike their
        /// listing.
        /// </summary>
        RunningCustomSysCommandBefore = 36,
        RunningCustomScriptsBefore = 34,
        RunningCustomScriptsAfter = 33,
        RunningCustomSysCommandAfter = 35,
        ReadingMetadata = 3,
        ReadingTargetMetadata = 4,
        Mapping = 5,
        Deduplicating = 6,
        TableSizesApproximate = 7,
        FetchingDdl = 8,
        MapDdl = 9,
        ConversionPrepare = 48,
        DroppingTables = 10,
        TruncatingTables = 11,
        CreatingSchemas = 12,
        CreatingUserDataTypes = 13,
        CreatingTables = 14,
        IntermediateRemapping = 15,
        DeltaCopyPreparation = 16,
        CutOffHot = 17,
        CutOffWarm = 18,
        Copying = 19,
        CreatingIndexes = 20,
        CreatingSequences = 21,
        DropMySqlTempIndexes = 22,
        CreatingForeignKeys = 23,
        ConversionCleanup = 49,
        StorageCleanupBeforeLoad = 24,
        StorageCleanupAfterLoad = 25,
        DataValidationFetch = 26,
        DataValidationCompare = 27,
        CompareData = 28,
        SynchronizeData = 29,
        CompareByRowVersion = 43,
        ReplicateByRowVersion = 44,
        /// <summary>
        /// These three jump to 90, 95 and 96, which leaves gaps in the numbering.
        /// </summary>
        CleanupFailedRunTasks = 90,
        RestartFailedLoadRunTasks = 95,
        RestartFailedIndexAndFkRunTasks = 96,
        ExportPrepare = 45,
        ExportData = 46,
        ExportCleanup = 47,
        TableRecordCount = 50,
        // Loading into a data warehouse that can't take single inserts.
        TransferData = 51,
    }
}
