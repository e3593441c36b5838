/*
 * Base for diff operations. The constructor builds a row buffer and two comparers from one table
 * metadata object, and subclasses share them along with the statistics and two message collections
 * that callers read back.
 */
using ReplicationEngine.Diff;

/// <summary>
/// Abstract base for diff operations, holding the shared row buffer, comparers and message collections.
/// </summary>
internal abstract class DiffOperation : IDisposable
{
    protected readonly RecordStatistics stats;
    protected readonly DiffTableMetadata tableMetadata;
    protected readonly string tableName;
    /// <summary>
    /// Sized from the target column types and key offsets, and disposed together with this object.
    /// </summary>
    protected readonly RowSerializer rowBuffer;
    protected readonly RowComparer rowComparer;
    protected readonly RowComparer2 keyComparer;

    private readonly Util.MessageCollection collectionDiffLog = [];
    private readonly Util.MessageCollection collectionViolationLog = [];
    private bool disposed;

    protected DiffOperation(string database, DiffTableMetadata info)
    {
        // Both arguments must be non-null, and tableName is taken from the database argument.
        ArgumentNullException.ThrowIfNull(database);
        ArgumentNullException.ThrowIfNull(info);
        this.tableMetadata = info;
        stats = info.Stats;
        tableName = database;

        rowBuffer = new RowSerializer(
            info.TargetColumnTypes,
            info.KeyOffsets);

        rowComparer = new RowComparer(info);

        keyComparer = new RowComparer2(info);
    }

    public Util.MessageCollection GetMessages() => collectionDiffLog;
    public Util.MessageCollection GetWarnings() => collectionViolationLog;

    public void Dispose()
    {
        DisposeCore(true);
        GC.SuppressFinalize(this);
    }

    /// <summary>
    /// Repeat calls return at once. Only an explicit Dispose releases rowBuffer, while the
    /// finalizer just sets the flag.
    /// </summary>
    protected virtual void DisposeCore(bool disposing)
    {
        if (disposed)
            return;

        if (disposing)
        {
            rowBuffer.Dispose();
        }

        disposed = true;
    }

    ~DiffOperation()
    {
        DisposeCore(false);
    }
}
