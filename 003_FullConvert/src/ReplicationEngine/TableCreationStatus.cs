/*
 * Per-table creation result: success at 1 and 2, failures from 3 to 6, unset at 0.
 */
namespace ReplicationEngine
{
    public enum TableCreationStatus
    {
        Invalid = 0,
        Created = 1,
        UsedExisting = 2,
        FailedCreating = 3,
        FailedFindingExisting = 4,
        FailedDropping = 5,
        FailedTruncating = 6,
        // The states the console engine sets before and instead of creating.
        Create = 7,
        Skipped = 8,
        SkippedMissing = 9,
        Partial = 10,
        NotCreated = 11,
        // The states 003's planner sets: an unmapped table left as it is, or created without a mapping.
        NotMapped = 12,
        CreateUnmapped = 13,
    }
}
