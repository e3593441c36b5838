/*
 * Compares two data readers row by row in one merge pass. Source-only rows go to an added file,
 * target-only rows to a deleted file, and matched rows whose contents differ to a changed file,
 * with each outcome counted in stats. The constructor opens the writer for one mode or for all
 * three, Compare drives the merge through ReadSource, ReadTarget and DrainRemaining, and
 * DisposeCore closes whichever writers were opened. A per-row error is counted and recorded as a
 * message, and the walk then moves on.
 */
using System;
using System.Data;
using System.Threading;
using ReplicationEngine.Diff;

internal
    sealed class DataReaderDiff : DiffOperation
{
    /// <summary>
    /// Only the writers for the requested mode are created and the others stay null, which is why
    /// disposal uses null-conditional calls.
    /// </summary>
    private readonly DiffFileWriter deletedWriter;
    private readonly DiffFileWriter addedWriter;
    private readonly DiffFileWriter changedWriter;
    private          bool           disposed;

    public DataReaderDiff(string name,
              DiffTableMetadata metadata,
              bool flag,
              string? extra = null,
              DiffMode? mode = null) : base(name,
                                            metadata)
    {
        // A null mode opens all three files; the changed file always gets false and no extra
        // value, whatever flag and extra were passed.
        switch (mode)
        {
            case null:
                deletedWriter =
                    DiffFileWriter.CreateForWrite(name,
                        metadata,
                        DiffMode.Deleted,
                        flag,
                        extra);

                addedWriter =
                    DiffFileWriter.CreateForWrite(name,
                        metadata,
                        DiffMode.Added,
                        flag,
                        extra);

                changedWriter =
                    DiffFileWriter.CreateForWrite(name,
                        metadata,
                        DiffMode.Changed,
                        false,
                        null);

                break;
            case DiffMode.Deleted:
                deletedWriter =
                    DiffFileWriter.CreateForWrite(name,
                        metadata,
                        DiffMode.Deleted,
                        flag,
                        extra);

                break;
            case DiffMode.Added:
                addedWriter =
                    DiffFileWriter.CreateForWrite(name,
                        metadata,
                        DiffMode.Added,
                        flag,
                        extra);

                break;
            case DiffMode.Changed:
                changedWriter =
                    DiffFileWriter.CreateForWrite(name,
                        metadata,
                        DiffMode.Changed,
                        false,
                        null);

                break;
        }
    }

    public void WriteRecord(object?[] values,
                    DiffMode mode)
    {
        // rowBuffer is filled from the values before the mode picks a writer, and a mode outside
        // the three cases writes nothing.
        rowBuffer.AssignValues(values,
            mode,
            false);

        switch (mode)
        {
            case DiffMode.Deleted:
                deletedWriter.WriteRow(rowBuffer);

                break;
            case DiffMode.Added:
                addedWriter.WriteRow(rowBuffer);

                break;
            case DiffMode.Changed:
                changedWriter.WriteRow(rowBuffer);

                break;
        }
    }

    public void
        Compare(IDataReader         source,
            IDataReader         target,
            CancellationToken cancellationToken)
    {
        // The walk advances one side at a time, so it pairs rows correctly only when both readers
        // return rows in the order that rowComparer uses.
        bool sourceHasRow = false, targetHasRow = false;

        try
        {
            var options = tableMetadata.ComparisonOptions;
            var detectDeletes = options.DetectDeletes;
            var detectInserts = options.DetectInserts;
            var detectUpdates = options.DetectUpdates;
            // Changed columns are tracked only when updates are detected and the changed file
            // header's dcc() returns false.
            var trackChangedColumns = detectUpdates && !changedWriter.GetFileHeader().HasWholeRows();

            // The non-short-circuit & makes both readers advance and both flags update even when
            // the first read fails, so the drains below see the real state of each side.
            if (ReadSource(source,
                     ref sourceHasRow) &
                ReadTarget(target,
                     ref targetHasRow))
            {
                rowBuffer.LoadValues(source,
                    target);
                var comparison = 0;
                var reload = false;

                while (!cancellationToken.IsCancellationRequested)
                {
                    try
                    {
                        // The rows reached after a failure are loaded here, so that a failure on
                        // them is handled like any other row's.
                        if (reload)
                        {
                            reload = false;
                            rowBuffer.LoadValues(source,
                                target);
                        }

                        // Example with source keys 1, 2, 4 and target keys 2, 3: 1 against 2 is
                        // negative, so 1 is added and only the source moves; 2 against 2 is zero,
                        // so the rows are checked for changes and both move; 4 against 3 is
                        // positive, so 3 is deleted, the target ends and the loop exits, leaving 4
                        // for the source drain.
                        comparison = rowComparer.Compare(rowBuffer.CurrentValues,
                            rowBuffer.OtherValues);

                        if (comparison is 0)
                        {
                            bool equal;

                            if (trackChangedColumns)
                            {
                                var changedColumns = keyComparer.CompareRowsAndReport(rowBuffer.CurrentValues,
                                    rowBuffer.OtherValues,
                                    out var same);

                                // The rows count as unequal when CompareRowsAndReport's out flag is true, and only
                                // then are the changed columns stored in rowBuffer.
                                equal = !same;

                                if (!equal)
                                {
                                    rowBuffer.SetColumnMask(changedColumns);
                                }
                            }
                            else
                            {
                                equal = keyComparer.Equals(rowBuffer.CurrentValues,
                                    rowBuffer.OtherValues);
                            }

                            if (!equal)
                            {
                                // When updates are not detected, an unequal row is neither written
                                // nor counted as equal.
                                if (detectUpdates)
                                {
                                    changedWriter.WriteRow(rowBuffer);
                                    stats.ChangedRecords++;
                                }
                            }
                            else
                            {
                                stats.EqualRecords++;
                            }

                            if (ReadSource(source,
                                    ref sourceHasRow) &
                                ReadTarget(target,
                                    ref targetHasRow))
                            {
                                rowBuffer.LoadValues(source,
                                    target);

                                continue;
                            }

                            break;
                        }

                        // A negative result means the source row has no match in the target, so
                        // only the source advances.
                        if (comparison < 0)
                        {
                            if (detectInserts)
                            {
                                addedWriter.WriteRow(rowBuffer);
                                stats.AddedRecords++;
                            }

                            if (ReadSource(source,
                                    ref sourceHasRow))
                            {
                                rowBuffer.LoadCurrentValues(source);

                                continue;
                            }

                            break;
                        }

                        // Only a positive result reaches this point: the target row has no source
                        // match, so only the target advances.
                        if (detectDeletes)
                        {
                            deletedWriter.WriteRow(rowBuffer);
                            stats.DeletedRecords++;
                        }

                        if (ReadTarget(target,
                                ref targetHasRow))
                        {
                            rowBuffer.LoadOtherValues(target);

                            continue;
                        }

                        break;
                    }
                    catch (Exception ex)
                    {
                        // A failed row is counted and the side that last moved to it advances (the
                        // source after an added row, the target after a deleted one, both after a
                        // pair); once a side has ended, the drains below write the rest.
                        stats.FailedRecords++;
                        GetMessages().Add(ex.Message);

                        if (comparison < 0 ? ReadSource(source,
                                ref sourceHasRow)
                            : comparison > 0 ? ReadTarget(target,
                                ref targetHasRow)
                            : ReadSource(source,
                                ref sourceHasRow) &
                              ReadTarget(target,
                                ref targetHasRow))
                        {
                            reload = true;

                            continue;
                        }

                        break;
                    }
                }
            }

            // Rows left on one side after the loop are drained; when inserts or deletes are not
            // detected, those rows stay unread, so leftover source rows are not added to
            // RecordsProcessed.
            if (sourceHasRow &
                detectInserts &
                !cancellationToken.IsCancellationRequested)
            {
                DrainRemaining(source,
                    true,
                    ref sourceHasRow,
                    ref targetHasRow,
                    cancellationToken);
            }

            if (targetHasRow &
                detectDeletes &
                !cancellationToken.IsCancellationRequested)
            {
                DrainRemaining(target,
                    false,
                    ref sourceHasRow,
                    ref targetHasRow,
                    cancellationToken);
            }
        }
        catch (Exception ex)
        {
            stats.FailedRecords++;
            GetMessages().Add(ex.Message);
        }
    }

    protected override void
        DisposeCore(bool disposing)
    {
        // A repeated call returns early, so the writers are disposed and the base is called at
        // most once.
        if (disposed)
        {
            return;
        }

        if (disposing)
        {
            deletedWriter?.Dispose();
            addedWriter?.Dispose();
            changedWriter?.Dispose();
        }

        disposed = true;
        base.DisposeCore(disposing);
    }

    /// <summary>
    /// Only source reads add to RecordsProcessed, so that count covers source rows alone;
    /// ReadTarget sets the flag without counting.
    /// </summary>
    private bool
        ReadSource(IDataReader reader,
            ref    bool    hasRow)
    {
        hasRow = reader.Read();

        if (hasRow)
        {
            stats.RecordsProcessed++;
        }

        return hasRow;
    }

    private
        bool
        ReadTarget(IDataReader reader,
            ref    bool    hasRow)
    {
        hasRow = reader.Read();
        return hasRow;
    }

    private
        void
        DrainRemaining(IDataReader reader,
            bool          isSource,
            ref bool      sourceHasRow,
            ref bool      targetHasRow,
            CancellationToken cancellationToken)
    {
        bool hasMore;

        // The reader already sits on a row when draining starts, so the do-while handles the
        // current row before reading the next one, and cancellation is checked only after each
        // row.
        do
        {
            try
            {
                if (isSource)
                {
                    rowBuffer.LoadCurrentValues(reader);
                    addedWriter.WriteRow(rowBuffer);
                    stats.AddedRecords++;
                    hasMore = ReadSource(reader, ref sourceHasRow);
                }
                else
                {
                    rowBuffer.LoadOtherValues(reader);
                    deletedWriter.WriteRow(rowBuffer);
                    stats.DeletedRecords++;
                    hasMore = ReadTarget(reader, ref targetHasRow);
                }
            }
            catch (Exception ex)
            {
                // Only source-side failures add to FailedRecords; target-side failures are
                // recorded only as messages, and in both cases the reader moves on to the next
                // row.
                if (isSource)
                {
                    stats.FailedRecords++;
                }

                GetMessages().Add(ex.Message);
                hasMore = isSource
                    ? ReadSource(reader, ref sourceHasRow)
                    : ReadTarget(reader, ref targetHasRow);
            }
        } while (hasMore && !cancellationToken.IsCancellationRequested);
    }
}
