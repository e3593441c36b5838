/*
 * Progress figures of one table's comparison or replication: ProgressStats plus the row counts the
 * comparison finds (equal, added, changed, deleted) and the rows that failed. The review screens
 * read the differences from it, and ReplicationRunner sums the slices' counts into the parent's.
 */
#nullable disable

public class TableStats : ProgressStats
{
    public long EqualRecords { get; set; }

    public long AddedRecords { get; set; }

    public long ChangedRecords { get; set; }

    public long DeletedRecords { get; set; }

    public long FailedRecords { get; set; }

    /// <summary>Rows that differ between source and target: added, changed and deleted.</summary>
    public long GetDifferencesTotal() => AddedRecords + ChangedRecords + DeletedRecords;

    /// <summary>Every row the comparison has seen: the equal ones and the different ones.</summary>
    public long GetTotalRecords() => EqualRecords + GetDifferencesTotal();
}
