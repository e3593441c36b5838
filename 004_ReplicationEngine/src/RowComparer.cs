/*
 * Orders rows by their key columns only, acting as an IComparer over spans or object arrays. The
 * constructor picks each key's source and target column types out of the full per-column arrays
 * once, so comparing only indexes by key position. Both Compare methods walk the keys in offset
 * order and return the first non-zero CompareToHelper result. With no keys, every pair of rows
 * compares as equal.
 */
using System.Runtime.CompilerServices;
using Meta;
using ReplicationEngine.Diff;

public readonly struct RowComparer : IComparer<Span<object>>, IComparer<object[]>
{
    private readonly int _keyCount;
    private readonly int[] _keyOffsets;
    private readonly bool _ignoreFractionalSeconds;
    private readonly ColumnType[] _sourceKeyTypes;
    private readonly ColumnType[] _targetKeyTypes;
    /// <summary>
    /// Every key offset must be a valid index into both type arrays. For example, offsets {2, 0}
    /// store types[2] and then types[0] as the key types.
    /// </summary>
    private RowComparer(int[] keyOffsets, ColumnType[] sourceColumnTypes, ColumnType[] targetColumnTypes, bool ignoreFractionalSeconds)
    {
        _keyOffsets = keyOffsets;
        _ignoreFractionalSeconds = ignoreFractionalSeconds;
        _keyCount = keyOffsets.Length;
        _sourceKeyTypes = new ColumnType[_keyCount];
        _targetKeyTypes = new ColumnType[_keyCount];
        for (int i = 0; i < _keyCount; i++)
        {
            int offset = keyOffsets[i];
            _sourceKeyTypes[i] = sourceColumnTypes[offset];
            _targetKeyTypes[i] = targetColumnTypes[offset];
        }
    }
    public RowComparer(int[] keyOffsets, ColumnType[] columnTypes, bool ignoreFractionalSeconds): this(keyOffsets, columnTypes, columnTypes, ignoreFractionalSeconds)
    {
    }

    public RowComparer(DiffTableMetadata diffTableMetadata): this(diffTableMetadata.KeyOffsets, diffTableMetadata.SourceColumnTypes, diffTableMetadata.TargetColumnTypes, diffTableMetadata.ComparisonOptions.IgnoreFractionalSeconds)
    {
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public int Compare(Span<object> a, Span<object> b)
    {
        for (int i = 0; i < _keyCount; i++)
        {
            // Row a's value is paired with the source type and row b's value with the target type,
            // so argument order matters when the two types differ.
            int result = CompareToHelper.CompareValue(a[_keyOffsets[i]], b[_keyOffsets[i]], _sourceKeyTypes[i], _targetKeyTypes[i], _ignoreFractionalSeconds);
            if (result != 0)
            {
                return result;
            }
        }
        return 0;
    }
    
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public int Compare(object[] a, object[] b)
    {
        for (int i = 0; i < _keyCount; i++)
        {
            int result = CompareToHelper.CompareValue(a[_keyOffsets[i]], b[_keyOffsets[i]], _sourceKeyTypes[i], _targetKeyTypes[i], _ignoreFractionalSeconds);
            if (result != 0)
            {
                return result;
            }
        }
        return 0;
    }
}
