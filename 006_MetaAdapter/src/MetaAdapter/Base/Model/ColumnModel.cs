/*
 * Describes one table column in a form the engine does not shape, so a column can be built from
 * engine metadata and written back to it. The implicit conversion copies a TableColumn into a new
 * immutable model. FromModel writes the model onto an existing TableColumn, rebuilding the data
 * type and default value for that column's engine. Equality compares every property, including
 * array values, which are compared without regard to their order.
 */
using System.Diagnostics;
using Meta.Interfaces;
using Meta.Model;
using Util.Json.Attributes;
using ToJsonAttribute = Util.Json.Attributes.ToJsonAttribute;
using System.Diagnostics.CodeAnalysis;
using Meta;
using System.Collections.Immutable;
using System.Linq;

namespace MetaAdapter.Base.Model;

[ToJson(IgnoreEmptyCollection = true)]
[DebuggerDisplay("{DebuggerDisplay,nq}")]
public class ColumnModel : IEquatable<ColumnModel>
{
    /// <summary>
    /// Used by the debugger display and also by EqualsCore, so it takes part in equality.
    /// </summary>
    private string DebuggerDisplay => StringResolver.GetString(1332240565) + StringResolver.GetString(1332326976) + Name + StringResolver.GetString(1332343630) + DataTypeModel?.Type;

    /// <summary>
    /// 컬럼 이름
    /// </summary>
    public string? Name { get; init; }

    /// <summary>
    /// Not null flag
    /// </summary>
    public bool NotNull { get; init; }

    /// <summary>
    /// 데이터 타입
    /// </summary>
	public DataTypeModel? DataTypeModel { get; init; }

    /// <summary>
    /// True if is computed column
    /// </summary>
    public bool IsComputed { get; init; }

    /// <summary>
    /// Compute Expr
    /// </summary>
    public string? ComputeExpression { get; init; }

    /// <summary>
    /// Default value of the column in literal expression
    /// </summary>
    public string? DefaultValue { get; init; }

    /// <summary>
    /// 컬럼 설명
    /// </summary>
	public string? Comment { get; init; }

    /// <summary>
    /// Column collation
    /// </summary>
    public string? Collation { get; init; }

    /// <summary>
    /// Column case specific
    /// </summary>
    public bool? CaseSpecific { get; init; }

    /// <summary>
    /// Character set name (teradata, mysql)
    /// </summary>
    public string? CharacterSet { get; init; }

    /// <summary>
    /// True if prop is persisted
    /// </summary>
    public bool IsPersisted { get; init; }

    /// <summary>
    /// Flag of increasing column
    /// </summary>
    public bool Incrementing { get; init; }

    /// <summary>
    /// Seed of increasing col (default = 0)
    /// *Decreasing OK
    /// </summary>
    public long IncrementingSeed { get; init; }

    /// <summary>
    /// Increment value of inc col
    /// *Decreasing OK
    /// </summary>
    public long IncrementingIncrement { get; init; }

    /// <summary>
    /// Inner data type of array
    /// </summary>
    public ColumnType? ArrayDataType { get; init; }

    /// <summary>
    /// Array values. (KDB)
    /// </summary>
    public ImmutableArray<string> ArrayValues { get; init; } = ImmutableArray<string>.Empty;

	/// <summary>
	/// A null column converts to null. CaseSpecific and CharacterSet are copied from the column.
	/// </summary>
	[return: NotNullIfNotNull("item")]
	public static implicit operator ColumnModel(TableColumn? item)
	{
		if (item == null)
		{
			return null;
		}
		// ArrayValues is empty when the column has no data type or that type has no values.
		ColumnModel result = new ColumnModel
		{
			Name = item.Name,
			DataTypeModel = item.DataType,
			NotNull = item.NotNull,
			DefaultValue = item.Default?.LiteralString,
			Collation = item.Collation,
			CaseSpecific = item.CaseSpecific,
			CharacterSet = item.CharacterSet,
			Comment = item.Comment,
			IsComputed = item.IsComputed,
			ComputeExpression = item.ComputeExpression,
			IsPersisted = item.IsPersisted,
			Incrementing = item.Incrementing,
			IncrementingSeed = item.IncrementingSeed,
			IncrementingIncrement = item.IncrementingIncrement,
			ArrayDataType = item.DataType?.ArrayElementType?.ColumnType,
			ArrayValues = [..item.DataType?.Values ?? []]
		};
		return result;
	}

	/// <summary>
	/// Changes the given column in place and returns that same instance. The engine is taken from
	/// the column itself.
	/// </summary>
	public TableColumn FromModel(TableColumn item)
	{
		IEngine engine = item.Engine;
        item.Name = Name;
        item.NotNull = NotNull;
        // With no DataTypeModel, the column keeps its current data type and values.
        if (DataTypeModel != null)
        {
			item.DataType = DataTypeModel.FromModel(engine.Type);
			item.DataType.Values = [..ArrayValues];
        }
		// Runs after the data type is set because it depends on it. It also applies to a data type
		// the column already had.
		if (ArrayDataType != null && item.DataType != null)
		{
			item.DataType.ArrayElementType = new ColumnDataType(engine.Type, new SimpleDataType(ArrayDataType.Value));
        }
        // Runs last among the type-dependent steps so the default is parsed with the new column
        // type. The type is Unknown when the column has none.
        item.Default = engine.ParseDefaultValue(DefaultValue, item.DataType?.ColumnType ?? ColumnType.Unknown);
        item.Collation = Collation;
        item.CaseSpecific = CaseSpecific;
        item.CharacterSet = CharacterSet;
        item.Comment = Comment;
        item.IsComputed = IsComputed;
        item.ComputeExpression = ComputeExpression;
        item.IsPersisted = IsPersisted;
		item.Incrementing = Incrementing;
		item.IncrementingSeed = IncrementingSeed;
		item.IncrementingIncrement = IncrementingIncrement;
        return item;
    }

	/// <summary>
	/// Lengths must match, and every value here must appear in the other. Order is ignored, so
	/// ["a","b"] equals ["b","a"].
	/// </summary>
	private bool ArrayValuesEqual(ColumnModel other)
	{
		return ArrayValues.Length == other.ArrayValues.Length && ArrayValues.Except(other.ArrayValues).ToArray().Length == 0;
	}

	/// <summary>
	/// The static Equals treats two nulls as equal and one null as unequal, then calls
	/// Equals(object).
	/// </summary>
	public static bool operator ==(ColumnModel? left, ColumnModel? right)
	{
		return Equals(left, right);
	}

	public static bool operator !=(ColumnModel? left, ColumnModel? right)
	{
		return !Equals(left, right);
	}

	/// <summary>
	/// Strings are compared with ordinal, case-sensitive equality.
	/// </summary>
	private static bool EqualsCore(ColumnModel left, ColumnModel right)
	{
		return Equals(left.Name, right.Name)
			&& left.NotNull == right.NotNull
			&& Equals(left.DataTypeModel, right.DataTypeModel)
			&& left.IsComputed == right.IsComputed
			&& Equals(left.ComputeExpression, right.ComputeExpression)
			&& Equals(left.DefaultValue, right.DefaultValue)
			&& Equals(left.Comment, right.Comment)
			&& Equals(left.Collation, right.Collation)
			&& Equals(left.CaseSpecific, right.CaseSpecific)
			&& Equals(left.CharacterSet, right.CharacterSet)
			&& left.IsPersisted == right.IsPersisted
			&& left.Incrementing == right.Incrementing
			&& left.IncrementingSeed == right.IncrementingSeed
			&& left.IncrementingIncrement == right.IncrementingIncrement
			&& Equals(left.ArrayDataType, right.ArrayDataType)
			&& Equals(left.DebuggerDisplay, right.DebuggerDisplay)
			&& left.ArrayValuesEqual(right);
	}

	public virtual bool Equals(ColumnModel? other)
	{
		if (ReferenceEquals(null, other))
		{
			return false;
		}
		if (ReferenceEquals(this, other))
		{
			return true;
		}
		return EqualsCore(this, other);
	}

	public override bool Equals(object? obj)
	{
		if (ReferenceEquals(null, obj))
		{
			return false;
		}
		if (ReferenceEquals(this, obj))
		{
			return true;
		}
		// Requires the exact same runtime type, so a subclass instance never equals a base
		// ColumnModel here.
		if (GetType() != obj.GetType())
		{
			return false;
		}
		return EqualsCore(this, (ColumnModel)obj);
	}
}
