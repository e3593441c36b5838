/*
 * Compares two rows held as spans of objects, looking only at the column positions given by the
 * table's non-key offsets. The column types for those positions are picked out once in the
 * constructor, so each compare loops over a dense array. Equals stops at the first difference.
 * CompareRows and CompareRowsAndReport fill a per-column result array that lives inside the struct
 * and is reused on every call.
 */
using ReplicationEngine.Options;

/// <summary>
/// Compares the non-key column values of two rows using the source and target column types of each column.
/// </summary>
public readonly struct RowComparer2 : IEqualityComparer<Span<object>>
{
	/// <summary>
	/// Stores how many columns to compare (only non-key columns).
	/// </summary>
	private readonly int _count;
	/// <summary>
	/// These are the column positions to compare, taken from NonKeyOffsets in the public
	/// constructor. Each one must be a valid index into the type arrays and into both row spans.
	/// </summary>
	private readonly int[] _keyOffsets;
	private readonly Meta.ColumnType[] _sourceTypes;
	private readonly Meta.ColumnType[] _targetTypes;
	/// <summary>
	/// Types are gathered per compared column, so the loops index them by i instead of going
	/// through the offset.
	/// </summary>
	private readonly Meta.ColumnType[] _comparedSourceTypes;
	private readonly Meta.ColumnType[] _comparedTargetTypes;

	/// <summary>
	/// Holds one entry per column of the row. Every call and every copy of this struct shares the
	/// same array, so a span returned earlier changes after the next compare.
	/// </summary>
	private readonly bool[] _compareResult;
	private readonly ValueComparisonOptions _comparisonOptions;

	/// <param name="keyOffsets">Offset into read buffer values to compare.</param>
	/// <param name="sourceColumnTypes">List of source column types of all columns.</param>
	/// <param name="targetColumnTypes">List of target column types of all columns.</param>
	/// <param name="comparisonOptions">Options used when comparing values.</param>
	private RowComparer2(
		int[] keyOffsets,
		Meta.ColumnType[] sourceColumnTypes,
		Meta.ColumnType[] targetColumnTypes,
		ValueComparisonOptions comparisonOptions)
	{
		_keyOffsets = keyOffsets;
		_sourceTypes = sourceColumnTypes;
		_targetTypes = targetColumnTypes;
		_comparisonOptions = comparisonOptions;
		_count = _keyOffsets.Length;
		_compareResult = new bool[sourceColumnTypes.Length];
		// The array is filled with true so that columns never compared read as equal. For example,
		// with 4 columns and offsets {1,3}, entries 0 and 2 stay true for good.
		Array.Fill(_compareResult, true);
		_comparedSourceTypes = new Meta.ColumnType[_count];
		_comparedTargetTypes = new Meta.ColumnType[_count];

		for (var i = 0; i < _count; i++)
		{
			var offset = _keyOffsets[i];
			_comparedSourceTypes[i] = sourceColumnTypes[offset];
			_comparedTargetTypes[i] = targetColumnTypes[offset];
		}
	}

	/// <summary>
	/// Constructor using metadata.
	/// </summary>
	public RowComparer2(ReplicationEngine.Diff.DiffTableMetadata md)
		: this(md.NonKeyOffsets, md.SourceColumnTypes, md.TargetColumnTypes, md.ComparisonOptions)
	{ }

	/// <summary>
	/// Compares from offset column values in both sources of two Span of object values. Only non-key column values are compared.
	/// </summary>
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
	public bool Equals(Span<object?> source, Span<object?> target)
	{
		// Returns false at the first column that differs and skips the remaining columns.
		for (var i = 0; i < _count; i++)
		{
			if (!ReplicationEngine.EqComparer.CompareValue(source[_keyOffsets[i]], target[_keyOffsets[i]], _comparedSourceTypes[i], _comparedTargetTypes[i], _comparisonOptions))
				return false;
		}

		return true;
	}

	/// <summary>
	/// Checks for equality for one column. Comparison index is external and ignores what columns are key and not.
	/// </summary>
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
	public bool CompareColumn(object? sourceVal, object? targetVal, int index) => ReplicationEngine.EqComparer.CompareValue(sourceVal, targetVal, _sourceTypes[index], _targetTypes[index], _comparisonOptions);

	/// <summary>
	/// Compares the non-key column values of two Span of object values and stores each result at the column's offset.
	/// </summary>
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
	public Span<bool> CompareRows(Span<object> source, Span<object> target)
	{
		for (var i = 0; i < _count; i++)
		{
			// Only the offset positions are written, so the other entries keep the true set in the
			// constructor.
			_compareResult[_keyOffsets[i]] = ReplicationEngine.EqComparer.CompareValue(source[_keyOffsets[i]], target[_keyOffsets[i]], _comparedSourceTypes[i], _comparedTargetTypes[i], _comparisonOptions);
		}

		return _compareResult;
	}

	/// <summary>
	/// Compares the non-key column values of two Span of object values and returns if any columns are different.
	/// </summary>
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
	public Span<bool> CompareRowsAndReport(Span<object> source, Span<object> target, out bool hasDifference)
	{
		hasDifference = false;
		
		for (var i = 0; i < _count; i++)
		{
			var res = ReplicationEngine.EqComparer.CompareValue(source[_keyOffsets[i]], target[_keyOffsets[i]], _comparedSourceTypes[i], _comparedTargetTypes[i], _comparisonOptions);
			_compareResult[_keyOffsets[i]] = res;
			
			// Unlike Equals, every compared column is evaluated even after a difference, so all
			// offset entries are refreshed.
			hasDifference |= !res;
		}

		return _compareResult;
	}
	
	/// <summary>
	/// Not used.
	/// </summary>
	public int GetHashCode(Span<object> obj) => throw new NotSupportedException();
}
