/*
 * Defines how migrated columns, values and defaults are written for an Oracle target.
 * SanitizedDataType maps each incoming column type to one the target accepts, and reruns itself
 * when a string type outgrows its limit. SqlValue renders values as SQL literals: it uses Oracle
 * functions for dates and floats, splits long strings into concatenated pieces and cuts BLOB
 * literals to LiteralCharLimit. DefaultValueString and ParseDefaultValue translate column defaults
 * in both directions. SequenceName and SequenceTriggerName clip helper object names to
 * MaxIdentifierLength, which reads the settable MaxIdentifierLengthOverride (30 unless changed).
 */
using System.Collections.Frozen;
using System.Runtime.CompilerServices;
using System.Text;
using Meta.Extensions;
using Meta.Interfaces;
using Util;
using Util.Extensions;

namespace Meta.Engines;

public class OracleEngine : BaseEngine
{
	public OracleEngine()
	{
	}

	public override char ClosingDelimiter => '"';

	public override char OpeningDelimiter => '"';

	public override string StatementDelimiter => string.Empty;

	/// <summary>
	/// Backs both MaxIdentifierLengthOverride and MaxIdentifierLength, so changing it also changes
	/// how sequence and trigger names are clipped; the setter accepts any int.
	/// </summary>
	private int MaxIdentifierLengthValue = 30;

	public int MaxIdentifierLengthOverride
	{
		get => MaxIdentifierLengthValue;
		set
		{
			MaxIdentifierLengthValue = value;
		}
	}

	public override int MaxIdentifierLength => MaxIdentifierLengthOverride;

	public override bool SupportsSchemas => true;

	public override bool CanReadViewsAsTables => true;

	public override bool SupportsCommentsCreation => true;

	public override EngineType Type
	{
		get
		{
			return EngineType.Oracle;
		}
	}

	public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null)
	{
		// retVal starts from the incoming type via Use; each case changes only the fields it sets,
		// and the others keep what Use put there.
		var retVal = new ColumnDataType(Type).Use(dataType);

		switch (dataType.ColumnType)
		{
			// Integer types become whole-number DECIMALs wide enough for their range; for example,
			// I4's 2147483647 has 10 digits, and UI8's maximum needs 20, one more than I8.
			case ColumnType.UI1:
			case ColumnType.I1:
				// 0-255
				retVal.ColumnType = ColumnType.DECIMAL;
				retVal.Precision = 3;
				retVal.ClearScale();
				break;
			case ColumnType.I2:
			case ColumnType.UI2:
			case ColumnType.YEAR: // 0000-9999
				// -32768-32767
				// 0-65535
				retVal.ColumnType = ColumnType.DECIMAL;
				retVal.Precision = 5;
				retVal.ClearScale();
				break;
			case ColumnType.I3:

				// -8388608-8388607
				retVal.ColumnType = ColumnType.DECIMAL;
				retVal.Precision = 8;
				retVal.ClearScale();
				break;
			case ColumnType.UI3:

				// 0-16777215
				retVal.ColumnType = ColumnType.DECIMAL;
				retVal.Precision = 8;
				retVal.ClearScale();
				break;
			case ColumnType.I4:

				// -2147483648-2147483647
				retVal.ColumnType = ColumnType.DECIMAL;
				retVal.Precision = 10;
				retVal.ClearScale();
				break;
			case ColumnType.UI4:
				// 0-4294967295
				retVal.ColumnType = ColumnType.DECIMAL;
				retVal.Precision = 10;
				retVal.ClearScale();
				break;
			case ColumnType.I8:
				// -9223372036854775808-9223372036854775807
				retVal.ColumnType = ColumnType.DECIMAL;
				retVal.Precision = 19;
				retVal.ClearScale();
				break;
			case ColumnType.UI8:
				// 0-18446744073709551615
				retVal.ColumnType = ColumnType.DECIMAL;
				retVal.Precision = 20;
				retVal.ClearScale();
				break;
			case ColumnType.DOUBLE:
				// 1.7976931348623157E+308
				retVal.ClearSizes();
				break;
			// These cases replace retVal entirely with the base class's ColumnDefaultMapping
			// result.
			case ColumnType.FLOAT:
			case ColumnType.FLOAT_binprecision:
				// -3.40E38
				retVal = ColumnDefaultMapping(dataType, attributes);
				break;
			case ColumnType.BIT:
			case ColumnType.BOOLEAN:
				retVal.ColumnType = ColumnType.DECIMAL;
				retVal.Precision = 1;
				break;
			case ColumnType.TIME:
			case ColumnType.DATE:
			case ColumnType.DATETIME:
			case ColumnType.DATETIME2_mssql:
			case ColumnType.TIMESTAMP:
			case ColumnType.SMALLDATETIME_mssql:
			case ColumnType.TIMESTAMP_WITH_TZ:
				// A null attributes makes this comparison false, so without version information
				// every date/time type becomes a sizeless DATE; from version 9 up, all but
				// TIMESTAMP_WITH_TZ (including TIME) become TIMESTAMP.
				if (attributes?.MajorVersion >= 9)
				{
					retVal.ColumnType = dataType.ColumnType == ColumnType.TIMESTAMP_WITH_TZ ? ColumnType.TIMESTAMP_WITH_TZ : ColumnType.TIMESTAMP;
					retVal.PrecisionLimit(-1, 9);
					// If the precision is still -1 after the limit call, it gets the maximum of 9
					// fractional digits.
					if (retVal.Precision == -1)
					{
						retVal.Precision = 9;
					}
				}
				else
				{
					retVal.ColumnType = ColumnType.DATE;
					retVal.ClearSizes();
				}
				break;
			case ColumnType.TIMESPAN:
			case ColumnType.INTERVAL:
				retVal = ColumnDefaultMapping(dataType, attributes);
				break;
			case ColumnType.CHAR:
				// The recursive call lets the VARCHAR rule promote further; for example,
				// CHAR(5000) without extended strings becomes VARCHAR(5000), which exceeds 4000
				// and ends as a sizeless TEXT. TEXT does not recurse, so the chain stops there.
				if (retVal.PrecisionIsLarger(2000))
				{
					retVal.ColumnType = ColumnType.VARCHAR;
					retVal = SanitizedDataType(retVal, attributes);
				}
				break;
			case ColumnType.NCHAR:
				if (retVal.PrecisionIsLarger(1000))
				{
					retVal.ColumnType = ColumnType.NVARCHAR;
					retVal = SanitizedDataType(retVal, attributes);
				}
				break;
			case ColumnType.VARCHAR:
				// The 32767 limit applies only when TargetDb reports SupportsExtendedStrings as
				// true; a null attributes or TargetDb gives 4000.
				if (retVal.PrecisionIsLarger(attributes?.TargetDb?.SupportsExtendedStrings == true ? 32767 : 4000))
				{
					retVal.ColumnType = ColumnType.TEXT;
					retVal = SanitizedDataType(retVal, attributes);
				}
				break;
			case ColumnType.NVARCHAR:
				// Half the VARCHAR limit by integer division, so 16383 with extended strings or
				// 2000 without.
				if (retVal.PrecisionIsLarger((attributes?.TargetDb?.SupportsExtendedStrings == true ? 32767 : 4000) / 2))
				{
					retVal.ColumnType = ColumnType.NTEXT;
					retVal = SanitizedDataType(retVal, attributes);
				}
				break;
			case ColumnType.VARCHARMAX_mssql:
			case ColumnType.TEXT:
			case ColumnType.TINYTEXT_mysql:
			case ColumnType.MEDIUMTEXT_mysql:
			case ColumnType.LONGTEXT_mysql:
			case ColumnType.CITEXT:
			case ColumnType.HSTORE_pg:
				retVal.ColumnType = ColumnType.TEXT;
				retVal.ClearSizes();
				break;
			case ColumnType.GUID:
				// RAW(16) is actually fairly ideal, as it's more space efficient than a VARCHAR(36), but not all system might have code that handles this well, e.g. .Net System.Guid type
				retVal.ColumnType = ColumnType.RAW_ora;
				retVal.Precision = 16;
				break;
			case ColumnType.ENUM:
			case ColumnType.SET_mysql:
				retVal.ColumnType = ColumnType.VARCHAR;
				retVal.Precision = 255;
				break;
			case ColumnType.MONEY_FRAC4:
			case ColumnType.MONEY_FRAC2:
			case ColumnType.SMALLMONEY_mssql:
				retVal = ColumnDefaultMapping(dataType, attributes);
				break;
			case ColumnType.NVARCHARMAX_mssql:
			case ColumnType.NTEXT:
			case ColumnType.SQLVARIANT:
			case ColumnType.JSON:
			case ColumnType.JSONB:
				retVal.ColumnType = ColumnType.NTEXT;
				retVal.ClearSizes();
				break;
			case ColumnType.HIERARCHYID:
				retVal.ColumnType = ColumnType.VARCHAR;
				retVal.Precision = 255;
				break;
			case ColumnType.GEOGRAPHY:
			case ColumnType.GEOMETRY:
				retVal.ColumnType = ColumnType.GEOMETRY;
				break;
			case ColumnType.VARBIT:
			case ColumnType.BINARY:
			case ColumnType.VARBINARY:
			case ColumnType.VARBINARYMAX_mssql:
			case ColumnType.IMAGE_mssql:
			case ColumnType.BLOB:
			case ColumnType.TINYBLOB_mysql:
			case ColumnType.MEDIUMBLOB_mysql:
			case ColumnType.LONGBLOB_mysql:
			case ColumnType.OID_pg:
			case ColumnType.UserDefinedType:
				retVal.ColumnType = ColumnType.BLOB;
				retVal.ClearSizes();
				break;
			// Binary row-version values become 8-byte RAW columns.
			case ColumnType.TIMESTAMP_BIN:
				retVal.ColumnType = ColumnType.RAW_ora;
				retVal.Precision = 8;
				break;
			case ColumnType.ARRAY:
				retVal.ColumnType = ColumnType.Unknown;
				break;
			// Unlike the other TEXT mappings, LONG keeps any sizes it arrived with.
			case ColumnType.LONG_ora:
				retVal.ColumnType = ColumnType.TEXT;
				break;
			case ColumnType.LONG_RAW_ora:
				retVal.ColumnType = ColumnType.BLOB;
				break;
			case ColumnType.CIDR_pg:
			case ColumnType.INET_pg:
			case ColumnType.MACADDR_pg:
				retVal.ColumnType = ColumnType.VARCHAR;
				retVal.Precision = 50;
				break;
			// Pass-through types keep the type and sizes set by Use.
			case ColumnType.DECIMAL:
			case ColumnType.XML:
			case ColumnType.RAW_ora:
			case ColumnType.BFILE_ora:
			case ColumnType.ROWID_ora:
			case ColumnType.UROWID_ora:
			case ColumnType.INTERVAL_YEAR_MONTH:
			case ColumnType.INTERVAL_DAY_SECOND:
			case ColumnType.TABLE:
			case ColumnType.AssemblyType:
				break;
			default:
				retVal.ColumnType = ColumnType.Unknown;
				break;
		}

		// Runs after every case, so a Format of 0 overrides even pass-through mappings.
		if (retVal.Format == 0)
		{
			retVal.ColumnType = ColumnType.Unknown;
		}

		return retVal;

	}

	/// <summary>
	/// Maximum content length kept in a BLOB literal by SqlValue; defaults to 4000 and accepts any
	/// value.
	/// </summary>
	private int LiteralCharLimitValue = 4000;
	public int LiteralCharLimit
	{
		get => LiteralCharLimitValue;
		set
		{
			LiteralCharLimitValue = value;
		}
	}

	/// <summary>
	/// Order matters: null becomes NULL first, then bools bound for numeric columns, then the
	/// per-type rendering; types with no case fall back to the base literal.
	/// </summary>
	public override string SqlValue(SimpleDataType dataType, bool notNull, object? value)
	{
		if (value.IsDbNull())
			return Constants.Sql.NULL;

		// Catches bools before the switch, so a numeric column receives 1 or 0 instead of the base
		// rendering of a bool.
		if (dataType.Type.IsNumber() && value is bool bVal)
			return bVal ? "1" : "0";

		switch (dataType.Type)
		{
			// NaN and infinities get named constants; other FLOAT values use the plain base
			// literal, while DOUBLE values are wrapped in TO_BINARY_DOUBLE.
			case ColumnType.FLOAT:
				{
					// BINARY_FLOAT VALUES
					var floatStr = GetFloatInfinityString("BINARY_FLOAT", value);

					return floatStr ?? base.SqlValue(dataType, notNull, value);
				}
			case ColumnType.DOUBLE:
				{
					// BINARY_DOUBLE VALUES
					var floatStr = GetFloatInfinityString("BINARY_DOUBLE", value);

					return floatStr ?? "TO_BINARY_DOUBLE(" + base.SqlValue(dataType, notNull, value) + ")";
				}
			case ColumnType.DATE:
				// Date in Oracle is actually a Timestamp
				return "TO_TIMESTAMP(" + value.ToSqlDate() + ",'YYYY-MM-DD')";
			case ColumnType.DATETIME:
			case ColumnType.TIMESTAMP:
				// DATETIME renders 0 fractional digits with the mask ending in '.FF', and
				// TIMESTAMP renders 7 digits with '.FF7'; TimeSpan values get a time-only mask
				// such as 'HH24:MI:SS.FF7'.
				var precision = dataType.Type == ColumnType.DATETIME ? 0 : 7;
				if (value is TimeSpan ods)
				{
					return "TO_TIMESTAMP('" + ods.ToSqlTime(precision) + "','HH24:MI:SS." + (precision > 0 ? "FF" + precision : "FF") + "')";
				}
				else
				{
					return "TO_TIMESTAMP('" + value.ToSqlDateTime(precision, 1, 9999) + "','YYYY-MM-DD HH24:MI:SS." + (precision > 0 ? "FF" + precision : "FF") + "')";
				}
			case ColumnType.TIMESTAMP_WITH_TZ:
				// Only a DateTimeOffset keeps its offset, via a TIMESTAMP literal; any other value
				// goes through TO_TIMESTAMP with 7 digits and no zone.
				if (value is DateTimeOffset dto)
				{
					return $"TIMESTAMP '{dto.ToSqlDateTimeTz(7)}'";
				}
				else
				{
					return "TO_TIMESTAMP('" + value.ToSqlDateTime(7, 1, 9999) + "','YYYY-MM-DD HH24:MI:SS." + (7 > 0 ? "FF" + 7 : "FF") + "')";
				}
			// Puts the value's string form in quotes as the first argument, with NULL as the
			// second.
			case ColumnType.GEOMETRY:
				return
					$"Sdo_Geometry('{value}',NULL)";
			// Both string families go through WrapLongSqlString with the same prefix put before
			// each chunk.
			case ColumnType.VARCHAR:
			case ColumnType.TEXT:
				return WrapLongSqlString(value, "N", dataType, notNull);
			case ColumnType.NVARCHAR:
			case ColumnType.NTEXT:
				return WrapLongSqlString(value, "N", dataType, notNull);
			case ColumnType.BLOB:
				var blobStr = base.SqlValue(dataType, notNull, value);
				// The allowance of 2 covers the literal's opening and closing quote; with the
				// default limit, a 9000-character literal keeps its first 4001 characters, and a
				// quote is appended, giving 4002.
				if (blobStr.Length <= LiteralCharLimit + 2)
					return blobStr;
				return blobStr[..(LiteralCharLimit + 1)] + "'";
		}
		return base.SqlValue(dataType, notNull, value);
	}

	/// <summary>
	/// Returns null for finite numbers and for anything that is not a float or double, which tells
	/// the caller to fall back to normal rendering; the prefix is prepended to each special name.
	/// </summary>
	private static string? GetFloatInfinityString(string tsqlNum, object? value)
	{
		string? floatStr;
		switch (value)
		{
			case float f when float.IsNaN(f):
				floatStr = tsqlNum + "_NAN";
				break;
			case float f when float.IsPositiveInfinity(f):
				floatStr = tsqlNum + "_INFINITY";
				break;
			case float f when float.IsNegativeInfinity(f):
				floatStr = "-" + tsqlNum + "_INFINITY";
				break;
			case double d when double.IsNaN(d):
				floatStr = tsqlNum + "_NAN";
				break;
			case double d when double.IsPositiveInfinity(d):
				floatStr = tsqlNum + "_INFINITY";
				break;
			case double d when double.IsNegativeInfinity(d):
				floatStr = "-" + tsqlNum + "_INFINITY";
				break;
			default:
				floatStr = null;
				break;
		}

		return floatStr;
	}

	/// <summary>
	/// Turns a parsed default back into a SQL expression; None yields an empty string rather than
	/// null.
	/// </summary>
	public override string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType)
	{
		switch (defaultValue.Type)
		{
			case DefaultValueType.None:
				return string.Empty;
			case DefaultValueType.LiteralString:

				// Case-insensitive TRUE/FALSE on a numeric column becomes 1 or 0.
				if (defaultValue.LiteralString.StrEqAnyI(["TRUE", "FALSE"]) && columnType.IsNumber())
				{
					return defaultValue.LiteralString.ToLowerInvariant() == "true" ? "1" : "0";
				}

				if (columnType.IsDateTime())
				{
					try
					{
						var dateStrRaw = defaultValue.LiteralString?.Trim() ?? string.Empty;
						// Defaults that already start with DATETIME' are passed through unchanged.
						if (dateStrRaw.HasContent() && (dateStrRaw.StartsWithSimple("DATETIME'") || dateStrRaw.StartsWithSimple("DATETIME2`")))
						{
							return dateStrRaw;
						}

						var dateStr = dateStrRaw
							.Replace("`", string.Empty)
							.Replace("'", string.Empty);
						// If parsing throws, the error is only logged, and control falls through
						// to SanitizedLiteralValue, so a bad date default still yields a literal.
						var date = dateStr.ParseDbDateTime();
						dateStr = columnType == ColumnType.TIMESTAMP ? $"TO_TIMESTAMP('{date.ToSqlDateTime(0, 1, 9999)}','YYYY-MM-DD HH24:MI:SS')" : $"TO_TIMESTAMP('{date.ToSqlDateTime(0, 1, 9999)}','YYYY-MM-DD HH24:MI:SS')";
						return dateStr;
					}
					catch (Exception ex)
					{
						Util.Helper.DebugLog("DefaultStringValue Date", ex);
					}
				}

				return SanitizedLiteralValue(defaultValue.LiteralString);

			case DefaultValueType.CurrentDate:
			case DefaultValueType.CurrentTime:
			case DefaultValueType.CurrentDateTime:
			case DefaultValueType.CurrentDateTimeUtc:
				// Every current-date kind maps to CURRENT_TIMESTAMP, whatever the column type.
				return "CURRENT_TIMESTAMP";
			case DefaultValueType.MinDate:
				return columnType == ColumnType.TIMESTAMP ? "TO_TIMESTAMP('0001-01-01 00:00:00','YYYY-MM-DD HH24:MI:SS')" : "TO_TIMESTAMP('0001-01-01 00:00:00')";
			case DefaultValueType.Guid:
				return "SYS_GUID()";
			case DefaultValueType.User:
				return "USER";
		}

		// Any type not handled above returns the raw LiteralString, which may be null.
		return defaultValue.LiteralString;
	}

	/// <summary>
	/// Built once per instance; the entries are target types that SanitizedDataType produces for
	/// large text and binary data.
	/// </summary>
	public override FrozenSet<ColumnType> NonIndexableTypes { get; } = new[]
	{
		ColumnType.TEXT,
		ColumnType.NTEXT,
		ColumnType.LONG_RAW_ora,
		ColumnType.LONG_ora,
		ColumnType.BLOB
	}.ToFrozenSet();

	/// <summary>
	/// Blank input or NULL in any case returns a default-constructed DefaultValue. LiteralString
	/// keeps the trimmed text with its quotes, while matching uses a copy with single quotes
	/// removed; for example, "  'USER' " stores 'USER' and gets type User. Text that matches
	/// nothing keeps the type the constructor set.
	/// </summary>
	public override DefaultValue ParseDefaultValue(string? value, ColumnType columnType)
	{
		var defVal = new DefaultValue(this);
		if (string.IsNullOrWhiteSpace(value) || value.StrEqI(Constants.Sql.NULL))
		{
			return defVal;
		}

		value = value.Trim();
		defVal.LiteralString = value;
		value = value.Replace("'", string.Empty);
		if (value.StrEqAnyI(["CURRENT_TIMESTAMP", Constants.Sql.CURRENT_TIMESTAMP_MYSQL, "CURRENT_DATE"]))
		{
			defVal.Type = DefaultValueType.CurrentDateTime;
		}
		else if (value.Equals("USER", StringComparison.OrdinalIgnoreCase))
		{
			defVal.Type = DefaultValueType.User;
		}
		else if (value.Equals("SYSDATE", StringComparison.OrdinalIgnoreCase))
		{
			defVal.Type = DefaultValueType.CurrentDateTime;
		}
		else if (value.StrEqAnyI(["SYS_GUID", "SYS_GUID()"]))
		{
			defVal.Type = DefaultValueType.Guid;
		}

		return defVal;
	}

	/// <summary>
	/// Both helpers read MaxIdentifierLength at call time, so set MaxIdentifierLengthOverride
	/// before generating names to keep a sequence and its trigger consistent.
	/// </summary>
	public QualifiedName SequenceName(QualifiedName tableName)
	{
		return tableName.AppendClip("SEQ", MaxIdentifierLength);
	}

	public QualifiedName SequenceTriggerName(QualifiedName tableName)
	{
		return tableName.AppendClip("TRG", MaxIdentifierLength);
	}

	/// <summary>
	/// Only backticks are removed; all other characters pass through unchanged.
	/// </summary>
	protected override string SanitizedIdentifierText(string name, MetadataObjectType? metaType = null)
	{
		return name.Replace("`", string.Empty);
	}

	/// <summary>
	/// Converts the bit-based precision of a float value to decimal
	/// </summary>
	/// <param name="binaryPrecision"></param>
	/// <returns></returns>
	public static int FromBinaryToDecimalPrecision(int binaryPrecision)
	{
		// The arithmetic is integer, so the value truncates before the +1: 53 gives 2014/126 = 15,
		// then 16; 24 gives 8; 126 gives 39, which the clamp cuts to 38; 0 or negative inputs end
		// at 1.
		var decPrecision = (int)(binaryPrecision * 38 / 126) + 1;
		decPrecision = Math.Min(Math.Max(decPrecision, 1), 38);
		return decPrecision;
	}

	/// <summary>
	/// Literals of up to 802 characters (800 of content plus quotes) are returned whole. Longer
	/// ones lose their outer quotes and are cut into 800-character pieces, each written as
	/// prefix'...' and joined with ||. For example, a 1702-character literal has end = 1701,
	/// giving pieces 1–800, 801–1600 and 1601–1700.
	/// </summary>
	private string WrapLongSqlString(object? value, string prefix, SimpleDataType dataType, bool notNull)
	{
		var sqlStr = base.SqlValue(dataType, notNull, value);
		if (sqlStr == null || sqlStr.Length <= 802)
		{
			// In a NOT NULL column, a result under two characters is replaced by a one-space
			// literal.
			if (notNull && sqlStr?.Length < 2)
				return "' '";
			return sqlStr;
		}

		var sb = new StringBuilder(sqlStr.Length + 256);
		var end = sqlStr.Length - 1;
		int next;
		for (var start = 1; start < end; start = next)
		{
			if (start > 1)
				sb.Append(" || ");
			next = Math.Min(start + 800, end);
			sb.Append(prefix).Append('\'').Append(sqlStr.AsSpan(start, next - start)).Append('\'');
		}

		return sb.ToString();
	}
}
