/*
 * Maps column types from other database products onto the types Vertica accepts, renders values as
 * Vertica SQL literals, and translates column defaults in both directions. SanitizedDataType
 * copies the incoming type into a result tagged with this engine's type, then rewrites that
 * result's type and sizes according to the source type. Some cases call the method again so a type
 * converted to BLOB, VARBINARY, BINARY or TEXT also goes through that type's own rules. Other
 * cases hand the whole job to the base ColumnDefaultMapping. ParseDefaultValue turns source
 * default text into a DefaultValue, and DefaultValueString writes a DefaultValue back out as
 * Vertica text, choosing by its DefaultValueType.
 */
using System;
using Meta.Databases.Postgres;
using Meta.Extensions;
using Meta.Interfaces;
using Util;
using Util.Extensions;

namespace Meta.Engines;

public class VerticaEngine : BaseEngine
{
    public VerticaEngine()
		: base()
	{
	}

	public override bool SupportsSchemas { get => true; }
    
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
		get { return EngineType.Vertica; }
	}

	public override int MaxIdentifierLength
	{
		get { return 128; }
	}
	
	public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
	{
		// The switch tests the original dataType.ColumnType, not result's, so changing
		// result.ColumnType inside a case never selects another case unless that case calls the
		// method again.
		var result = new ColumnDataType(Type).Use(dataType);

		switch (dataType.ColumnType)
		{
			#region Number

			case ColumnType.BIT:
			{
				result.ColumnType = ColumnType.BOOLEAN;
				break;
			}

			case ColumnType.UI1:
			case ColumnType.I1:
			case ColumnType.I2:
			case ColumnType.UI2:
			case ColumnType.I3:
			case ColumnType.UI3:
			case ColumnType.I4:
			case ColumnType.UI4:
			case ColumnType.I8:
			case ColumnType.UI8:
			case ColumnType.YEAR:
			{
				// Every integer width and YEAR collapses to I8, and ClearSizes drops any width
				// carried over from the source. For example, an I2 with precision 5 becomes an I8
				// with no size.
				result.ColumnType = ColumnType.I8;
				result.ClearSizes();
				break;
			}

			case ColumnType.TIMESTAMP_BIN:
			{
				// Unlike the other integer cases, the sizes are left in place here.
				result.ColumnType = ColumnType.I8;
				break;
			}
			#endregion

			#region Date
			
			case ColumnType.DATETIME:
			case ColumnType.DATETIME2_mssql:
			case ColumnType.TIMESTAMP:
			case ColumnType.SMALLDATETIME_mssql:
			{
				result.ColumnType = ColumnType.TIMESTAMP;
				break;
			}

			case ColumnType.TIMESPAN:
			case ColumnType.INTERVAL:
			{
				// ColumnDefaultMapping replaces result entirely, so nothing copied into it by Use
				// is kept.
				result = this.ColumnDefaultMapping(dataType, attributes);
				break;
			}
			#endregion

			#region Blob, Text
			case ColumnType.VARBINARY:
			{
				// For example, VARBINARY(100000) becomes BLOB, and the recursive call reaches the
				// BLOB case, which clears the size.
				if (result.PrecisionIsLarger(65000))
				{
					result.ColumnType = ColumnType.BLOB;
					result = SanitizedDataType(result, attributes);
				}
				break;
			}
			
			case ColumnType.VARBINARYMAX_mssql:
			case ColumnType.IMAGE_mssql:

			case ColumnType.BLOB:
			case ColumnType.TINYBLOB_mysql:
			case ColumnType.MEDIUMBLOB_mysql:
			case ColumnType.LONGBLOB_mysql:
			case ColumnType.LONG_RAW_ora:
			case ColumnType.OID_pg:
			{
				result.ColumnType = ColumnType.BLOB;
				result.ClearSizes();
				break;
			}
			
			case ColumnType.GUID:
			{
				result.ColumnType = ColumnType.BINARY;
				result.Precision = 16;
				// The default is dropped and the length is fixed at 16 bytes. No case matches
				// BINARY, so the recursive call only applies the final Unknown check.
				result.DefaultValue = null;
				result = SanitizedDataType(result, attributes);
				break;
			}

			case ColumnType.VARBIT:
			{
				result = this.ColumnDefaultMapping(dataType, attributes);
				break;
			}

			case ColumnType.RAW_ora:
			{
				result.ColumnType = ColumnType.VARBINARY;
				// The recursive call sends the converted type through the VARBINARY case, so a RAW
				// over 65000 ends up as BLOB.
				result = SanitizedDataType(result, attributes);
				break;
			}

			case ColumnType.VARCHARMAX_mssql:
			case ColumnType.NVARCHARMAX_mssql:

			case ColumnType.TEXT:
			case ColumnType.TINYTEXT_mysql:
			case ColumnType.MEDIUMTEXT_mysql:
			case ColumnType.LONGTEXT_mysql:

			case ColumnType.NTEXT:
			case ColumnType.CITEXT:

			case ColumnType.GEOGRAPHY:
			case ColumnType.GEOMETRY:

			case ColumnType.XML:
			case ColumnType.JSON:
			case ColumnType.JSONB:

			case ColumnType.LONG_ora:
			case ColumnType.HSTORE_pg:
			{
				result.ColumnType = ColumnType.TEXT;
				result.ClearSizes();
				break;
			}

			case ColumnType.CHAR:
			case ColumnType.VARCHAR:

			case ColumnType.NCHAR:
			case ColumnType.NVARCHAR:
			{
				// Fixed-width inputs stay fixed and varying ones stay varying, while the N
				// variants fold into CHAR or VARCHAR. For example, NVARCHAR(70000) becomes
				// VARCHAR, and the recursion then turns it into TEXT with its sizes cleared.
				result.ColumnType = (result.ColumnType.IsTextFixedWidth()) ? ColumnType.CHAR : ColumnType.VARCHAR;
				if (result.PrecisionIsLarger(65000))
				{
					result.ColumnType = ColumnType.TEXT;
					result = SanitizedDataType(result, attributes);
				}
				break;
			}

			#endregion

			#region Other
			
			case ColumnType.INTERVAL_YEAR_MONTH:
			case ColumnType.INTERVAL_DAY_SECOND:

			case ColumnType.UserDefinedType:
			{
				result.ColumnType = ColumnType.Unknown;
				break;
			}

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
				// The precision is converted from binary digits to decimal digits by
				// OracleEngine's helper. The type name alone is changed in the FLOAT_binprecision
				// case of the VistaDB engine.
				result.Precision = OracleEngine.FromBinaryToDecimalPrecision(result.Precision);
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

			case ColumnType.MONEY_FRAC4:
			case ColumnType.MONEY_FRAC2:
			case ColumnType.SMALLMONEY_mssql:
			{
				result = ColumnDefaultMapping(dataType, attributes);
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

		// This runs after every case, including the recursive ones, so any result whose core
		// format is Unknown always reports ColumnType.Unknown.
		if (result.Format == Meta.Model.DataTypeSizeFormat.Unknown)
			result.ColumnType = ColumnType.Unknown;
		return result;
	}

	public override string SqlValue(SimpleDataType dataType, bool notNull, object value)
	{
		if (value.IsDbNull())
		{
			// A null value still gets a cast to the column's type name, so the literal carries a
			// type.
			return base.SqlValue(dataType, notNull, value) + " :: " + dataType.TypeName;
		}

		switch (dataType.Type)
		{
			case ColumnType.BINARY:
			case ColumnType.VARBINARY:
			case ColumnType.BLOB:
				// Binary values are written as a quoted hex string with no prefix, unlike the 0x
				// form used for VistaDB.
				return "'" + Util.Helper.AsBytesHexString(Util.Helper.AsBytes(value)) + "'";

			case ColumnType.TIMESTAMP:
				// The timestamp, date and time cases keep the base rendering and add a Vertica
				// cast suffix.
				return base.SqlValue(dataType, notNull, value) + "::timestamp";

			case ColumnType.DATE:
				return base.SqlValue(dataType, notNull, value) + "::date";

			case ColumnType.TIME:
				return base.SqlValue(dataType, notNull, value) + "::time";
			
			case ColumnType.GUID:
				return $"'{Util.Helper.ToGuid(value)}'";
		}

		return base.SqlValue(dataType, notNull, value);
	}

	public override DefaultValue ParseDefaultValue(string value, ColumnType columnType)
	{
		var result = new DefaultValue(this);

		// Blank input or the word NULL in any case returns the DefaultValue exactly as
		// constructed.
		if (string.IsNullOrWhiteSpace(value) || Util.Helper.StrEqI(value, "NULL"))
			return result;

		value = Util.Helper.TrimWrappingBrackets(value);

		if (value.ToLowerInvariant().StartsWith("dbo_") && value.EndsWith("'"))
			value = value.Substring(1);

		// Every non-empty input keeps its text as LiteralString. Only getdate() and newid(),
		// matched without regard to case, change Type; any other value keeps the Type set by the
		// constructor.
		result.LiteralString = value;

		if (value.Equals("getdate()", StringComparison.OrdinalIgnoreCase))
			result.Type = DefaultValueType.CurrentDateTime;
		
		else if (value.Equals("newid()", StringComparison.OrdinalIgnoreCase))
			result.Type = DefaultValueType.Guid;

		return result;
	}

	public override string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType)
    {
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
                // A minimum date is written only for DATE and TIMESTAMP columns; other column
                // types get no default.
                if (columnType == ColumnType.DATE || columnType == ColumnType.TIMESTAMP)
                    return "'1753-01-01'";
                
                return string.Empty;
            }
            
            case DefaultValueType.Guid:
                // GUID defaults are written as empty text, which matches the GUID case of
                // SanitizedDataType dropping the default.
                return string.Empty;
                
            case DefaultValueType.User:
                return "SUSER_SNAME()";

            default:
                // Any other default type passes its LiteralString through without the sanitising
                // applied to LiteralString defaults.
                return defaultValue.LiteralString;
        }
    }
}
