/*
 * Maps source column types and identifiers for the Fabric targets, building on the SQL Server
 * engine: it sets the shared capability flags and bracket quoting, replaces path and tab
 * characters in names, and turns every source column type into one Fabric can hold. Each derived
 * engine supplies Type, and the mapping branches on it, giving the Warehouse unbounded MAX types
 * where the other targets get bounded 8000-length ones. Several cases change the type and call
 * SanitizedDataType again. Because that call is virtual, a derived override's extra limits also
 * apply to the nested result. No column default is ever produced as text for these targets.
 */
using Meta.FileStorage;
using Meta.Interfaces;
using Util;
using Util.Extensions;

namespace Meta.Engines;

public abstract class FabricEngine : SqlServerEngine
{
	protected FabricEngine() { }

	public override bool IsDataWarehouse => true;
	public override bool SupportsSchemas => true;
	public override bool SupportsCommentsCreation => false;
	public override bool AlwaysUsesEncryption => true;
	/// <summary>
	/// Identifiers are quoted as [name], matching SQL Server bracket quoting.
	/// </summary>
	public override char OpeningDelimiter => '[';
	public override char ClosingDelimiter => ']';
	public override int MaxIdentifierLength => 128;

	/// <summary>
	/// Replaces backslash, forward slash and tab with underscores without calling the SQL Server
	/// base, so "a/b\c" becomes "a_b_c"; derived engines either extend this result or replace the
	/// method.
	/// </summary>
	protected override string SanitizedIdentifierText(string name, MetadataObjectType? metaType = null)
		=> name.Replace('\\', '_').Replace('/', '_').Replace('\t', '_');

	public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
	{
		// The result starts as a ColumnDataType of this engine's Type, filled from the source
		// through Use; the cases edit this object while the switch reads the source's type.
		ColumnDataType columnDataType = new ColumnDataType(this.Type).Use(dataType);
		ColumnType columnType = dataType.ColumnType;
		switch(columnType)
		{
			case ColumnType.BIT:
			case ColumnType.BOOLEAN:
				columnDataType.ColumnType = ColumnType.BIT;
				columnDataType.ClearSizes();
				break;
			case ColumnType.UI1:
			case ColumnType.I1:
			case ColumnType.I2:
				columnDataType.ColumnType = ColumnType.I2;
				columnDataType.ClearSizes();
				break;
			case ColumnType.UI2:
			case ColumnType.I3:
			case ColumnType.UI3:
			case ColumnType.I4:
			case ColumnType.YEAR:
				columnDataType.ColumnType = ColumnType.I4;
				columnDataType.ClearSizes();
				break;
			case ColumnType.UI4:
			case ColumnType.I8:
			case ColumnType.UI8:
				columnDataType.ColumnType = ColumnType.I8;
				columnDataType.ClearSizes();
				break;
			case ColumnType.FLOAT:
				columnDataType.ColumnType = ColumnType.FLOAT;
				// FLOAT passes its precision to PrecisionLimit with the range 1 to FLOAT_MAX (53),
				// while DOUBLE below is given 53 outright.
				columnDataType.PrecisionLimit(1, FLOAT_MAX);
				break;
			case ColumnType.FLOAT_binprecision:
				columnDataType.ColumnType = ColumnType.FLOAT;
				columnDataType.Precision = OracleEngine.FromBinaryToDecimalPrecision(columnDataType.Precision);
				break;
			case ColumnType.DOUBLE:
				columnDataType.ColumnType = ColumnType.FLOAT;
				columnDataType.Precision = FLOAT_MAX;
				break;
			case ColumnType.DECIMAL:
				// Only a positive precision is bounded; a DECIMAL with precision 0 or less takes
				// the else branch and becomes DECIMAL(18,0).
				if(columnDataType.Precision > 0)
				{
					columnDataType.PrecisionLimit(1, 38);
					columnDataType.ScaleLimit(0, columnDataType.Precision);
					// When every digit is fractional and the storage format is Parquet, room is
					// made for one integer digit: DECIMAL(10,10) becomes (11,10), and at the
					// ceiling DECIMAL(38,38) becomes (38,37); other formats or null attributes
					// leave precision equal to scale.
					if(columnDataType.Precision == columnDataType.Scale && attributes != null)
					{
						switch(attributes.DataWarehouse?.StorageFormat)
						{
							case StorageFormatType.Parquet:
								if(columnDataType.Precision < 38)
									columnDataType.Precision++;
								else
									columnDataType.Scale--;
								break;
						}
					}
				}
				else
					columnDataType.SetSizes(18, 0);
				break;
			case ColumnType.MONEY_FRAC4:
			case ColumnType.MONEY_FRAC2:
			case ColumnType.SMALLMONEY_mssql:
				// Money types are handed to ColumnDefaultMapping, which replaces the working
				// object entirely; TIMESPAN, INTERVAL and VARBIT do the same further down.
				columnDataType = ColumnDefaultMapping(dataType, attributes);
				break;
			case ColumnType.CHAR:
			case ColumnType.VARCHAR:
				// Character lengths are scaled by 1.5 and truncated toward zero, so VARCHAR(100)
				// becomes 150 and VARCHAR(7) becomes 10.
				columnDataType.Precision = (int) (columnDataType.Precision * 1.5);
				columnDataType.ClearScale();
				// Only the Warehouse can go past 8000: when PrecisionIsLarger(8000) holds, the
				// type becomes VARCHARMAX and is sanitized again through the MAX case, which
				// clears its sizes; other targets pass the length to PrecisionLimit with 8000 as
				// the upper bound.
				if(this.Type == EngineType.FabricWarehouse && columnDataType.PrecisionIsLarger(8000))
				{
					columnDataType.ColumnType = ColumnType.VARCHARMAX_mssql;
					columnDataType = this.SanitizedDataType(columnDataType, attributes);
				}
				else
					columnDataType.PrecisionLimit(0, 8000, 8000);
				break;
			case ColumnType.NCHAR:
				// National types become their single-byte counterparts with the length scaled,
				// then run through SanitizedDataType again so that the CHAR or VARCHAR case
				// applies its own sizing and 8000 bound.
				columnDataType.ColumnType = ColumnType.CHAR;
				columnDataType.Precision = (int) (columnDataType.Precision * 1.5);
				columnDataType = this.SanitizedDataType(columnDataType, attributes);
				break;
			case ColumnType.NVARCHAR:
				columnDataType.ColumnType = ColumnType.VARCHAR;
				columnDataType.Precision = (int) (columnDataType.Precision * 1.5);
				columnDataType = this.SanitizedDataType(columnDataType, attributes);
				break;
			case ColumnType.ROWID_ora:
			case ColumnType.UROWID_ora:
				columnDataType.ColumnType = ColumnType.CHAR;
				columnDataType.Precision = 18;
				columnDataType.ClearScale();
				break;
			case ColumnType.VARCHARMAX_mssql:
			case ColumnType.NVARCHARMAX_mssql:
			case ColumnType.TEXT:
			case ColumnType.TINYTEXT_mysql:
			case ColumnType.MEDIUMTEXT_mysql:
			case ColumnType.LONGTEXT_mysql:
			case ColumnType.NTEXT:
			case ColumnType.CITEXT:
			case ColumnType.SQLVARIANT:
			case ColumnType.GEOGRAPHY:
			case ColumnType.GEOMETRY:
			case ColumnType.XML:
			case ColumnType.ARRAY:
			case ColumnType.JSON:
			case ColumnType.JSONB:
			case ColumnType.LONG_ora:
			case ColumnType.HSTORE_pg:
				// Unbounded text, spatial, XML, JSON and similar types become VARCHARMAX with no
				// sizes on the Warehouse; on the other targets they become VARCHAR(8000) and are
				// sanitized again, so the VARCHAR case bounds them.
				if(this.Type == EngineType.FabricWarehouse)
				{
					columnDataType.ColumnType = ColumnType.VARCHARMAX_mssql;
					columnDataType.ClearSizes();
				}
				else
				{
					columnDataType.ColumnType = ColumnType.VARCHAR;
					columnDataType.Precision = 8000;
					columnDataType = this.SanitizedDataType(columnDataType, attributes);
				}
				break;
			// Types with no direct Fabric equivalent are stored as VARCHAR of a fixed width chosen
			// for each type, and their scale is cleared so no source scale carries over.
			case ColumnType.HIERARCHYID:
				columnDataType.ColumnType = ColumnType.VARCHAR;
				columnDataType.Precision = 1024;
				columnDataType.ClearScale();
				break;
			case ColumnType.INTERVAL_YEAR_MONTH:
				columnDataType.ColumnType = ColumnType.VARCHAR;
				columnDataType.Precision = 13;
				columnDataType.ClearScale();
				break;
			case ColumnType.INTERVAL_DAY_SECOND:
				columnDataType.ColumnType = ColumnType.VARCHAR;
				columnDataType.Precision = 29;
				columnDataType.ClearScale();
				break;
			case ColumnType.CIDR_pg:
			case ColumnType.INET_pg:
			case ColumnType.MACADDR_pg:
				columnDataType.ColumnType = ColumnType.VARCHAR;
				columnDataType.Precision = 50;
				columnDataType.ClearScale();
				break;
			case ColumnType.ENUM:
			case ColumnType.SET_mysql:
				columnDataType.ColumnType = ColumnType.VARCHAR;
				columnDataType.Precision = 255;
				columnDataType.ClearScale();
				break;
			// TIME is always given precision 6, and the whole datetime family, time-zone variant
			// included, collapses to DATETIME2(6).
			case ColumnType.TIME:
				columnDataType.ColumnType = ColumnType.TIME;
				columnDataType.Precision = 6;
				break;
			case ColumnType.DATETIME:
			case ColumnType.DATETIME2_mssql:
			case ColumnType.TIMESTAMP:
			case ColumnType.SMALLDATETIME_mssql:
			case ColumnType.TIMESTAMP_WITH_TZ:
				columnDataType.ColumnType = ColumnType.DATETIME2_mssql;
				columnDataType.Precision = 6;
				break;
			case ColumnType.TIMESPAN:
			case ColumnType.INTERVAL:
				columnDataType = ColumnDefaultMapping(dataType, attributes);
				break;
			case ColumnType.VARBINARY:
				// On the Warehouse a VARBINARY longer than 8000 becomes VARBINARYMAX; in every
				// other case the precision is passed to PrecisionLimit with 8000 as the upper
				// bound, so VARBINARY(16) keeps its length.
				if(this.Type == EngineType.FabricWarehouse && columnDataType.PrecisionIsLarger(8000))
				{
					columnDataType.ColumnType = ColumnType.VARBINARYMAX_mssql;
					columnDataType = this.SanitizedDataType(columnDataType, attributes);
				}
				else
				{
					columnDataType.PrecisionLimit(0, 8000, 8000);
					columnDataType.ClearScale();
				}
				break;
			case ColumnType.BINARY:
			case ColumnType.VARBINARYMAX_mssql:
			case ColumnType.IMAGE_mssql:
			case ColumnType.BLOB:
			case ColumnType.TINYBLOB_mysql:
			case ColumnType.MEDIUMBLOB_mysql:
			case ColumnType.LONGBLOB_mysql:
			case ColumnType.LONG_RAW_ora:
			case ColumnType.OID_pg:
				// Binary large objects follow the same split as text: VARBINARYMAX with no sizes
				// on the Warehouse, otherwise VARBINARY(8000) sanitized again through the
				// VARBINARY case.
				if(this.Type == EngineType.FabricWarehouse)
				{
					columnDataType.ColumnType = ColumnType.VARBINARYMAX_mssql;
					columnDataType.ClearSizes();
				}
				else
				{
					columnDataType.ColumnType = ColumnType.VARBINARY;
					columnDataType.Precision = 8000;
					columnDataType = this.SanitizedDataType(columnDataType, attributes);
				}
				break;
			case ColumnType.RAW_ora:
				columnDataType.ColumnType = ColumnType.VARBINARY;
				columnDataType = this.SanitizedDataType(columnDataType, attributes);
				break;
			// The binary TIMESTAMP is rewritten as VARBINARY with precision 8 and then passes
			// through the VARBINARY case.
			case ColumnType.TIMESTAMP_BIN:
				columnDataType.ColumnType = ColumnType.VARBINARY;
				columnDataType.Precision = 8;
				columnDataType = this.SanitizedDataType(columnDataType, attributes);
				break;
			case ColumnType.VARBIT:
				columnDataType = ColumnDefaultMapping(dataType, attributes);
				break;
			case ColumnType.UserDefinedType:
				columnDataType.ColumnType = ColumnType.Unknown;
				break;
			case ColumnType.GUID:
				// GUID is changed only for a Lakehouse whose storage format is Parquet, where it
				// is stored as VARBINARY(16); every other target or format keeps the GUID type it
				// got from Use.
				if(this.Type == EngineType.FabricLakehouse && attributes != null)
					switch(attributes.DataWarehouse?.StorageFormat)
					{
						case StorageFormatType.Parquet:
							columnDataType.ColumnType = ColumnType.VARBINARY;
							columnDataType.Precision = 16;
							break;
					}
				break;
		}
		// Whatever case ran, a result whose Format is 0 is reported as Unknown.
		if(columnDataType.Format == 0)
			columnDataType.ColumnType = ColumnType.Unknown;

		return columnDataType;
	}

	/// <summary>
	/// Returns null for every default value and column type.
	/// </summary>
	public override string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType) => null;

	/// <summary>
	/// FLOAT_MAX is the precision bound used by the FLOAT case and the fixed precision given to
	/// DOUBLE.
	/// </summary>
	public const int FLOAT_MAX = 53,
		CHAR_MAX = 8000;
	public const int BINARY_MIN = 1,
		BINARY_MAX = 8000;
}
