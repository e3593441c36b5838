/*
 * Maps column types from other products onto VistaDB types, many of them the SQL Server names such
 * as DATETIME2_mssql and VARCHARMAX_mssql. It renders values as VistaDB literals and translates
 * defaults in both directions. SanitizedDataType copies the input into a VistaDB-typed result and
 * adjusts it by the original source type. RAW_ora is sent through the method once more, and money,
 * interval and VARBIT types are delegated to the base ColumnDefaultMapping. ParseDefaultValue
 * recognises getdate() and newid(), and DefaultValueString writes them back, so those two defaults
 * keep their meaning when read and written again.
 */
using System;
using System.Globalization;
using Util;
using Util.Extensions;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Databases.Postgres;

namespace Meta.Engines;

public class VistaDbEngine : BaseEngine
{
	public VistaDbEngine()
		: base()
	{
	}

	public override bool SupportsSchemas { get => false; }

	public override char ClosingDelimiter
	{
		get { return (char)QuotationMark; }
	}

	public override char OpeningDelimiter
	{
		get { return (char)QuotationMark; }
	}

	public override EngineType Type
	{
		get { return EngineType.VistaDB; }
	}

	public override int MaxIdentifierLength
	{
		get { return 64; }
	}
	
	public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
	{
		// The switch reads dataType.ColumnType, so only a recursive call can make a converted
		// result match another case.
		var result = new ColumnDataType(Type).Use(dataType);

		switch (dataType.ColumnType)
		{
			#region Number

			case ColumnType.BOOLEAN:
			{
				result.ColumnType = ColumnType.BIT;
				// A boolean becomes a one-digit BIT; DefaultValueString later maps the defaults 1
				// and 0 on such columns to True and False.
				result.Precision = 1;
				break;
			}

			case ColumnType.UI1:
			case ColumnType.I1:
			{
				// Single-byte types, signed or unsigned, widen to I2 with no size, so the unsigned
				// range 0 to 255 still fits.
				result.ColumnType = ColumnType.I2;
				result.ClearSizes();
				break;
			}

			case ColumnType.I2:
			case ColumnType.I4:
			case ColumnType.I8:
			{
				result.ClearSizes();
				break;
			}

			case ColumnType.UI2:
			case ColumnType.I3:
			case ColumnType.UI3:
			case ColumnType.YEAR:
			{
				// Three-byte types, unsigned two-byte types and YEAR widen to I4.
				result.ColumnType = ColumnType.I4;
				result.ClearSizes();
				break;
			}

			case ColumnType.TIMESTAMP_BIN:
			{
				// The type changes to I8, but the sizes are kept rather than cleared.
				result.ColumnType = ColumnType.I8;
				break;
			}

			case ColumnType.UI4:
			case ColumnType.UI8:
			{
				// Unsigned four- and eight-byte types both map to I8.
				result.ColumnType = ColumnType.I8;
				result.ClearSizes();
				break;
			}

			case ColumnType.MONEY_FRAC4:
			case ColumnType.MONEY_FRAC2:
			case ColumnType.SMALLMONEY_mssql:
			{
				result = ColumnDefaultMapping(dataType, attributes);
				break;
			}

			case ColumnType.DOUBLE:
			{
				result.ColumnType = ColumnType.FLOAT;
				break;
			}
			#endregion

			#region Date
			
			case ColumnType.TIMESTAMP:
			{
				result.ColumnType = ColumnType.DATETIME2_mssql; 
				break;
			}
			
			case ColumnType.TIMESPAN:
			case ColumnType.INTERVAL:
			{
				result = ColumnDefaultMapping(dataType, attributes);
				break;
			}

			#endregion

			#region Blob, Text
			
			case ColumnType.TIMESTAMP_WITH_TZ:
			case ColumnType.IMAGE_mssql:
			case ColumnType.BLOB:
			case ColumnType.TINYBLOB_mysql:
			case ColumnType.MEDIUMBLOB_mysql:
			case ColumnType.LONGBLOB_mysql:
			case ColumnType.LONG_RAW_ora:
			case ColumnType.OID_pg:

			case ColumnType.UserDefinedType:
			{
				// These types, including TIMESTAMP_WITH_TZ and user-defined types, become
				// VARBINARYMAX_mssql with their sizes left as copied.
				result.ColumnType = ColumnType.VARBINARYMAX_mssql;
				break;
			}
			
			case ColumnType.VARBIT:
			{
				result = ColumnDefaultMapping(dataType, attributes);
				break;
			}

			case ColumnType.RAW_ora:
			{
				result.ColumnType = ColumnType.VARBINARY;
				// No case here matches VARBINARY, so the recursive call only applies the final
				// Unknown check.
				result = SanitizedDataType(result, attributes);
				break;
			}

			case ColumnType.TEXT:
			case ColumnType.TINYTEXT_mysql:
			case ColumnType.MEDIUMTEXT_mysql:
			case ColumnType.LONGTEXT_mysql:

			case ColumnType.CITEXT:

			case ColumnType.GEOGRAPHY:
			case ColumnType.GEOMETRY:

			case ColumnType.XML:
			case ColumnType.JSON:
			case ColumnType.JSONB:

			case ColumnType.LONG_ora:
			case ColumnType.HSTORE_pg:
			{
				// Large text, spatial, XML, JSON and hstore types all become VARCHARMAX_mssql.
				result.ColumnType = ColumnType.VARCHARMAX_mssql;
				break;
			}
			#endregion

			#region Other

			case ColumnType.HIERARCHYID:
			{
				result.ColumnType = ColumnType.VARCHAR;
				result.Precision = 255;
				result.DefaultValue = null;
				break;
			}

			case ColumnType.FLOAT_binprecision:
			{
				result.ColumnType = ColumnType.FLOAT;
				// Unlike the Vertica mapping, the precision is left in binary digits rather than
				// converted.
				break;
			}

			case ColumnType.ROWID_ora:
			case ColumnType.UROWID_ora:
			{	// fixed sizes
				result.ColumnType = ColumnType.CHAR;
				result.Precision = 18;
				result.Scale = -1;
				break;    
			}

			case ColumnType.CIDR_pg:
			case ColumnType.INET_pg:
			case ColumnType.MACADDR_pg:
			{	// postgres network addressed ... they never get bigger than this
				result.ColumnType = ColumnType.VARCHAR;
				result.Precision = 50;
				break;    
			}

			case ColumnType.ENUM:
			case ColumnType.SET_mysql:
			{
				result.ColumnType = ColumnType.VARCHAR;
				result.Precision = 255;
				break;
			}
			#endregion
		}

		// This always runs last, so a result whose core format is Unknown reports
		// ColumnType.Unknown.
		if (result.Format == Meta.Model.DataTypeSizeFormat.Unknown)
			result.ColumnType = ColumnType.Unknown;
		return result;
	}

	public override string SqlValue(SimpleDataType dataType, bool notNull, object value)
	{
		if (value.IsDbNull())
		{
			// Nulls use the base rendering with no cast added.
			return base.SqlValue(dataType, notNull, value);
		}

		switch (dataType.Type)
		{
			case ColumnType.FLOAT:
			{
				// Any numeric boxed type is converted to double. Within decimal range, going through
				// decimal gives plain digits with an invariant decimal point, so 1E-05 prints as
				// 0.00001; other values use the round-trip double format.
				double d = Convert.ToDouble(value, CultureInfo.InvariantCulture);
				if (Math.Abs(d) < (double)decimal.MaxValue)
				{
					decimal f = (decimal)d;
					return f.ToString(CultureInfo.InvariantCulture);
				}
				return d.ToString("R", CultureInfo.InvariantCulture);
			}
			
			case ColumnType.BINARY:
			case ColumnType.VARBINARY:
			case ColumnType.BLOB:
				// Bytes are written as an unquoted hex literal with a 0x prefix.
				return "0x" + Util.Helper.AsBytesHexString(Util.Helper.AsBytes(value));			
			
			case ColumnType.GUID:
				return $"'{Util.Helper.ToGuid(value)}'";

		}

		return base.SqlValue(dataType, notNull, value);
	}

	public override DefaultValue ParseDefaultValue(string value, ColumnType columnType)
	{
		var result = new DefaultValue(this);

		// Blank input or NULL in any case returns the DefaultValue as constructed.
		if (string.IsNullOrWhiteSpace(value) || Util.Helper.StrEqI(value, "NULL"))
			return result;

		value = Util.Helper.TrimWrappingBrackets(value);

		if (value.ToLowerInvariant().StartsWith("dbo_") && value.EndsWith("'"))
			value = value.Substring(1);

		// The text is always stored as LiteralString, and only getdate() and newid(), ignoring
		// case, change Type.
		result.LiteralString = value;

		if (value.Equals("getdate()", StringComparison.OrdinalIgnoreCase))
			result.Type = DefaultValueType.CurrentDateTime;
		
		else if (value.Equals("newid()", StringComparison.OrdinalIgnoreCase))
			result.Type = DefaultValueType.Guid;

		return result;
	}

	public override string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType)
    {
        // some engines may represent bit as string, so sqlserver may send us a 0 or 1 which actually means the bool.
        if (columnType == ColumnType.BIT)
        {
            // This check runs before the switch, so for BIT columns it takes priority over the
            // default's own Type.
            if (defaultValue.IsAnyOf("1"))
                return "True";
	        
            if (defaultValue.IsAnyOf("0"))
                return "False";
        }

        switch (defaultValue.Type)
        {
            case DefaultValueType.None:
                return string.Empty;

            case DefaultValueType.LiteralString:
                return BaseEngine.SanitizedLiteralValue(defaultValue.LiteralString)!;
                
            case DefaultValueType.CurrentDate:
                return "getdate()";
                
            case DefaultValueType.CurrentTime:
                return "getdate()";
                
            case DefaultValueType.CurrentDateTime:
            case DefaultValueType.CurrentDateTimeUtc:
                return "getdate()";

            case DefaultValueType.MinDate:
            {
	            // Each date column type gets its own minimum-date literal. Any other column type
	            // falls through to empty text.
	            switch (columnType)
	            {
		            case ColumnType.DATE:
                    case ColumnType.DATETIME2_mssql:
			            return "'1753-01-01'";

                    case ColumnType.DATETIME:
			            return "'1753-01-01 12:00:00am'";

                    case ColumnType.SMALLDATETIME_mssql:
	                    return "'1900-01-01 00:00:00am'";
	            }

	            return string.Empty;
            }
            
            case DefaultValueType.Guid:
                // newid() is the same text that ParseDefaultValue recognises as a GUID default.
                return "newid()";
                
            case DefaultValueType.User:
                return "SUSER_SNAME()";

            default:
                return defaultValue.LiteralString;
        }
    }
}
