/*
 * Describes a user-defined type built on a system column type. Precision, scale and nullability
 * are fixed at construction; only the definition texts and the array element type can change
 * later.
 */
using Meta.Interfaces;

namespace Meta.Model
{
    public class UserDataType
        : IDatabaseObject
    {
		public UserDataType(QualifiedName name)
		{
			_name = name;
		}

		public UserDataType(QualifiedName name, ColumnDataType? dataType, bool isNullable)
		{
			_name = name;
			_nullable = isNullable;
			// When no data type is given, the base type becomes Unknown and precision and scale
			// stay at zero.
			if( dataType != null )
			{
				_systemType = dataType.ColumnType;
				_precision = dataType.Precision;
				_scale = dataType.Scale;
			}
			else
				_systemType = ColumnType.Unknown;

		}

		public UserDataType(QualifiedName name, ColumnType baseType, int precision, int scale, bool isNullable)
		{
			_name = name;
			_systemType = baseType;
			_precision = precision;
			_scale = scale;
			_nullable = isNullable;
		}

		/// <summary>True for a collection type (an Oracle VARRAY), whose ArrayElementDataType gives the element.</summary>
		public bool IsCollection { get; init; }

		private readonly QualifiedName _name;
		public QualifiedName Name
		{
			get
			{
				return _name;
			}
		}

		private readonly ColumnType _systemType;
		public ColumnType SystemType
		{
			get
			{
				return _systemType;
			}
		}

		private readonly int _precision;
		public int Precision
		{
			get
			{
				return _precision;
			}
		}

		private readonly int _scale;
		public int Scale
		{
			get
			{
				return _scale;
			}
		}

		private readonly bool _nullable;
		public bool Nullable
		{
			get
			{
				return _nullable;
			}
		}

		private string? _definition;
		public string? Definition
		{
			get
			{
				return _definition;
			}
			set
			{
				_definition = value;
			}
		}
		
		private string? _definition_mapped;
		public string? DefinitionMapped
		{
			get
			{
				return _definition_mapped;
			}
			set
			{
				_definition_mapped = value;
			}
		}

		private ColumnDataType? _array_element_dt;
		public ColumnDataType? ArrayElementDataType
		{
			get
			{
				return _array_element_dt;
			}
			set
			{
				_array_element_dt = value;
			}
		}

		public string ToReport()
		{
            // When no definition is stored, reports a placeholder CREATE TYPE line with the type's
            // name instead of returning null.
            return Definition ?? $"CREATE TYPE {Name} AS...";
		}
	}
}
