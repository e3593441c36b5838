/*
 * Holds the description of one compared table, with every value set once through init properties.
 * The positions of the non-key columns are derived from the source column count and the key
 * positions. They are built on first read and then cached in a field that stays writable.
 */
using System;
using System.Collections.Generic;

using Meta;
using MetaAdapter.Base.Model;

using ReplicationEngine.Options;

namespace ReplicationEngine.Diff
{
	public record DiffTableMetadata
	{
		private readonly QualifiedNameModel tableName;
		private readonly RecordStatistics stats;
		private readonly string[] columnNames;
		private readonly ColumnType[] sourceColumnTypes;
		private readonly ColumnType[] targetColumnTypes;
		private readonly DataComparisonOptions comparisonOptions;

		[System.Diagnostics.CodeAnalysis.MaybeNull, System.Diagnostics.CodeAnalysis.AllowNull]
		private int[] nonKeyOffsets;
		private readonly int[] keyOffsets;

		/// <summary>
		/// Copies every field, including the cached non-key array, so a copy reuses whatever the
		/// original had already computed instead of working it out again.
		/// </summary>
		protected DiffTableMetadata( DiffTableMetadata original )
		{
			this.tableName = original.tableName;
			this.stats = original.stats;
			this.columnNames = original.columnNames;
			this.sourceColumnTypes = original.sourceColumnTypes;
			this.targetColumnTypes = original.targetColumnTypes;
			this.comparisonOptions = original.comparisonOptions;
			this.nonKeyOffsets = original.nonKeyOffsets;
			this.keyOffsets = original.keyOffsets;
		}

		public DiffTableMetadata()
		{
			// An empty key list makes every source column a non-key column.
			this.keyOffsets = Array.Empty<int>();
		}

		public QualifiedNameModel TableName
		{
			get => this.tableName;
			init => this.tableName = value;
		}

		public RecordStatistics Stats
		{
			get => this.stats;
			init => this.stats = value;
		}

		public string[] ColumnNames
		{
			get => this.columnNames;
			init => this.columnNames = value;
		}

		public ColumnType[] SourceColumnTypes
		{
			get => this.sourceColumnTypes;
			init { this.sourceColumnTypes = value; this.nonKeyOffsets = null; }
		}

		public ColumnType[] TargetColumnTypes
		{
			get => this.targetColumnTypes;
			init => this.targetColumnTypes = value;
		}

		public DataComparisonOptions ComparisonOptions
		{
			get => this.comparisonOptions;
			init => this.comparisonOptions = value;
		}

		public int[] NonKeyOffsets => this.nonKeyOffsets ??= this.GetNonKeyOffsets();

		public virtual bool Equals( DiffTableMetadata? other ) =>
			ReferenceEquals( this, other ) ||
			other is not null &&
			EqualityContract == other.EqualityContract &&
			EqualityComparer<QualifiedNameModel>.Default.Equals( this.tableName, other.tableName ) &&
			EqualityComparer<RecordStatistics>.Default.Equals( this.stats, other.stats ) &&
			EqualityComparer<string[]>.Default.Equals( this.columnNames, other.columnNames ) &&
			EqualityComparer<ColumnType[]>.Default.Equals( this.sourceColumnTypes, other.sourceColumnTypes ) &&
			EqualityComparer<ColumnType[]>.Default.Equals( this.targetColumnTypes, other.targetColumnTypes ) &&
			EqualityComparer<DataComparisonOptions>.Default.Equals( this.comparisonOptions, other.comparisonOptions ) &&
			EqualityComparer<int[]>.Default.Equals( this.keyOffsets, other.keyOffsets );

		public override int GetHashCode() =>
			HashCode.Combine( EqualityContract, this.tableName, this.stats, this.columnNames,
				this.sourceColumnTypes, this.targetColumnTypes, this.comparisonOptions, this.keyOffsets );

		public int[] KeyOffsets
		{
			get => this.keyOffsets;
			init { this.keyOffsets = value; this.nonKeyOffsets = null; }
		}

		private int[] GetNonKeyOffsets()
		{
			// The array size assumes key positions are distinct and below the source column count.
			// For 5 columns with keys {0, 3}, the loop skips 0 and 3 and fills the array with [1,
			// 2, 4].
			var nonKeyOffsets = new int[SourceColumnTypes.Length - KeyOffsets.Length];

			var nonKeyOffsetIndex = 0;
			var keyOffsets = KeyOffsets.AsSpan();

			for (var recordColumnOffset = 0; recordColumnOffset < SourceColumnTypes.Length; recordColumnOffset++)
			{
				if (keyOffsets.Contains( recordColumnOffset ))
					continue;

				nonKeyOffsets[nonKeyOffsetIndex] = recordColumnOffset;
				nonKeyOffsetIndex++;
			}

			return nonKeyOffsets;
		}
	}
}
