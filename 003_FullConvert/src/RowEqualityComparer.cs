/*
 * Compares a source row with a target row using only the non-key column offsets from the diff
 * metadata. Each column is compared by type through EqComparer with the configured options. It can
 * give one verdict, a verdict per column, or both.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Meta;
using ReplicationEngine;
using ReplicationEngine.Diff;
using ReplicationEngine.Options;

public readonly struct RowEqualityComparer : IEqualityComparer<Span<object>>
{
    private readonly int count;
    private readonly int[] nonKeyOffsets;
    private readonly ColumnType[] sourceTypes;
    private readonly ColumnType[] targetTypes;
    private readonly ColumnType[] nonKeySourceTypes;
    private readonly ColumnType[] nonKeyTargetTypes;
    private readonly bool[] results;
    private readonly ValueComparisonOptions options;

    private RowEqualityComparer(int[] nonKeyOffsets, ColumnType[] sourceTypes, ColumnType[] targetTypes, ValueComparisonOptions options)
    {
        this.nonKeyOffsets = nonKeyOffsets;
        this.sourceTypes = sourceTypes;
        this.targetTypes = targetTypes;
        this.options = options;
        count = this.nonKeyOffsets.Length;
        // The results array spans every column and starts all true, so key columns, which are
        // never written, read as equal. For example, offsets [1,3] over four columns give [true,
        // r1, true, r3].
        results = new bool[sourceTypes.Length];
        Array.Fill(results, true);
        // The non-key types are copied into dense arrays so that the loops index them by loop
        // position instead of by column offset.
        nonKeySourceTypes = new ColumnType[count];
        nonKeyTargetTypes = new ColumnType[count];
        for (int i = 0; i < count; i++)
        {
            int offset = this.nonKeyOffsets[i];
            nonKeySourceTypes[i] = sourceTypes[offset];
            nonKeyTargetTypes[i] = targetTypes[offset];
        }
    }

    public RowEqualityComparer(DiffTableMetadata metadata)
        : this(metadata.NonKeyOffsets, metadata.SourceColumnTypes, metadata.TargetColumnTypes, (ValueComparisonOptions)metadata.ComparisonOptions)
    {
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public bool Equals(Span<object> source, Span<object> target)
    {
        for (int i = 0; i < count; i++)
        {
            // The comparison stops at the first non-key column that differs.
            if (!EqComparer.CompareValue(source[nonKeyOffsets[i]], target[nonKeyOffsets[i]], nonKeySourceTypes[i], nonKeyTargetTypes[i], options))
            {
                return false;
            }
        }
        return true;
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public bool CompareColumn(object source, object target, int column)
    {
        // Here column is a full row index into sourceTypes and targetTypes, not a position in the
        // non-key list.
        return EqComparer.CompareValue(source, target, sourceTypes[column], targetTypes[column], options);
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public Span<bool> CompareRows(Span<object> source, Span<object> target)
    {
        for (int i = 0; i < count; i++)
        {
            results[nonKeyOffsets[i]] = EqComparer.CompareValue(source[nonKeyOffsets[i]], target[nonKeyOffsets[i]], nonKeySourceTypes[i], nonKeyTargetTypes[i], options);
        }
        // The span points at the shared results array, so the next CompareRows call overwrites it.
        // Copies of this struct share the same array too.
        return results;
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    public Span<bool> CompareRows(Span<object> source, Span<object> target, out bool anyDifferent)
    {
        anyDifferent = false;
        for (int i = 0; i < count; i++)
        {
            bool equal = EqComparer.CompareValue(source[nonKeyOffsets[i]], target[nonKeyOffsets[i]], nonKeySourceTypes[i], nonKeyTargetTypes[i], options);
            results[nonKeyOffsets[i]] = equal;
            // The non-short-circuit OR lets every column be evaluated and recorded, while
            // anyDifferent ends up true if any one differs.
            anyDifferent = anyDifferent | !equal;
        }
        return results;
    }

    public int GetHashCode(Span<object> row)
    {
        // Hashing is unsupported, so this comparer cannot back hash-based collections.
        throw new NotSupportedException();
    }
}
