/*
 * Models a routine parameter whose name, direction and data type are set by the full constructor
 * or by ReadXml, while the input and output values can be set freely. WriteXml stores name,
 * direction and value as child elements and ReadXml restores them, so data type and output value
 * are lost in that round trip.
 */
using System;
using System.Data;
using System.Runtime.CompilerServices;
using System.Xml;
using Meta.Interfaces;

namespace Meta
{
    public class Parameter
    {
        public Parameter(string name, ColumnDataType dataType, ParameterDirection direction)
		{
			SetName( name );
			SetDirection( direction );
			SetDataType( dataType );
		}

		/// <summary>
		/// Leaves direction at the enum's zero value, which is no named member. DirectionString and
		/// WriteXml throw until ReadXml sets a direction.
		/// </summary>
		public Parameter()
		{
		}

		private string? _name;
		public string? Name
		{
			get
			{
				return _name;
			}
		}

		private void SetName( string a )
		{
			_name = a;
		}

		private object? _value;
		public object? Value
		{
			get
			{
				return _value;
			}
			set
			{
				_value = value;
			}
		}

		private ParameterDirection _direction; 
		public ParameterDirection Direction
		{
			get
			{
				return _direction;
			}
		}

		private void SetDirection( ParameterDirection a )
		{
			_direction = a;
		}
		
		private ColumnDataType? _dataType;
		public ColumnDataType? DataType
		{
			get
			{
				return _dataType;
			}
		}

		private void SetDataType( ColumnDataType a )
		{
			_dataType = a;
		}

		private object? _output_value;
		public object? OutputValue
		{
			get
			{
				return _output_value;
			}
			set
			{
				_output_value = value;
			}
		}

		/// <summary>
		/// ReturnValue does not count as output here.
		/// </summary>
		public Boolean IsOutput
		{
			get
			{
				return Direction == ParameterDirection.Output || Direction == ParameterDirection.InputOutput;
			}
		}

		public String DirectionString( ParameterDirection direction)
		{
			return direction switch
			{
				ParameterDirection.Input => Meta.StandardSqlConsts.IN,
				ParameterDirection.Output => Meta.StandardSqlConsts.OUT,
				ParameterDirection.InputOutput => Meta.StandardSqlConsts.IN_OUT,
				_ => throw new SwitchExpressionException(direction),
			};
		}

		/// <summary>
		/// Needs an exact, case-sensitive match on one of the three standard keywords. Null or any
		/// other text throws SwitchExpressionException.
		/// </summary>
		public static ParameterDirection ParseDirection( string? direction)
		{
			return direction switch
			{
				Meta.StandardSqlConsts.IN => ParameterDirection.Input,
				Meta.StandardSqlConsts.OUT => ParameterDirection.Output,
				Meta.StandardSqlConsts.IN_OUT => ParameterDirection.InputOutput,
				_ => throw new SwitchExpressionException(direction),
			};
		}

		public void WriteXml(System.Xml.XmlWriter writer)
		{
			writer.WriteElementString("name", this.Name);
			writer.WriteElementString("direction", DirectionString(Direction));
			// A null value writes an empty element, which ReadXml returns as an empty string, not
			// as null.
			writer.WriteElementString("value", this.Value?.ToString());
		}

		/// <summary>
		/// Elements other than the three known ones are skipped, and a missing element leaves its
		/// field as it was. Value always comes back as text, so an integer 42 returns as the string
		/// "42".
		/// </summary>
		public void ReadXml(System.Xml.XmlNode parentNode)
		{
            foreach (XmlNode n in parentNode.ChildNodes)
            {
                string? s = n.Name;

                switch( s )
                {

                    case "name":
                        SetName( n.InnerText );
                        break;
                    case "direction":
                        SetDirection(ParseDirection(n.InnerText));
                        break;
                    case "value":
                        this.Value = n.InnerText;
                        break;
                }
            }
		}
    }
}
