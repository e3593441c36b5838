/*
 * Holds a mutable, record-style snapshot of one table's metadata, with value equality, a generated
 * text form, a shallow copy and deconstruction. Every field except the label can be changed
 * through its setter. Equals and GetHashCode read the same fields in the same order. Because of
 * this, changing a field after the snapshot has been put into a hash-based collection changes its
 * hash code and the collection can no longer find it.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;

/// <summary>
/// Holds a table's name, its columns and key columns, a timestamp, its storage temperature and its storage location.
/// </summary>
/// <remarks>Two snapshots are equal when all of their values are equal.</remarks>
public sealed class TableSnapshot : IEquatable<TableSnapshot>
{
	private Meta.QualifiedName _tableName;

	private MetaAdapter.Base.Model.ColumnModel[] _columns;

	private MetaAdapter.Base.Model.ColumnModel[] _keyColumns;

	private DateTime _timestamp;

	private Meta.FileStorage.StorageTemperature _temperature;

	private TransferStatistics _storageLocation;

	private readonly string _label;

	/// <param name="tableName">The qualified name identifying the table.</param>
	/// <param name="columns">The column definitions of the table.</param>
	/// <param name="keyColumns">The key column definitions of the table.</param>
	/// <param name="timestamp">The date and time of the snapshot.</param>
	/// <param name="temperature">The storage temperature classification for the table.</param>
	/// <param name="storageLocation">The storage location of the table.</param>
	/// <param name="label">The label of the snapshot.</param>
	public TableSnapshot(Meta.QualifiedName tableName, MetaAdapter.Base.Model.ColumnModel[] columns, MetaAdapter.Base.Model.ColumnModel[] keyColumns, DateTime timestamp, Meta.FileStorage.StorageTemperature temperature, TransferStatistics storageLocation, string label)
	{
		_tableName = tableName;
		_columns = columns;
		_keyColumns = keyColumns;
		_timestamp = timestamp;
		_temperature = temperature;
		_storageLocation = storageLocation;
		_label = label;
	}

	/// <summary>
	/// The copy constructor is shallow: the column arrays and the storage location object are
	/// shared with the original, not duplicated.
	/// </summary>
	private TableSnapshot(TableSnapshot original)
	{
		_tableName = original._tableName;
		_columns = original._columns;
		_keyColumns = original._keyColumns;
		_timestamp = original._timestamp;
		_temperature = original._temperature;
		_storageLocation = original._storageLocation;
		_label = original._label;
	}

	/// <summary>
	/// The class is sealed, so this always returns the same type. This makes the type check in
	/// Equals pass for any non-null snapshot.
	/// </summary>
	private Type GetEqualityType()
	{
		return typeof(TableSnapshot);
	}

	public Meta.QualifiedName GetTableName()
	{
		return _tableName;
	}

	public void SetTableName(Meta.QualifiedName tableName)
	{
		_tableName = tableName;
	}

	public MetaAdapter.Base.Model.ColumnModel[] GetColumns()
	{
		return _columns;
	}

	public void SetColumns(MetaAdapter.Base.Model.ColumnModel[] columns)
	{
		_columns = columns;
	}

	public MetaAdapter.Base.Model.ColumnModel[] GetKeyColumns()
	{
		return _keyColumns;
	}

	public void SetKeyColumns(MetaAdapter.Base.Model.ColumnModel[] keyColumns)
	{
		_keyColumns = keyColumns;
	}

	public DateTime GetTimestamp()
	{
		return _timestamp;
	}

	public void SetTimestamp(DateTime timestamp)
	{
		_timestamp = timestamp;
	}

	public Meta.FileStorage.StorageTemperature GetTemperature()
	{
		return _temperature;
	}

	public void SetTemperature(Meta.FileStorage.StorageTemperature temperature)
	{
		_temperature = temperature;
	}

	public TransferStatistics GetStorageLocation()
	{
		return _storageLocation;
	}

	public void SetStorageLocation(TransferStatistics storageLocation)
	{
		_storageLocation = storageLocation;
	}

	/// <summary>
	/// The label is init-only, so it is the only field that cannot change after construction.
	/// </summary>
	public string Label
	{
		get => _label;
		init => _label = value;
	}

	/// <summary>
	/// The output is assembled from resource strings looked up by id, followed by the member list
	/// and a closing brace.
	/// </summary>
	public override string ToString()
	{
		StringBuilder builder = new StringBuilder(ResourceStrings.GetString(-1948836245));
		builder.Append(ResourceStrings.GetString(-1948799053));
		// PrintMembers always returns true, so a space is always added before the closing brace.
		if (PrintMembers(builder))
		{
			builder.Append(' ');
		}
		builder.Append('}');
		return builder.ToString();
	}

	private bool PrintMembers(StringBuilder builder)
	{
		// This throws InsufficientExecutionStackException instead of overflowing the stack if
		// formatting members recurses too deeply.
		RuntimeHelpers.EnsureSufficientExecutionStack();
		builder.Append(ResourceStrings.GetString(-1948836340));
		builder.Append(GetTableName());
		builder.Append(ResourceStrings.GetString(-1948836299));
		// Arrays do not override ToString, so StringBuilder.Append writes the array's type name
		// here, not the column names. The same applies to the key columns.
		builder.Append(GetColumns());
		builder.Append(ResourceStrings.GetString(-1948837172));
		builder.Append(GetKeyColumns());
		builder.Append(ResourceStrings.GetString(-1948835874));
		builder.Append(GetTimestamp().ToString());
		builder.Append(ResourceStrings.GetString(-1948835893));
		builder.Append(GetTemperature().ToString());
		builder.Append(ResourceStrings.GetString(-1948802271));
		builder.Append(GetStorageLocation());
		builder.Append(ResourceStrings.GetString(-1948835854));
		builder.Append(Label);
		return true;
	}

	public static bool operator !=(TableSnapshot left, TableSnapshot right)
	{
		return !(left == right);
	}

	/// <summary>
	/// If both sides are null, ReferenceEquals returns true. If only the left side is null, the
	/// result is false and Equals is never called on it.
	/// </summary>
	public static bool operator ==(TableSnapshot left, TableSnapshot right)
	{
		return ReferenceEquals(left, right) || (left is not null && left.Equals(right));
	}

	public override int GetHashCode()
	{
		// The type hash is mixed in first and then each field in declaration order. Each step
		// multiplies the running value by -1521134295 and adds the next field's hash. A null field
		// contributes 0 through the default comparer.
		int hash = EqualityComparer<Type>.Default.GetHashCode(GetEqualityType());
		hash = hash * -1521134295 + EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(_tableName);
		// Arrays use reference equality, so two snapshots whose column arrays hold equal elements
		// in separate arrays hash differently and compare unequal.
		hash = hash * -1521134295 + EqualityComparer<MetaAdapter.Base.Model.ColumnModel[]>.Default.GetHashCode(_columns);
		hash = hash * -1521134295 + EqualityComparer<MetaAdapter.Base.Model.ColumnModel[]>.Default.GetHashCode(_keyColumns);
		hash = hash * -1521134295 + EqualityComparer<DateTime>.Default.GetHashCode(_timestamp);
		hash = hash * -1521134295 + EqualityComparer<Meta.FileStorage.StorageTemperature>.Default.GetHashCode(_temperature);
		hash = hash * -1521134295 + EqualityComparer<TransferStatistics>.Default.GetHashCode(_storageLocation);
		return hash * -1521134295 + EqualityComparer<string>.Default.GetHashCode(_label);
	}

	public override bool Equals(object obj)
	{
		return Equals(obj as TableSnapshot);
	}

	public bool Equals(TableSnapshot other)
	{
		if (ReferenceEquals(this, other))
		{
			return true;
		}
		// The fields are compared in the same order as in GetHashCode and the check stops at the
		// first mismatch. The array fields are equal only when both snapshots hold the same array
		// instance, or when both are null.
		return other is not null
			&& GetEqualityType() == other.GetEqualityType()
			&& EqualityComparer<Meta.QualifiedName>.Default.Equals(_tableName, other._tableName)
			&& EqualityComparer<MetaAdapter.Base.Model.ColumnModel[]>.Default.Equals(_columns, other._columns)
			&& EqualityComparer<MetaAdapter.Base.Model.ColumnModel[]>.Default.Equals(_keyColumns, other._keyColumns)
			&& EqualityComparer<DateTime>.Default.Equals(_timestamp, other._timestamp)
			&& EqualityComparer<Meta.FileStorage.StorageTemperature>.Default.Equals(_temperature, other._temperature)
			&& EqualityComparer<TransferStatistics>.Default.Equals(_storageLocation, other._storageLocation)
			&& EqualityComparer<string>.Default.Equals(_label, other._label);
	}

	/// <summary>
	/// Clone returns a shallow copy through the private copy constructor. Changing elements of the
	/// returned column arrays also changes them in this snapshot.
	/// </summary>
	public TableSnapshot Clone()
	{
		return new TableSnapshot(this);
	}

	/// <summary>
	/// This lets a caller unpack a snapshot with tuple syntax. The values come out in the same
	/// order as the constructor parameters.
	/// </summary>
	public void Deconstruct(out Meta.QualifiedName tableName, out MetaAdapter.Base.Model.ColumnModel[] columns, out MetaAdapter.Base.Model.ColumnModel[] keyColumns, out DateTime timestamp, out Meta.FileStorage.StorageTemperature temperature, out TransferStatistics storageLocation, out string label)
	{
		tableName = GetTableName();
		columns = GetColumns();
		keyColumns = GetKeyColumns();
		timestamp = GetTimestamp();
		temperature = GetTemperature();
		storageLocation = GetStorageLocation();
		label = Label;
	}
}
