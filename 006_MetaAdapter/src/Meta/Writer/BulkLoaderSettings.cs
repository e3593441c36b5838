/*
 * An immutable settings record for a bulk load into one target table. It holds the table name,
 * matched source and target column lists, the batch and notification sizes, and a progress
 * callback, all set through init accessors.
 */
using System.Diagnostics.CodeAnalysis;
using Meta.Loader;

namespace Meta.Writer;

public record BulkLoaderSettings
{
    private readonly QualifiedName _tableName;
    private readonly LoaderColumnInfo[] _sourceColumns;
    private readonly LoaderColumnInfo[] _targetColumns;
    private readonly int _slice;
    private readonly Action<long> _callback;
    /// <summary>
    /// These field initializers set the defaults of 100,000 rows per batch and 1,000,000 rows
    /// between notifications. They apply when the init setters are not used.
    /// </summary>
    private readonly int _batchSize = 100_000;
    private readonly int _notifyAfter = 1_000_000;

    public BulkLoaderSettings() { }

    /// <summary>
    /// This copy constructor is used by with-expressions. SetsRequiredMembers lets it skip the
    /// required initializers. The column arrays are copied by reference, so a copy shares them with
    /// the original.
    /// </summary>
    [SetsRequiredMembers]
    protected BulkLoaderSettings(BulkLoaderSettings original)
    {
        _tableName = original._tableName;
        _sourceColumns = original._sourceColumns;
        _targetColumns = original._targetColumns;
        _slice = original._slice;
        _batchSize = original._batchSize;
        _notifyAfter = original._notifyAfter;
        _callback = original._callback;
    }

    public required QualifiedName TableName
    {
        get => _tableName;
        init => _tableName = value;
    }

    public required LoaderColumnInfo[] SourceColumns
    {
        get => _sourceColumns;
        init => _sourceColumns = value;
    }

    public required LoaderColumnInfo[] TargetColumns
    {
        get => _targetColumns;
        init => _targetColumns = value;
    }

    public int Slice
    {
        get => _slice;
        init => _slice = value;
    }

    public int BatchSize
    {
        get => _batchSize;
        init => _batchSize = value;
    }

    public int NotifyAfter
    {
        get => _notifyAfter;
        init => _notifyAfter = value;
    }

    public Action<long> Callback
    {
        get => _callback;
        init => _callback = value;
    }

    /// <summary>
    /// Pairs columns by index, with the loop driven by the target length, so SourceColumns must be
    /// at least as long. With sources [a, b] and targets [x, y], it yields (a, x) and then (b, y).
    /// A shorter source list throws only when enumeration reaches the missing index.
    /// </summary>
    public IEnumerable<(string sourcColumn, string targetColumn)> GetColumnNames()
    {
        for (int i = 0; i < _targetColumns.Length; i++)
        {
            yield return (_sourceColumns[i].Name, _targetColumns[i].Name);
        }
    }
}
