/*
 * Describes a Paradox target that has no schemas, uses 10-character identifiers and double-quote
 * delimiters, and turns a backslash-escaped quote into a doubled quote. SanitizedDataType narrows
 * incoming types to DECIMAL, VARCHAR, DATE and TEXT. Money types defer to the base mapping, and
 * any type not listed becomes Unknown.
 */
using Meta.Extensions;

namespace Meta.Engines;


public class ParadoxEngine : BaseEngine
{
	public ParadoxEngine()
	{
	}

	public override bool SupportsSchemas => false;

	public override char ClosingDelimiter => '"';

	public override char OpeningDelimiter => '"';

	public override string? Escape(string? value)
	{
		// Each \" sequence in the base result becomes ""; for example, a\"b becomes a""b.
		return base.Escape(value)?.Replace(@"\""", @"""""");
	}

	public override EngineType Type
	{
		get
		{
			return EngineType.Paradox;
		}
	}

	public override int MaxIdentifierLength
	{
		get
		{
			return 10;
		}
	}

	public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null)
	{
		var retVal = new ColumnDataType(Type).Use(dataType);

		switch (dataType.ColumnType)
		{
			// All listed integer-like types, including TIMESTAMP_BIN, become DECIMAL(10,0)
			// whatever their source width.
			case ColumnType.UI1:
			case ColumnType.I1:
			case ColumnType.I2:
			case ColumnType.UI2:
			case ColumnType.I3:
			case ColumnType.UI3:
			case ColumnType.UI4:
			case ColumnType.I8:
			case ColumnType.UI8:
			case ColumnType.YEAR:
			case ColumnType.TIMESTAMP_BIN:
				retVal.ColumnType = ColumnType.DECIMAL;
				retVal.Precision = 10;
				retVal.Scale = 0;
				break;
			case ColumnType.CHAR:
			case ColumnType.NCHAR:
			case ColumnType.NVARCHAR:
				retVal.ColumnType = ColumnType.VARCHAR;
				// Keeps the source length up to 254; for example, NCHAR(300) becomes VARCHAR(254)
				// and CHAR(20) becomes VARCHAR(20).
				retVal.Precision = Math.Min(254, dataType.Precision);
				break;
			// Booleans are stored as one-character strings.
			case ColumnType.BIT:
			case ColumnType.BOOLEAN:
				retVal.ColumnType = ColumnType.VARCHAR;
				retVal.Precision = 1;
				retVal.Scale = 0;
				break;
			case ColumnType.MONEY_FRAC4:
			case ColumnType.MONEY_FRAC2:
			case ColumnType.SMALLMONEY_mssql:
				retVal = ColumnDefaultMapping(dataType, attributes);
				break;
			// Only FLOAT_binprecision is listed; it becomes a fixed DECIMAL(19,4).
			case ColumnType.FLOAT_binprecision:
				retVal.ColumnType = ColumnType.DECIMAL;
				retVal.Precision = 19;
				retVal.Scale = 4;
				break;
			case ColumnType.TIME:
			case ColumnType.DATE:
			case ColumnType.DATETIME2_mssql:
			case ColumnType.SMALLDATETIME_mssql:
				retVal.ColumnType = ColumnType.DATE;
				break;
			case ColumnType.HIERARCHYID:
				retVal.ColumnType = ColumnType.VARCHAR;
				retVal.Precision = 254;
				// The default is dropped along with the change of type.
				retVal.DefaultValue = null;
				break;
			// Large text, spatial, XML and JSON types all become a sizeless TEXT.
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
				retVal.ColumnType = ColumnType.TEXT;
				retVal.ClearSizes();
				break;
			case ColumnType.ROWID_ora:
			case ColumnType.UROWID_ora:
				retVal.ColumnType = ColumnType.VARCHAR;
				retVal.Precision = 18;
				retVal.Scale = 0;
				break;
			case ColumnType.GUID:
				retVal.ColumnType = ColumnType.VARCHAR;
				retVal.Precision = 36;
				retVal.Scale = 0;
				break;
			case ColumnType.CIDR_pg:
			case ColumnType.INET_pg:
			case ColumnType.MACADDR_pg:
				retVal.ColumnType = ColumnType.VARCHAR;
				retVal.Precision = 50;
				break;
			default:
				retVal.ColumnType = ColumnType.Unknown;
				break;
		}

		// A Format of 0 forces Unknown after any mapping above.
		if (retVal.Format == 0)
		{
			retVal.ColumnType = ColumnType.Unknown;
		}

		return retVal;
	}
}
