/*
 * Adapts the generic schema model to PostgreSQL. It reads default expressions into generic
 * DefaultValue kinds and writes them back, maps any source column type to one PostgreSQL can hold,
 * and renders values as SQL literals through Escape and the inherited EscapeMode.
 * SanitizedDataType calls itself again after switching a type, so a widened FLOAT or an oversized
 * CHAR is finished by the DOUBLE or TEXT branch, and array element types are mapped the same way.
 */
namespace Meta.Databases.Postgres;

using Interfaces;
using static Meta.ColumnType;
using Meta.Extensions;
using System.Collections.Frozen;
public class PostgresEngine() : BaseEngine
{
	// https://www.postgresql.org/docs/13/functions-geometry.html#FUNCTIONS-GEOMETRY-CONV-BOX2D
	// https://www.npgsql.org/doc/types/geometric.html
	private readonly System.Collections.Frozen.FrozenSet<Meta.ColumnType> nonIndexableTypes = new [] { Meta.ColumnType.GEOGRAPHY,
		Meta.ColumnType.GEOMETRY, Meta.ColumnType.XML }.ToFrozenSet();

	/// <summary>
	/// Removes a cast suffix such as "::integer", so "'0'::integer" becomes "'0'". The match ends
	/// at the first whitespace, and a match running past one second throws
	/// RegexMatchTimeoutException.
	/// </summary>
	private static readonly System.Text.RegularExpressions.Regex s_trimCastedRegex = new("::[\\S]*", System.Text.RegularExpressions.RegexOptions.Compiled,
		System.TimeSpan.FromSeconds(1));

	public override EngineType Type => EngineType.Postgres;
	public override bool SupportsSchemas => true;
	public override char OpeningDelimiter => '"';
	public override char ClosingDelimiter => '"';
	public override int MaxIdentifierLength => 63;
	public override bool SupportsCommentsCreation => true;

	/// <summary>
	/// Default written for GUID or text columns whose default is a generated GUID; subclasses may
	/// override it.
	/// </summary>
	protected virtual string defaultValueExpression => "(select uuid_generate_v4())";

	/// <summary>
	/// Blank or NULL input gives an empty DefaultValue. Otherwise LiteralString keeps the raw text,
	/// with true and false shortened to t and f. The kind is found by stripping wrapping quotes,
	/// then every trailing ')', then every trailing '(', and lower-casing: "now()" becomes "now"
	/// and maps to CurrentDateTime, and "gen_random_uuid()" maps to Guid. Any other text stays a
	/// LiteralString.
	/// </summary>
	public override DefaultValue ParseDefaultValue(string value, ColumnType columnType)
	{
		var result = new DefaultValue(this);
		if (value.IsNullOrWhiteSpace() || value.EqualsSimple("NULL"))
			return result;
		result.LiteralString = value == "true" ? "t" : value == "false" ? "f" : value;
		string simpleValue = Util.Helper.TrimWrappingSingleQuotes(value).TrimEnd(')').TrimEnd('(').ToLowerInvariant();
		result.Type = simpleValue switch
		{
			"current_time" => DefaultValueType.CurrentTime,
			"now" or "current_timestamp" or "current_date" or "transaction_timestamp" => DefaultValueType.CurrentDateTime,
			"gen_random_uuid" => DefaultValueType.Guid,
			"uuid_generate_v4" => DefaultValueType.Guid,
			_ => DefaultValueType.LiteralString
		};
		return result;
	}

	/// <summary>
	/// The boolean checks run first, so BIT and BOOLEAN literal defaults always come out as true or
	/// false. A Guid default on a column that is neither GUID nor text becomes NULL. CurrentDate,
	/// CurrentTime and CurrentDateTime all collapse to CURRENT_TIMESTAMP, so a parsed "now()" is
	/// written back as "CURRENT_TIMESTAMP".
	/// </summary>
	public override string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType)
	{
		if ((columnType is BIT or BOOLEAN) && defaultValue.IsLiteralBoolTrue)
			return "true";
		if ((columnType is BIT or BOOLEAN) && defaultValue.IsLiteralBoolFalse)
			return "false";
		return defaultValue.Type switch
		{
			DefaultValueType.None => string.Empty, DefaultValueType.Guid when columnType == GUID || columnType.IsText() => defaultValueExpression,
			DefaultValueType.Guid => "NULL", DefaultValueType.LiteralString => SanitizedLiteralValue(defaultValue.LiteralString), DefaultValueType.CurrentDate => "CURRENT_TIMESTAMP",
			DefaultValueType.CurrentTime => "CURRENT_TIMESTAMP", DefaultValueType.CurrentDateTime => "CURRENT_TIMESTAMP",
			DefaultValueType.CurrentDateTimeUtc => "(SELECT (now() at time zone 'utc'))", DefaultValueType.MinDate => "'1900-01-01T00:00:00.000Z'",
			DefaultValueType.User => ("current_user"), _ => defaultValue.LiteralString
		};
	}
	/// <summary>
	/// Null stays null, and NUL characters are removed in every mode. The default mode doubles
	/// single quotes, so "it's" becomes "it''s". Backslash (the mode PostgresDatabase sets when
	/// standard_conforming_strings is off) and Both also double backslashes.
	/// </summary>
	[return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull(nameof(value))]
	public override string Escape(string value) => value switch
	{
		null => null, _ => (EscapeMode switch
		{
			Util.QuoteEscape.Backslash => value.Replace("\0", string.Empty).Replace("'", "''").Replace(@"\", @"\\"),
			Util.QuoteEscape.Both => value.Replace("\0", string.Empty).Replace("'", "''").Replace(@"\", @"\\"),
			_ => value.Replace("\0", string.Empty).Replace("'", "''")
		})
	};
	/// <summary>
	/// Starts from a copy of the input and rewrites only the fields each branch needs, so types
	/// with no case keep their copied settings. A result whose Format is Unknown is forced to
	/// ColumnType Unknown at the end.
	/// </summary>
	public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
	{
		var result = new ColumnDataType(Type).Use(dataType);
		switch (dataType.ColumnType)
		{
			// Integers become I2, I4 or I8 with their sizes cleared; UI1 and UI2 move up one size,
			// so UI2 becomes I4.
			case UI1:
			case I1:
			case I2:
				result.ColumnType = I2;
				result.ClearSizes();
				break;
			case UI2:
			case I3:
			case UI3:
			case I4:
			case YEAR:
				result.ColumnType = I4;
				result.ClearSizes();
				break;
			case UI4:
			case I8:
			case UI8:
				result.ColumnType = I8;
				result.ClearSizes();
				break;
			case FLOAT:
			case FLOAT_binprecision:
				// Only a known non-Postgres source triggers the widening; with no source engine
				// the comparison with false fails and FLOAT is kept. A FLOAT of precision 53 from
				// another engine becomes DOUBLE, and the recursive call clears its sizes.
				if (result.PrecisionIsLarger(24) && attributes?.SourceEngineType?.IsPostgresEngine() == false)
				{
					// When the source engine is not Postgres, and the precision of the value is larger than 24 bits, we have dataloss, so we move to a larger size
					result.ColumnType = DOUBLE;
					result = SanitizedDataType(result, attributes);
				}
				else
				{
					result.ColumnType = FLOAT;
					result.ClearSizes();
				}
				break;
			case DOUBLE:
				result.ColumnType = DOUBLE;
				result.ClearSizes();
				break;
			case MONEY_FRAC4:
			case MONEY_FRAC2:
			case SMALLMONEY_mssql:
				result = ColumnDefaultMapping(dataType, attributes);
				break;
			case TIME:
				result.PrecisionLimit(-1, 6);
				result.ClearScale();
				break;
			case DATE:
				result.ClearSizes();
				break;
			case TIMESPAN:
			case DATETIME:
			case DATETIME2_mssql:
			case TIMESTAMP:
			case SMALLDATETIME_mssql:
			case TIMESTAMP_WITH_TZ:
				// Every type here becomes TIMESTAMP, TIMESPAN included. TIMESTAMP_WITH_TZ survives
				// only when the source engine is Postgres.
				result.ColumnType = result.ColumnType == TIMESTAMP_WITH_TZ && attributes?.SourceEngineType?.IsPostgresEngine() == true ? TIMESTAMP_WITH_TZ : TIMESTAMP;
				result.PrecisionLimit(-1, 6);
				result.ClearScale();
				break;
			case CHAR:
			case VARCHAR:
			case NCHAR:
			case NVARCHAR:
				result.ColumnType = result.ColumnType.IsTextFixedWidth() ? CHAR : VARCHAR;
				// An NVARCHAR(20000000) exceeds 10485760, so it turns into TEXT, and the recursive
				// call clears its size.
				if (result.PrecisionIsLarger(10485760 /* 10MB */))
				{
					// Max allowed size of CHAR is 10MB
					result.ColumnType = TEXT;
					result = SanitizedDataType(result, attributes);
				}
				break;
			case VARCHARMAX_mssql:
			case NVARCHARMAX_mssql:
			case TEXT:
			case TINYTEXT_mysql:
			case MEDIUMTEXT_mysql:
			case LONGTEXT_mysql:
			case NTEXT:
			case LONG_ora:
				result.ColumnType = TEXT;
				result.ClearSizes();
				break;
			case ROWID_ora:
			case UROWID_ora:
				result.ColumnType = CHAR;
				result.Precision = 18;
				result.Scale = -1;
				break;
			case HIERARCHYID:
			case ENUM:
			case SET_mysql:
				result.ColumnType = VARCHAR;
				result.Precision = 255;
				result.DefaultValue = null; // NOT SUPPORTED considered as a text
				break;
			case BIT:
				result.ColumnType = BOOLEAN;
				break;
			case BINARY:
			case VARBINARY:
			case VARBINARYMAX_mssql:
			case IMAGE_mssql:
			case BLOB:
			case TINYBLOB_mysql:
			case MEDIUMBLOB_mysql:
			case LONGBLOB_mysql:
			case TIMESTAMP_BIN:
			case RAW_ora:
			case LONG_RAW_ora:
				result.ColumnType = BLOB;
				result.ClearSizes();
				break;
			case GEOGRAPHY:
				// Spatial types stay spatial only when the target reports spatial support;
				// otherwise, including when there is no target, they become XML.
				result.ColumnType = attributes?.TargetDb?.SupportsSpatial == true ? GEOGRAPHY : XML;
				break;
			case GEOMETRY:
				result.ColumnType = attributes?.TargetDb?.SupportsSpatial == true ? GEOMETRY : XML;
				result.ClearSizes();
				break;
			case SQLVARIANT:
				result.ColumnType = TEXT;
				break;
			case ARRAY:
				// An array with no element type gets an Unknown element, which is mapped the same
				// way.
				result.ArrayElementType = dataType.ArrayElementType != null
					? SanitizedDataType(dataType.ArrayElementType, attributes)
					: SanitizedDataType(new ColumnDataType(Type, Unknown), attributes);
				break;
			case INTERVAL:
				result.ColumnType = INTERVAL;
				break;
			case UserDefinedType:
				// A user-defined type that carries an element type is treated as an array; any
				// other becomes BLOB.
				if (dataType.ArrayElementType != null)
				{
					result.ColumnType = ARRAY;
					result.ArrayElementType = SanitizedDataType(dataType.ArrayElementType, attributes);
				}
				else
				{
					result.ColumnType = BLOB;
				}
				break;
		}
		if (result.Format == Meta.Model.DataTypeSizeFormat.Unknown)
		{
			result.ColumnType = Unknown;
		}
		return result;
	}
	public static string TrimCastedExpression(string item) => s_trimCastedRegex.Replace(item, string.Empty);

	/// <summary>
	/// Null and DBNull always render as NULL, whatever notNull says. A BLOB holding the bytes 01 AB
	/// renders as E'\\x01AB'. A TimeSpan of 90 seconds, or the number 90, renders as INTERVAL '90
	/// seconds'. Types with no case here go to the base engine.
	/// </summary>
	public override string SqlValue(SimpleDataType dataType, bool notNull, object value)
	{
		if (value is null or System.DBNull)
			return "NULL";
		return dataType.Type switch
		{
			BIT => $"cast({System.Convert.ToInt32(value)} as boolean)",
			ARRAY => $"{ConvertArray(value)}",
			GUID => $"'{Util.Helper.ToGuid(value)}'",
			BLOB => $"E'\\\\x" + System.Convert.ToHexString(Util.Helper.AsBytes(value)) + "'",
			OID_pg => OidToString(Util.Helper.AsBytes(value)) ?? string.Empty,
			INTERVAL => value switch
			{
				double v => IntervalSecondsValue(v),
				System.TimeSpan v => IntervalSecondsValue(v.TotalSeconds),
				_ => Util.Helper.IsNumber(value) ? IntervalSecondsValue(System.Convert.ToDouble(value)) : base.SqlValue(dataType, notNull, value)
			},
			_ => base.SqlValue(dataType, notNull, value)
		};
	}

	/// <summary>
	/// Invariant culture keeps the decimal point, so 1.5 gives INTERVAL '1.5 seconds' under any
	/// locale.
	/// </summary>
	protected virtual string IntervalSecondsValue(double seconds) => $"INTERVAL '{seconds.ToString(System.Globalization.CultureInfo.InvariantCulture)} seconds'";

	/// <summary>
	/// Builds an array literal. A string is escaped and quoted as one literal, and anything that is
	/// not enumerable gives NULL. Otherwise the elements are comma-joined inside '{...}': database
	/// nulls are written as bare NULL and the others are double-quoted, so 1, null, 2 gives
	/// '{"1",NULL,"2"}'.
	/// </summary>
	private string ConvertArray(object a)
	{
		if (a is string s)
		{
			return $"'{Escape(s)}'";
		}
		if (a is not System.Collections.IEnumerable enumerable)
		{
			return "NULL";
		}
		var result = new System.Text.StringBuilder("'{");
		bool first = true;
		foreach (var item in enumerable)
		{
			if (!first)
				result.Append(',');
			first = false;

			if (item.IsDbNull())
			{
				result.Append("NULL");
			}
			else
			{
				var itemStr = System.Convert.ToString(item, System.Globalization.CultureInfo.InvariantCulture) ?? string.Empty;
				result.Append('"')
					.Append(Escape(itemStr)
						.Replace(@"\", @"\\")
						.Replace("' '", "'',''"))
					.Append('"');
			}
		}
		result.Append("}'");
		return result.ToString();
	}

	public override System.Collections.Frozen.FrozenSet<ColumnType> NonIndexableTypes => this.nonIndexableTypes;

	public static QualifiedName SequenceName(QualifiedName tableName) => tableName.AppendClip("_seq", 30);

	/// <summary>
	/// Reads the bytes as an unsigned 32-bit OID; when ToUInt32 yields null, the literal NULL is
	/// returned.
	/// </summary>
	internal static string OidToString(byte[] bytes) => bytes.ToUInt32()?.ToString(System.Globalization.CultureInfo.InvariantCulture) ?? "NULL";
}
