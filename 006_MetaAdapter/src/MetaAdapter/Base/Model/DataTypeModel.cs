/*
 * Wraps a column data type in a record so it can be stored and compared, and converts it to and
 * from the engine's ColumnDataType. The implicit conversion turns unset engine values into nulls,
 * and FromModel turns the nulls back into engine defaults.
 */
using Meta;

using System;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;

namespace MetaAdapter.Base.Model
{
	[DebuggerDisplay("{DebuggerDisplay,nq}")]
	public record DataTypeModel
	{
		private readonly ColumnType mColumnType;

		private readonly ColumnType? mUnderlayingType;

		private readonly int? mPrecision;

		private readonly int? mScale;

		/// <summary>
		/// Unlike the other fields, this one has a public setter, so it can change after
		/// construction.
		/// </summary>
		private QualifiedNameModel mUserTypeName;

		public ColumnType Type
		{
			get
			{
				return mColumnType;
			}
			init
			{
				mColumnType = value;
			}
		}

		public ColumnType? UnderlayingType
		{
			get
			{
				return mUnderlayingType;
			}
			init
			{
				mUnderlayingType = value;
			}
		}

		public int? Precision
		{
			get
			{
				return mPrecision;
			}
			init
			{
				mPrecision = value;
			}
		}

		public int? Scale
		{
			get
			{
				return mScale;
			}
			init
			{
				mScale = value;
			}
		}

		public QualifiedNameModel UserTypeName
		{
			get => mUserTypeName;
			set => mUserTypeName = value;
		}

		[return: NotNullIfNotNull("item")]
		public static implicit operator DataTypeModel?(ColumnDataType? item)
		{
			// A null source yields null, which is what the NotNullIfNotNull attribute on the
			// return value declares.
			if (item == null) return null;
			DataTypeModel dataTypeModel = new()
			{
				Type = item.ColumnType,
				UnderlayingType = GetUnderlayingType(item),
				UserTypeName = (QualifiedNameModel?)item.UserTypeName,
				Precision = NullIfMinusOne(item.Precision),
				Scale = NullIfMinusOne(item.Scale)
			};
			return dataTypeModel;
		}

		private static ColumnType? GetUnderlayingType(ColumnDataType obj)
		{
			// An underlying type equal to the base type is stored as null, so plain types leave
			// UnderlayingType empty.
			if (obj.UnderlyingType == obj.ColumnType) return null;
			else return obj.UnderlyingType;
		}

		public ColumnDataType FromModel(EngineType engineType)
		{
			ColumnDataType instance = new(engineType) { ColumnType = Type };
			// Falling back to Type undoes GetUnderlayingType's null, restoring an underlying type
			// equal to the base type.
			instance.UnderlyingType = UnderlayingType ?? Type;
			instance.UserTypeName = (QualifiedName)UserTypeName;
			// A null precision or scale is written back as -1.
			instance.Precision = Precision ?? -1;
			instance.Scale = Scale ?? -1;
			return instance;
		}

		/// <summary>
		/// Return the debugger display of the current <see cref="T:MetaAdapter.Base.Model.DataTypeModel" />.
		/// </summary>
		private string DebuggerDisplay => $"{nameof(DataTypeModel)} {{ Type = {Type}, Precision = {Precision}, Scale = {Scale} }}";

		/// <summary>
		/// For example, -1 becomes null, while 0, 18 and null pass through unchanged.
		/// </summary>
		internal static int? NullIfMinusOne(int? value)
		{
			if (value == -1) return null;
			else return value;
		}
	}
}
