/*
 * Firebird target profile: reads and writes column default values as Firebird expressions, maps
 * character set names to .NET encodings for decoding and encoding raw values, and maps source
 * column types to Firebird ones. Identifiers are double-quoted, limited to 31 characters and
 * passed through RemoveUmlauts, and schemas are not supported. SanitizedDataType rewrites some
 * types into others and calls itself again, so limits such as the 32765 character length also
 * apply to the rewritten results.
 */
using Meta.Interfaces;
using Util;
using Util.Extensions;

namespace Meta.Engines;

/// <summary>
/// This class encapsulates the protocol for a Firebird database.
/// https://firebirdsql.github.io/
/// </summary>
public class FirebirdEngine : BaseEngine
{
	public FirebirdEngine() { }

	public override EngineType Type => EngineType.Firebird;
	public override bool SupportsSchemas => false;
	public override bool CanReadViewsAsTables => true;
	public override bool CanTruncateTable => false;
	public override bool SupportsCommentsCreation => true;
	public override char ClosingDelimiter => '"';
	public override char OpeningDelimiter => '"';
	public override int MaxIdentifierLength => 31;

	/// <summary>
	/// Blank input, or text matching None through EqualsSimple, yields a DefaultValue with only the
	/// engine set, before any literal is stored.
	/// </summary>
	public override DefaultValue ParseDefaultValue(string value, ColumnType columnType)
	{
		DefaultValue defaultValue = new DefaultValue(this);
		if(value.IsNullOrWhiteSpace() || value.EqualsSimple(nameof(DefaultValueType.None)))
			return defaultValue;

		// LiteralString keeps the text exactly as read; only the copy used for matching is
		// unquoted and lower-cased, so "'NOW'" and "CURRENT_TIMESTAMP" both resolve to
		// CurrentDateTime, while anything unmatched stays a literal.
		defaultValue.LiteralString = value;
		value = Util.Helper.TrimWrappingSingleQuotes(value).ToLowerInvariant();
		defaultValue.Type = value switch
		{
			"current_date" => DefaultValueType.CurrentDate,
			"current_time" => DefaultValueType.CurrentTime,
			"current_timestamp" => DefaultValueType.CurrentDateTime,
			"now" => DefaultValueType.CurrentDateTime,
			_ => DefaultValueType.LiteralString,
		};
		return defaultValue;
	}

	/// <summary>
	/// Turns a default back into Firebird syntax: literals go through SanitizedLiteralValue, date
	/// and time kinds become context variables, MinDate is computed as 1000 years before the
	/// current timestamp, Guid yields an empty string, and any kind not listed falls back to the
	/// raw LiteralString.
	/// </summary>
	public override string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType) => defaultValue.Type switch
	{
		DefaultValueType.None => string.Empty,
		DefaultValueType.LiteralString => SanitizedLiteralValue(defaultValue.LiteralString),

		DefaultValueType.CurrentDate => "current_date",
		DefaultValueType.CurrentTime => "current_time",
		DefaultValueType.CurrentDateTime => "current_timestamp",
		DefaultValueType.CurrentDateTimeUtc => "current_timestamp", // there's no support for UTC functions

		DefaultValueType.MinDate => "dateadd(-1000 year to current_timestamp)",

		DefaultValueType.Guid => string.Empty,
		DefaultValueType.User => "current_user",
		_ => defaultValue.LiteralString,
	};

	/// <summary>
	/// Matching ignores case because the name is upper-cased first, and a null charset or an
	/// unknown name falls back to UTF-8. Names other than ASCII and the UTF-8 aliases go through
	/// Encoding.GetEncoding with a code page; on .NET most of these need CodePagesEncodingProvider
	/// registered, and GetEncoding throws without it.
	/// </summary>
	private static System.Text.Encoding GetCharsetEncoding(string charset)
		=> charset?.ToUpperInvariant() switch
		{
			"ASCII" => System.Text.Encoding.ASCII,
			"UNICODE" or "UTF-8" or "UTF8" => System.Text.Encoding.UTF8,
			"ISO8859_1" => System.Text.Encoding.GetEncoding(28591),
			"KOI8R" => System.Text.Encoding.GetEncoding(20866),
			"KOI8U" => System.Text.Encoding.GetEncoding(21866),
			"WIN1252" => System.Text.Encoding.GetEncoding(1252),
			"WIN1253" => System.Text.Encoding.GetEncoding(1253),
			"WIN1254" => System.Text.Encoding.GetEncoding(1254),
			"WIN1255" => System.Text.Encoding.GetEncoding(1255),
			"WIN1256" => System.Text.Encoding.GetEncoding(1256),
			"WIN1257" => System.Text.Encoding.GetEncoding(1257),
			"GBK" => System.Text.Encoding.GetEncoding(936),
			"BIG5" => System.Text.Encoding.GetEncoding(950),
			"ISO8859_2" => System.Text.Encoding.GetEncoding(28592),
			"WIN1250" => System.Text.Encoding.GetEncoding(1250),
			"WIN1251" => System.Text.Encoding.GetEncoding(1251),
			"WIN949" => System.Text.Encoding.GetEncoding(949),
			"SJIS_0208" or "MS_932" => System.Text.Encoding.GetEncoding(932),
			"EUCJ_0208" or "EUCJIS_0208" => System.Text.Encoding.GetEncoding(20932),
			"EUCJISX0213" => System.Text.Encoding.GetEncoding(50222),
			_ => System.Text.Encoding.UTF8,
		};

	/// <summary>
	/// Both helpers look up the encoding on every call, so a value read with charset WIN1251
	/// decodes using that code page and an unknown charset decodes as UTF-8.
	/// </summary>
	public static string GetEncodedBlob(byte[] val, string charset) => GetCharsetEncoding(charset).GetString(val);
	public static byte[] GetEncodedBytes(string val, string charset) => GetCharsetEncoding(charset).GetBytes(val);

	/// <summary>
	/// Applies the inherited identifier cleaning, then RemoveUmlauts.
	/// </summary>
	protected override string SanitizedIdentifierText(string name, MetadataObjectType? metaType = null) => base.SanitizedIdentifierText(name).RemoveUmlauts();

	public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
	{
		// Starts from a Firebird ColumnDataType filled from the source through Use; the switch
		// reads the source type, so a type that no case handles keeps what Use gave it.
		ColumnDataType columnDataType = new ColumnDataType(EngineType.Firebird).Use(dataType);

		switch(dataType.ColumnType)
		{
			// BIT becomes I2 but, unlike the integer cases below, keeps its sizes.
			case ColumnType.BIT:
				columnDataType.ColumnType = ColumnType.I2;
				break;
			case ColumnType.UI1:
			case ColumnType.I1:
			case ColumnType.I2:
				columnDataType.ColumnType = ColumnType.I2;
				columnDataType.ClearSizes();
				break;
			case ColumnType.BOOLEAN:
				// BOOLEAN becomes I2 only when MajorVersion is known and below 3; with null
				// attributes the lifted comparison is false, so the type stays BOOLEAN.
				if(attributes?.MajorVersion < 3)
					columnDataType.ColumnType = ColumnType.I2;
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
				columnDataType.ColumnType = ColumnType.I8;
				columnDataType.ClearSizes();
				break;
			case ColumnType.UI8:
				// UI8 is handed to ColumnDefaultMapping, which replaces the working object; the
				// floating-point, money and interval types below do the same.
				columnDataType = ColumnDefaultMapping(dataType, attributes);
				break;
			case ColumnType.DECIMAL:
				columnDataType.ColumnType = ColumnType.DECIMAL;
				// DECIMAL passes its precision to PrecisionLimit with the range 1 to 18.
				columnDataType.PrecisionLimit(1, 18, 18);
				break;
			case ColumnType.FLOAT:
			case ColumnType.FLOAT_binprecision:
			case ColumnType.DOUBLE:
			case ColumnType.MONEY_FRAC4:
			case ColumnType.MONEY_FRAC2:
			case ColumnType.SMALLMONEY_mssql:
				columnDataType = ColumnDefaultMapping(dataType, attributes);
				break;
			case ColumnType.DATETIME:
			case ColumnType.DATETIME2_mssql:
			case ColumnType.SMALLDATETIME_mssql:
			case ColumnType.TIMESTAMP_WITH_TZ:
				// The datetime family, time-zone variant included, becomes TIMESTAMP.
				columnDataType.ColumnType = ColumnType.TIMESTAMP;
				break;
			case ColumnType.TIMESPAN:
			case ColumnType.INTERVAL:
				columnDataType = ColumnDefaultMapping(dataType, attributes);
				break;
			case ColumnType.CHAR:
				// Lengths come from the source precision and are capped at 32765, so CHAR(40000)
				// becomes CHAR(32765) while CHAR(100) stays 100.
				columnDataType.Precision = Math.Min(dataType.Precision, 32765);
				break;
			case ColumnType.VARCHAR:
				columnDataType.Precision = Math.Min(dataType.Precision, 32765);
				break;
			case ColumnType.NCHAR:
				columnDataType.ColumnType = ColumnType.CHAR;
				// National types keep their length under the same cap but switch to the
				// unicode_fss charset.
				columnDataType.Charset = "unicode_fss";
				columnDataType.Precision = Math.Min(dataType.Precision, 32765);
				break;
			case ColumnType.NVARCHAR:
				columnDataType.ColumnType = ColumnType.VARCHAR;
				columnDataType.Charset = "unicode_fss";
				columnDataType.Precision = Math.Min(dataType.Precision, 32765);
				break;
			case ColumnType.RAW_ora:
				// RAW becomes CHAR with the OCTETS charset and runs through SanitizedDataType
				// again, where the CHAR case caps its length at 32765; VARBINARY does the same
				// through the VARCHAR case.
				columnDataType.ColumnType = ColumnType.CHAR;
				columnDataType.Charset = "OCTETS";
				columnDataType.Precision = dataType.Precision;
				columnDataType = SanitizedDataType(columnDataType, attributes);
				break;
			case ColumnType.VARBINARY:
				columnDataType.ColumnType = ColumnType.VARCHAR;
				columnDataType.Charset = "OCTETS";
				columnDataType = SanitizedDataType(columnDataType, attributes);
				break;
			case ColumnType.BINARY:
			case ColumnType.VARBINARYMAX_mssql:
			case ColumnType.IMAGE_mssql:
			case ColumnType.BLOB:
			case ColumnType.TINYBLOB_mysql:
			case ColumnType.MEDIUMBLOB_mysql:
			case ColumnType.LONGBLOB_mysql:
			case ColumnType.TIMESTAMP_BIN:
			case ColumnType.LONG_RAW_ora:
			case ColumnType.OID_pg:
			case ColumnType.UserDefinedType:
				// Binary large objects, the binary TIMESTAMP and user-defined types all become
				// BLOB.
				columnDataType.ColumnType = ColumnType.BLOB;
				break;
			case ColumnType.GUID:
				columnDataType.ColumnType = ColumnType.CHAR;
				columnDataType.Precision = 38;
				// GUID and HIERARCHYID become fixed-width text, and their DefaultValue is set to
				// null so no default stays with the rewritten column.
				columnDataType.DefaultValue = null;
				break;
			case ColumnType.HIERARCHYID:
				columnDataType.ColumnType = ColumnType.VARCHAR;
				columnDataType.Precision = 255;
				columnDataType.DefaultValue = null;
				break;
			case ColumnType.VARCHARMAX_mssql:
			case ColumnType.NVARCHARMAX_mssql:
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
				// Large text, spatial, XML and JSON types become TEXT with no sizes.
				columnDataType.ColumnType = ColumnType.TEXT;
				columnDataType.ClearSizes();
				break;
			case ColumnType.ROWID_ora:
			case ColumnType.UROWID_ora:
				columnDataType.ColumnType = ColumnType.CHAR;
				columnDataType.Precision = 18;
				// ROWID types are given a scale of -1 rather than having it cleared.
				columnDataType.Scale = -1;
				break;
			case ColumnType.ENUM:
			case ColumnType.SET_mysql:
				columnDataType.ColumnType = ColumnType.VARCHAR;
				columnDataType.Precision = 255;
				break;
			case ColumnType.CIDR_pg:
			case ColumnType.INET_pg:
			case ColumnType.MACADDR_pg:
				columnDataType.ColumnType = ColumnType.VARCHAR;
				columnDataType.Precision = 50;
				break;
			case ColumnType.VARBIT:
				columnDataType.ColumnType = ColumnType.VARCHAR;
				columnDataType.Charset = "OCTETS";
				// The VARBIT length is converted from bits to bytes, rounding up, so VARBIT(20)
				// becomes 3 bytes of VARCHAR with OCTETS, which then goes through the VARCHAR case
				// for the 32765 cap.
				columnDataType.Precision = (int) Math.Ceiling(columnDataType.Precision / 8d);
				columnDataType = SanitizedDataType(columnDataType, attributes);
				break;
		}
		// Whatever case ran, a result whose Format is 0 is reported as Unknown.
		if(columnDataType.Format == 0)
			columnDataType.ColumnType = ColumnType.Unknown;

		return columnDataType;
	}
}
