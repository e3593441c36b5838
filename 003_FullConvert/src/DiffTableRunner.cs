/*
 * Performs a sorted merge comparison of a source and a target row stream and routes each row to a
 * deleted, added or changed output writer while updating running counts in stats. Run reads both
 * streams in lockstep through the inherited rowBuffer, using rowComparer to order keys and
 * keyComparer to compare row values. A shared DiffReaderState carries the readers, the current
 * has-row flags and the cancellation token between Run, the two read helpers and
 * HandleRemainingRecords. Once either stream runs out, HandleRemainingRecords writes the leftover
 * rows of the other stream. WriteRow offers a direct path that sends one row to a writer chosen by
 * mode.
 */
using System;
using System.Data;
using System.Threading;
using ReplicationEngine.Diff;
using ReplicationEngine.Options;

/// <summary>
/// Writer for data comparison results. Writes added, deleted, and changed records
/// to separate output writers based on the comparison mode.
/// </summary>
internal sealed class DiffTableRunner : DiffOperation
{
    // Writer instances for each mode
    private readonly DiffFileWriter _deleteWriter;
    /// <summary>
    /// Any of the three writers may be null when a single diffMode was requested in the
    /// constructor.
    /// </summary>
    private readonly DiffFileWriter _addWriter;
    private readonly DiffFileWriter _updateWriter;

    /// <summary>
    /// Makes DisposeCore run its cleanup only once, however often it is called.
    /// </summary>
    private bool _disposed;

    /// <summary>
    /// Initializes a new instance of the <see cref="DiffTableRunner"/> class.
    /// </summary>
    /// <param name="name">Writer name.</param>
    /// <param name="tableMetadata">Table metadata for column definitions.</param>
    /// <param name="includeWriteProcedure">Whether to include write procedure.</param>
    /// <param name="selectedMode">Selected mode passed on to the delete and add writers.</param>
    /// <param name="diffMode">Optional specific mode to write (if null, writes all modes).</param>
    public DiffTableRunner(
        string name,
        DiffTableMetadata tableMetadata,
        bool includeWriteProcedure,
        string? selectedMode = null,
        DiffMode? diffMode = null) : base(name, tableMetadata)
    {
        // Initialize writers based on selected mode
        if (diffMode is not null)
        {
            // With a specific mode, only the matching writer is created and the other two stay
            // null, so only that mode can be written afterwards.
            switch (diffMode.Value)
            {
                case DiffMode.Deleted:
                    _deleteWriter = DiffFileWriter.CreateForWrite(name, tableMetadata, DiffMode.Deleted, includeWriteProcedure, selectedMode);
                    break;

                case DiffMode.Added:
                    _addWriter = DiffFileWriter.CreateForWrite(name, tableMetadata, DiffMode.Added, includeWriteProcedure, selectedMode);
                    break;

                case DiffMode.Changed:
                    // The changed writer is always built without a write procedure and without a
                    // selected mode, whatever the caller passed.
                    _updateWriter = DiffFileWriter.CreateForWrite(name, tableMetadata, DiffMode.Changed, bufferData: false, contextLabel: null);
                    break;
            }
            return;
        }

        // Initialize all writers
        _deleteWriter = DiffFileWriter.CreateForWrite(name, tableMetadata, DiffMode.Deleted, includeWriteProcedure, selectedMode);
        _addWriter = DiffFileWriter.CreateForWrite(name, tableMetadata, DiffMode.Added, includeWriteProcedure, selectedMode);
        _updateWriter = DiffFileWriter.CreateForWrite(name, tableMetadata, DiffMode.Changed, bufferData: false, contextLabel: null);
    }

    /// <summary>
    /// Writes a record based on comparison mode.
    /// </summary>
    /// <param name="values">Column values to write.</param>
    /// <param name="mode">Comparison mode determining output target.</param>
    public void WriteRow(object?[] values, DiffMode mode)
    {
        // The buffer is filled before the switch so the chosen writer receives these values tagged
        // with the mode. A mode outside the three cases still fills the buffer but writes nothing.
        rowBuffer.AssignValues(values, mode, false);

        // Write to appropriate writer based on mode
        switch (mode)
        {
            case DiffMode.Deleted:
                _deleteWriter!.WriteRow(rowBuffer);
                break;

            case DiffMode.Added:
                _addWriter!.WriteRow(rowBuffer);
                break;

            case DiffMode.Changed:
                _updateWriter!.WriteRow(rowBuffer);
                break;
        }
    }

    /// <summary>
    /// Compares two data readers and writes results based on comparison options.
    /// </summary>
    /// <param name="sourceReader">Source data reader.</param>
    /// <param name="targetReader">Target data reader.</param>
    /// <param name="cancellationToken">Cancellation token.</param>
    public void Run(IDataReader sourceReader, IDataReader targetReader, CancellationToken cancellationToken)
    {
        // Both has-row flags start false and become meaningful only after the first read of each
        // reader.
        var readers = new DiffReaderState
        {
            leftReader = sourceReader,
            owner = this,
            rightReader = targetReader,
            cancellationToken = cancellationToken,
            leftHasRow = false,
            rightHasRow = false
        };

        try
        {
            DataComparisonOptions comparisonOptions = tableMetadata.ComparisonOptions;
            bool shouldDetectDeletes = comparisonOptions.DetectDeletes;
            bool shouldDetectInserts = comparisonOptions.DetectInserts;
            bool shouldDetectUpdates = comparisonOptions.DetectUpdates;
            // Column-level tracking is used only when updates are requested and HasWholeRows on the
            // update writer's file header returns false. Otherwise a single whole-row equality
            // check decides whether the row changed.
            bool shouldDetectColumnChanges = shouldDetectUpdates && !_updateWriter!.GetFileHeader().HasWholeRows();

            // Initial data load
            if (TryReadSource(ref readers) & TryReadTarget(ref readers))
            {
                rowBuffer.LoadValues(readers.leftReader, readers.rightReader);
                int comparison = 0;
                bool reload = false;

                while (!readers.cancellationToken.IsCancellationRequested)
                {
                    try
                    {
                        // The rows reached after a failure are loaded here, so that a failure on
                        // them is handled like any other row's.
                        if (reload)
                        {
                            reload = false;
                            rowBuffer.LoadValues(readers.leftReader, readers.rightReader);
                        }

                        // Both streams must be sorted in the order rowComparer uses. For example,
                        // with source keys 1,2,4 and target keys 1,3,4: 1 equals 1 and the values
                        // are compared; 2 is less than 3, so 2 is added and the source advances to
                        // 4; 4 is greater than 3, so 3 is deleted and the target advances to 4; 4
                        // equals 4 and the values are compared.
                        comparison = rowComparer.Compare(rowBuffer.CurrentValues, rowBuffer.OtherValues);

                        if (comparison == 0)
                        {
                            // Equal keys but the data may have changed
                            bool dataEqual;
                            if (shouldDetectColumnChanges)
                            {
                                // CompareColumns returns one flag per column. The flags are stored
                                // in the buffer before it is written, so the changed output can
                                // tell which columns differ.
                                Span<bool> changedColumns = keyComparer.CompareRowsAndReport(rowBuffer.CurrentValues.AsSpan(), rowBuffer.OtherValues.AsSpan(), out bool hasDifferences);
                                dataEqual = !hasDifferences;
                                if (!dataEqual)
                                {
                                    rowBuffer.SetColumnMask(changedColumns);
                                }
                            }
                            else
                            {
                                dataEqual = keyComparer.Equals(rowBuffer.CurrentValues.AsSpan(), rowBuffer.OtherValues.AsSpan());
                            }

                            if (!dataEqual)
                            {
                                // A differing row is counted as neither changed nor equal when
                                // updates are not requested.
                                if (shouldDetectUpdates)
                                {
                                    _updateWriter!.WriteRow(rowBuffer);
                                    stats.ChangedRecords++;
                                }
                            }
                            else
                            {
                                stats.EqualRecords++;
                            }

                            // Advance both readers
                            if (TryReadSource(ref readers) & TryReadTarget(ref readers))
                            {
                                rowBuffer.LoadValues(readers.leftReader, readers.rightReader);
                                // The non-short-circuit & advances both readers even when the
                                // source has run out, so both has-row flags stay accurate for the
                                // leftover-row step after the loop.
                                continue;
                            }
                            break;
                        }

                        // Sources records not found on the target (Added)
                        if (comparison < 0)
                        {
                            if (shouldDetectInserts)
                            {
                                _addWriter!.WriteRow(rowBuffer);
                                stats.AddedRecords++;
                            }

                            if (TryReadSource(ref readers))
                            {
                                rowBuffer.LoadCurrentValues(readers.leftReader);
                                continue;
                            }
                            // If the source runs out here, the unmatched target row still in the
                            // buffer is written as deleted by the leftover-row step, because
                            // rightHasRow is still true.
                            break;
                        }

                        // Target has records not in source (Deleted)
                        if (shouldDetectDeletes)
                        {
                            // Reaching this point means the source key is greater than the target
                            // key, so the target row has no match in the source.
                            _deleteWriter!.WriteRow(rowBuffer);
                            stats.DeletedRecords++;
                        }

                        // Advance target only
                        if (TryReadTarget(ref readers))
                        {
                            rowBuffer.LoadOtherValues(readers.rightReader);
                        }
                        else
                        {
                            break;
                        }
                    }
                    catch (Exception ex)
                    {
                        // A failure on one row pair is logged and counted without stopping the
                        // comparison. The side that last moved to the failed row is then advanced
                        // (the source after an added row, the target after a deleted one, both
                        // after a pair), and the loop goes on only while both sides have a row;
                        // otherwise the leftover-row step writes the rest.
                        stats.FailedRecords++;
                        GetMessages().Add(ex.Message);

                        if (comparison < 0 ? TryReadSource(ref readers)
                            : comparison > 0 ? TryReadTarget(ref readers)
                            : TryReadSource(ref readers) & TryReadTarget(ref readers))
                        {
                            reload = true;
                        }
                        else
                        {
                            break;
                        }
                    }
                }
            }

            // Handle any remaining records
            if (readers.leftHasRow & shouldDetectInserts)
            {
                // Runs only when the source still holds a row that has not been processed. If
                // inserts are not requested, the remaining source rows are not read at all.
                HandleRemainingRecords(
                    readers.leftReader,
                    isSourceReader: true,
                    ref readers);
            }

            if (readers.rightHasRow & shouldDetectDeletes)
            {
                HandleRemainingRecords(
                    readers.rightReader,
                    isSourceReader: false,
                    ref readers);
            }
        }
        catch (Exception ex)
        {
            // Anything thrown outside the per-row handler, such as during the first reads or the
            // leftover-row step, adds one failure and ends the run.
            stats.FailedRecords++;
            GetMessages().Add(ex.Message);
        }
    }

    /// <summary>
    /// Bundles the reader state used while comparing into a single value type.
    /// Passed by <c>ref</c> so mutations propagate to the caller.
    /// </summary>
    private struct DiffReaderState
    {
        /// <summary>
        /// Each has-row flag mirrors the last Read result of its reader and is updated only by
        /// TryReadSource and TryReadTarget.
        /// </summary>
        public bool leftHasRow;
        public IDataReader leftReader;
        public DiffTableRunner owner;
        public bool rightHasRow;
        public IDataReader rightReader;
        public CancellationToken cancellationToken;
    }

    protected override void DisposeCore(bool disposing)
    {
        if (_disposed)
            return;

        // The writers are released only on an explicit dispose. The base cleanup runs afterwards
        // in both cases.
        if (disposing)
        {
            // Dispose all writers
            _deleteWriter?.Dispose();
            _addWriter?.Dispose();
            _updateWriter?.Dispose();
        }

        _disposed = true;
        base.DisposeCore(disposing);
    }

    /// <summary>
    /// Advances the source reader, updating stats. 
    /// Returns true if the new record should be processed, false if the stream is exhausted.
    /// </summary>
    private bool TryReadSource(ref DiffReaderState readers)
    {
        // RecordsProcessed counts only source rows; reads from the target never change it.
        readers.leftHasRow = readers.leftReader.Read();

        if (readers.leftHasRow)
            stats.RecordsProcessed++;

        return readers.leftHasRow;
    }

    /// <summary>
    /// Advances the target reader.
    /// Returns true if the new record should be processed, false if the stream is exhausted.
    /// </summary>
    private bool TryReadTarget(ref DiffReaderState readers)
    {
        readers.rightHasRow = readers.rightReader.Read();
        return readers.rightHasRow;
    }

    /// <summary>
    /// Drains the remaining records from the reader that still has data
    /// and writes them to the corresponding output (Delete or Add).
    /// </summary>
    private void HandleRemainingRecords(
        IDataReader reader,
        bool isSourceReader,
        ref DiffReaderState readers)
    {
        bool hasData;

        // A do-while is used because the caller calls this only while the reader is on an
        // unprocessed row. That row is written before the next read or the cancellation check.
        do
        {
            try
            {
                if (isSourceReader)
                {
                    rowBuffer.LoadCurrentValues(reader);
                    _addWriter!.WriteRow(rowBuffer);
                    stats.AddedRecords++;
                    hasData = TryReadSource(ref readers);
                }
                else
                {
                    rowBuffer.LoadOtherValues(reader);
                    _deleteWriter!.WriteRow(rowBuffer);
                    stats.DeletedRecords++;
                    hasData = TryReadTarget(ref readers);
                }
            }
            catch (Exception ex)
            {
                if (isSourceReader)
                    stats.FailedRecords++;

                GetMessages().Add(ex.Message);
                // The same reader is advanced after a failure so that the failing row is not
                // processed again, and draining continues until that stream is empty or
                // cancellation is requested.
                hasData = isSourceReader ? TryReadSource(ref readers) : TryReadTarget(ref readers);
            }
        }
        while (hasData && !readers.cancellationToken.IsCancellationRequested);
    }
}
