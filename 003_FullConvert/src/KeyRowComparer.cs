/*
 * Orders data rows by their key columns for table comparison. The constructors copy the column
 * types of only the key columns into arrays parallel to the key offsets. Both Compare overloads
 * walk those offsets in order and pass each value pair, with its source and target type, to
 * CompareToHelper.CompareValue.
 */
using System.Runtime.CompilerServices;
using Meta;
using ReplicationEngine.Diff;

#pragma warning disable CA1715

/// <summary>
/// This IComparer takes an object array or span, along with diff metadata, and sorts it by using a list of indices (offsets) which
/// represent the set of key columns that compose the unique constraint of the given row (or the primary key).
/// </summary>
public readonly struct KeyRowComparer : IComparer<Span<object>>, IComparer<object[]>
{
    private readonly int _indexCount_;
    private readonly int[] _indexers_;
    private readonly bool _ignoreFractionalSeconds_;
    private readonly ColumnType[] _sourceTypes_;
    private readonly ColumnType[] _targetTypes_;

    /// <summary>
    /// The type arrays are indexed by key position, not by column. With indexers [2, 0],
    /// _sourceTypes_[0] is sourceTypes[2] and _sourceTypes_[1] is sourceTypes[0]. Every offset must
    /// be a valid index into both type arrays.
    /// </summary>
    private KeyRowComparer(int[] indexers, ColumnType[] sourceTypes, ColumnType[] targetTypes, bool ignoreFracSec)
    {
        _indexers_ = indexers;
        _ignoreFractionalSeconds_ = ignoreFracSec;
        _indexCount_ = indexers.Length;
        _sourceTypes_ = new ColumnType[_indexCount_];
        _targetTypes_ = new ColumnType[_indexCount_];

        for (var i = 0; i < _indexCount_; i++)
        {
            var ind = indexers[i];
            _sourceTypes_[i] = sourceTypes[ind];
            _targetTypes_[i] = targetTypes[ind];
        }
    }
    /// <summary>
    /// Uses one type array for both sides when the two rows share a layout.
    /// </summary>
    public KeyRowComparer(int[] indexers, ColumnType[] columnTypes, bool ignoreFracSec) : this(indexers, columnTypes, columnTypes, ignoreFracSec) { }

    public KeyRowComparer(DiffTableMetadata metaData) : this(metaData.KeyOffsets, 
                                                            metaData.SourceColumnTypes, 
                                                            metaData.TargetColumnTypes, 
                                                            metaData.ComparisonOptions.IgnoreFractionalSeconds) { }

    /// <inheritdoc />
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public int Compare(Span<object> x, Span<object> y)
    {
        // Key columns are compared in the given order and the first nonzero result decides, so key
        // order sets sort priority. Rows equal on every key column, or any two rows when there are
        // no key columns, compare as 0.
        for (var i = 0; i < _indexCount_; i++)
        {
            var ind = _indexers_[i];
            // x's value is paired with the source type and y's with the target type.
            var compare = CompareToHelper.CompareValue(x[ind], y[ind], _sourceTypes_[i], _targetTypes_[i], _ignoreFractionalSeconds_);
            if (compare != 0) 
                return compare; 
        }

        return 0;
    }

    /// <inheritdoc />
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public int Compare(object[] x, object[] y)
    {
        // Same walk as the span overload, applied to plain arrays.
        for (var i = 0; i < _indexCount_; i++)
        {
            var ind = _indexers_[i];
            var compare = CompareToHelper.CompareValue(x[ind], y[ind], _sourceTypes_[i], _targetTypes_[i], _ignoreFractionalSeconds_);
            if (compare != 0) 
                return compare; 
        }

        return 0;
    }
}
