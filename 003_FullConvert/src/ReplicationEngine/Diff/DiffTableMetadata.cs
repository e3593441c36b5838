/*
 * Set-once description of one compared table, filled through init accessors. Non-key column
 * offsets are not stored directly. They are derived from the source column types and the key
 * offsets the first time they are read, and then cached.
 */
using System.Collections.Immutable;
using MetaAdapter.Base.Model;
using ReplicationEngine.Options;

namespace ReplicationEngine.Diff;

/// <summary>
/// Contains metadata about a table whose data is compared.
/// </summary>
public record DiffTableMetadata
{
    private readonly QualifiedNameModel tableName;
    private readonly TableStats stats;
    private readonly string[] columnNames;
    private readonly Meta.ColumnType[] columnTypes;
    private readonly Meta.ColumnType[] targetColumnTypes;
    private readonly DataComparisonOptions comparisonOptions;
    /// <summary>
    /// Null until NonKeyOffsets is first read; after that it holds the computed array.
    /// </summary>
    private int[]? nonKeys;
    /// <summary>
    /// Defaults to empty, so with no KeyOffsets given, every column counts as non-key.
    /// </summary>
    private readonly int[] keys = [];

    /// <summary>
    /// Gets the name of the table whose key column offsets were calculated.
    /// </summary>
    public QualifiedNameModel TableName { get => tableName; init => tableName = value; }

    /// <summary>
    /// Gets the table statistics.
    /// </summary>
    public TableStats Stats { get => stats; init => stats = value; }

    /// <summary>
    /// Gets the array holding column names.
    /// </summary>
    public string[] ColumnNames { get => columnNames; init => columnNames = value; }

    /// <summary>
    /// Gets the type information about the columns on the source.
    /// </summary>
    public Meta.ColumnType[] SourceColumnTypes { get => columnTypes; init { columnTypes = value; nonKeys = null; } }

    /// <summary>
    /// Gets the type information about the columns on the target.
    /// </summary>
    public Meta.ColumnType[] TargetColumnTypes { get => targetColumnTypes; init => targetColumnTypes = value; }

    /// <summary>
    /// Gets the domain object that holds the options for what to compare with what, and how to determine compatibility.
    /// </summary>
    public DataComparisonOptions ComparisonOptions { get => comparisonOptions; init => comparisonOptions = value; }

    /// <summary>
    /// Gets the offsets of non-key columns.
    /// </summary>
    public int[] NonKeyOffsets => nonKeys ??= GetNonKeyOffsets();

    /// <summary>
    /// Gets an array of the offsets for key columns.
    /// </summary>
    public int[] KeyOffsets { get => keys; init { keys = value; nonKeys = null; } }

    /// <summary>
    /// Walks offsets 0 to n-1, where n is the number of source column types, and keeps those
    /// missing from keys in ascending order. Example: 5 columns with keys [0, 3] give [1, 2, 4].
    /// </summary>
    private int[] GetNonKeyOffsets()
    {
        // The length assumes key offsets are distinct and each below n. A duplicate or
        // out-of-range offset leaves more non-keys than slots, so a write below throws
        // IndexOutOfRangeException.
        var result = new int[columnTypes.Length - keys.Length];
        var idx = 0;
        for (var i = 0; i < columnTypes.Length; i++)
        {
            if (!keys.Contains(i))
            {
                result[idx] = i;
                idx++;
            }
        }

        return result;
    }
}
