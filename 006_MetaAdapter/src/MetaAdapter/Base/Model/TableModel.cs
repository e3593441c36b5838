/*
 * Models a table: its size, row count, distribution, partitioning, columns, indexes and foreign
 * keys. It converts both ways with the core table object. The implicit operator reads a core table
 * into immutable arrays of model items. FromModel asks the core database for a new table and fills
 * it, and it draws one fresh core column from a callback for each column. Equality compares every
 * scalar value and compares the three collections as sets. The hash code uses only the scalar
 * values, so equal tables always hash alike.
 */
using Meta;
using System.Collections.Immutable;
using System.Diagnostics;
using Util.Extensions;
using Util.Json.Attributes;

namespace MetaAdapter.Base.Model;

/// <summary>
/// Represents a modeled database table.
/// </summary>
[ToJson(IgnoreEmptyCollection = true)]
[DebuggerDisplay("{DebuggerDisplay,nq}")]
public class TableModel(QualifiedNameModel name) : IEquatable<TableModel>
{
	/// <summary>
	/// Gets the <see cref="TableModel">modeled table</see> size in bytes.
	/// </summary>
	public long? Bytes { get; init; }
	/// <summary>
	/// Gets the amount of rows in the <see cref="TableModel">modeled table</see>.
	/// </summary>
	public long? Records { get; init; }
	/// <summary>
	/// Gets the <see cref="TableModel">modeled table</see>'s data distribution.
	/// </summary>
	public string? Distribution { get; init; }
	/// <summary>
	/// Gets an array with the name of all the columns that are part of the <see cref="TableModel">modeled table</see>'s
	/// hash-based distribution.
	/// </summary>
	public string[]? HashDistributionColumns { get; init; } = [];
	/// <summary>
	/// Gets the <see cref="TableModel">modeled table</see>'s partitioning information.
	/// </summary>
	public PartitioningModel? Partitioning { get; init; }
	/// <summary>
	/// Gets the <see cref="ColumnModel">columns</see> in the <see cref="TableModel">modeled table</see>.
	/// </summary>
	/// <remarks>Gets an empty array if there are no columns defined in the <see cref="TableModel">modeled table</see>.</remarks>
	public ImmutableArray<ColumnModel> Columns { get; init; } = [];
	/// <summary>
	/// Gets the <see cref="IndexModel">indexes</see> in the <see cref="TableModel">model table</see>.
	/// </summary>
	/// <remarks>Gets an empty array if there are no indexes defined in the <see cref="TableModel">modeled table</see>.</remarks>
	public ImmutableArray<IndexModel> Indexes { get; init; } = [];
	/// <summary>
	/// Gets the <see cref="FkModel">foreign keys</see> in the <see cref="TableModel">table model</see>.
	/// </summary>
	/// <remarks>Gets an empty array if there are no foreign keys defined in the <see cref="TableModel">modeled table</see>.</remarks>
	public ImmutableArray<FkModel> Constraints { get; init; } = [];
	/// <summary>
	/// Gets the name of the <see cref="TableModel">modeled table</see>.
	/// </summary>
	public QualifiedNameModel Name { get; init; } = name;
	/// <summary>
	/// Gets the comment of the <see cref="TableModel">modeled table</see>.
	/// </summary>
	public string? Comment { get; init; }
	/// <summary>
	/// Gets or sets the definition script of the <see cref="TableModel">modeled table</see>.
	/// </summary>
	/// <remarks>
	/// This property is meant to store the mapped definition script, to avoid subsequent mappings..
	/// Use <see cref="FromModel"/> to create a core table.
	/// </remarks>
	public string? DefinitionMapped { get; set; }

	/// <summary>
	/// Converts a <see cref="Meta.Model.Table">core table</see> into a <see cref="TableModel">modeled table</see>.
	/// </summary>
	/// <param name="item">The core table to convert.</param>
	public static implicit operator TableModel?(Meta.Model.Table? item)
	{
		// A null core table maps to null, so the operator also works on optional values.
		if (item is null)
			return null;

		var columns = new List<ColumnModel>();
		// Adding each core column to a list of ColumnModel converts it to that type. A null
		// collection leaves the list empty, so Columns becomes an empty array rather than a
		// default one.
		item.Columns?.ForEach(column => columns.Add(column));

		var indexes = new List<IndexModel>();
		item.Indexes?.ForEach(index => indexes.Add(index));

		var constraints = new List<FkModel>();
		item.Constraints?.ForEach(constraint => constraints.Add(constraint));

		return new TableModel(item.Name)
		{
			Comment = item.Comment,
			DefinitionMapped = item.DefinitionMapped,
			Bytes = item.Bytes,
			Records = item.Records,
			Distribution = item.DistributionPolicy,
			HashDistributionColumns = item.HashDistributionColumns,
			Partitioning = item.Partitioning,
			Columns = [.. columns],
			Indexes = [.. indexes],
			Constraints = [.. constraints],
		};
	}

	/// <summary>
	/// Converts the <see cref="TableModel">modeled table</see> into a <see cref="Meta.Model.Table">core table</see>.
	/// </summary>
	/// <param name="database">The core database with a table to fill.</param>
	/// <param name="getColumn">A function to get a new core column.</param>
	/// <returns>A core table if possible, otherwise <see langword="null"/>.</returns>
	public Meta.Model.Table? FromModel(Meta.Database? database, Func<Meta.Model.TableColumn> getColumn)
	{
		// Without a database there is nowhere to create the table, so null is returned and
		// getColumn is never called.
		if (database is null)
			return null;

		Meta.Model.Table table = database.NewTable(Name);

		table.Comment = Comment;
		table.DefinitionMapped = DefinitionMapped;
		table.Bytes = Bytes;
		table.Records = Records;
		table.DistributionPolicy = Distribution;
		table.HashDistributionColumns = HashDistributionColumns;
		table.Partitioning = Partitioning;
		// getColumn is called once per column to supply a core column, which column.FromModel
		// fills. With three columns the callback runs three times, in column order.
		Columns.ForEach(column => table.AddColumn(column.FromModel(getColumn())));
		// Unlike columns, indexes and foreign keys are passed straight to AddIndex and
		// AddConstraint, with no callback.
		Indexes.ForEach(index => table.AddIndex(index));
		Constraints.ForEach(constraint => table.AddConstraint(constraint));

		return table;
	}

	private bool AreAssociationsEqual(TableModel b) =>
		SameElements(Columns, b.Columns) &&
		SameElements(Indexes, b.Indexes) &&
		SameElements(Constraints, b.Constraints);

	/// <summary>
	/// Compares two arrays as sets of equal length. Order is ignored and Except drops duplicates.
	/// For example, a=[x,x,y] and b=[x,y,y] both have length 3 and a.Except(b) is empty, so the
	/// result is true. Elements are compared with T's default equality.
	/// </summary>
	internal static bool SameElements<T>(ImmutableArray<T> a, ImmutableArray<T> b) =>
		a.Length == b.Length && a.Except(b).ToArray().Length == 0;

	private string DebuggerDisplay => "Model: " + Name;

	/// <summary>
	/// object.Equals treats two nulls as equal and a single null as unequal; otherwise it calls the
	/// left side's Equals(object).
	/// </summary>
	public static bool operator ==(TableModel? left, TableModel? right) => object.Equals(left, right);

	public static bool operator !=(TableModel? left, TableModel? right) => !object.Equals(left, right);

	/// <summary>
	/// The scalars are checked first, so a mismatch there returns early, before the set comparisons
	/// run.
	/// </summary>
	private static bool AreEqual(TableModel a, TableModel b) =>
		object.Equals(a.Bytes, b.Bytes) &&
		object.Equals(a.Records, b.Records) &&
		object.Equals(a.Distribution, b.Distribution) &&
		SequenceEquality.SequenceEquals(a.HashDistributionColumns, b.HashDistributionColumns) &&
		object.Equals(a.Partitioning, b.Partitioning) &&
		object.Equals(a.Name, b.Name) &&
		object.Equals(a.Comment, b.Comment) &&
		object.Equals(a.DefinitionMapped, b.DefinitionMapped) &&
		object.Equals(a.DebuggerDisplay, b.DebuggerDisplay) &&
		a.AreAssociationsEqual(b);

	/// <inheritdoc/>
	public virtual bool Equals(TableModel? other)
	{
		if (other is null)
			return false;
		if (ReferenceEquals(this, other))
			return true;

		return AreEqual(this, other);
	}

	/// <inheritdoc/>
	public override bool Equals(object? obj)
	{
		if (obj is null)
			return false;
		if (ReferenceEquals(this, obj))
			return true;

		// The exact type check keeps this overload from calling a table equal to an instance of a
		// derived type.
		return GetType() == obj.GetType() && AreEqual(this, (TableModel)obj);
	}

	/// <inheritdoc/>
	public override int GetHashCode()
	{
		// Columns, indexes and foreign keys are left out, which keeps the hash consistent with
		// their order-ignoring comparison. Tables that differ only there collide and are told
		// apart by Equals.
		int hash = Bytes?.GetHashCode() ?? 0;
		// Each step multiplies by 397 and XORs in the next hash, wrapping on overflow in the
		// default unchecked context. With Bytes null and Records 5, the hash is 0*397 ^ 5 = 5.
		hash = hash * 397 ^ (Records?.GetHashCode() ?? 0);
		hash = hash * 397 ^ (Distribution?.GetHashCode() ?? 0);
		// A null array adds nothing. Otherwise every element is mixed in, in order, and a null
		// element counts as 0.
		if (HashDistributionColumns is not null)
		{
			foreach (var column in HashDistributionColumns)
				hash = hash * 397 ^ (column?.GetHashCode() ?? 0);
		}
		hash = hash * 397 ^ (Partitioning?.GetHashCode() ?? 0);
		hash = hash * 397 ^ (Name?.GetHashCode() ?? 0);
		hash = hash * 397 ^ (Comment?.GetHashCode() ?? 0);
		hash = hash * 397 ^ (DefinitionMapped?.GetHashCode() ?? 0);
		hash = hash * 397 ^ (DebuggerDisplay?.GetHashCode() ?? 0);

		return hash;
	}
}
