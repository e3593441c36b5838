/*
 * Adapts columns, values and defaults for Access targets. SanitizedDataType rewrites a source
 * column type into one Access accepts, calling itself again after some rewrites so the new type
 * gets its own case's handling. SqlValue renders values as Access SQL literals, and
 * ParseDefaultValue turns a stored default expression into a DefaultValue. Anything not handled
 * here falls through to BaseEngine.
 */
using System;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Meta.Extensions;
using Meta.Interfaces;
using Util;

namespace Meta.Engines
{
	public class AccessEngine: BaseEngine
	{
		public AccessEngine()
		{}
		public override char OpeningDelimiter => '[';
		public override char ClosingDelimiter => ']';

		public override int MaxIdentifierLength => 64;
		
		public override Meta.EngineType Type =>EngineType.Access;
		public override bool SupportsSchemas => false;
		public override bool CanTruncateTable => false;

		public override Meta.ColumnDataType SanitizedDataType(Meta.ColumnDataType dataType, DatabaseAttributes attributes = null)
		{
			// Starts from a new ColumnDataType for this engine filled from the source via Use; a
			// source type with no case below keeps its type and sizes.
			var o = new ColumnDataType(Type).Use(dataType);
			switch (dataType.ColumnType)
			{
				case ColumnType.BOOLEAN:
					o.ColumnType = ColumnType.BIT;
					o.Precision = 1;
					break;
				case ColumnType.I1:
					o.ColumnType = ColumnType.I2;
					o.ClearSizes();
					break;
				case ColumnType.UI1:
				case ColumnType.I2:
				case ColumnType.I4:
					o.ClearSizes();
					break;
				case ColumnType.UI2:
				case ColumnType.I3:
				case ColumnType.UI3:
				case ColumnType.UI4:
				case ColumnType.I8:
				case ColumnType.UI8:
				case ColumnType.YEAR:
					o.ColumnType = ColumnType.I4;
					o.ClearSizes();
					break;
				case ColumnType.DECIMAL:
					// Only a Jet 4.0 target keeps DECIMAL, with precision capped at 28, so
					// DECIMAL(38,4) becomes DECIMAL(28,4); any other version, or null attributes,
					// turns it into FLOAT.
					if(attributes?.Version == EngineVersion.Jet_4_0)
						o.Precision = Math.Min(o.Precision, 28);
					else
						o.ColumnType = ColumnType.FLOAT;
					break;
				case ColumnType.VARCHAR:
				case ColumnType.NVARCHAR:
					// Strings longer than 255 become TEXT, or NTEXT for multi-byte types, and the
					// recursive call then runs that case, which clears the sizes; VARCHAR(100)
					// stays unchanged.
					if (o.PrecisionIsLarger(255))
					{
						o.ColumnType = o.ColumnType.IsTextMultiByte() ? ColumnType.NTEXT : ColumnType.TEXT;
						o        =  SanitizedDataType(o, attributes);
					}
					break;
				case ColumnType.DATE:
					o.ColumnType = ColumnType.DATE;
					break;
				case ColumnType.TIME:
					o.ColumnType = ColumnType.TIME;
					break;
				case ColumnType.DATETIME:
				case ColumnType.DATETIME2_mssql:
				case ColumnType.TIMESTAMP:
				case ColumnType.SMALLDATETIME_mssql:
					o.ColumnType = ColumnType.DATETIME;
					break;
				case ColumnType.TIMESPAN:
				case ColumnType.INTERVAL:
					// Interval types take whatever ColumnDefaultMapping returns for the original
					// source type.
					o = ColumnDefaultMapping(dataType, attributes);
					break;
				case ColumnType.MONEY_FRAC4:
				case ColumnType.MONEY_FRAC2:
				case ColumnType.SMALLMONEY_mssql:
					o.ColumnType = ColumnType.FLOAT;
					break;
				case ColumnType.VARBINARYMAX_mssql:
				case ColumnType.IMAGE_mssql:
				case ColumnType.BLOB:
				case ColumnType.TINYBLOB_mysql:
				case ColumnType.MEDIUMBLOB_mysql:
				case ColumnType.LONGBLOB_mysql:
				case ColumnType.TIMESTAMP_BIN:
				case ColumnType.LONG_RAW_ora:
				case ColumnType.OID_pg:
					o.ColumnType = ColumnType.BLOB;
					o.ClearSizes();
					break;
				case ColumnType.VARCHARMAX_mssql:
				case ColumnType.TEXT:
				case ColumnType.TINYTEXT_mysql:
				case ColumnType.MEDIUMTEXT_mysql:
				case ColumnType.LONGTEXT_mysql:
				case ColumnType.CITEXT:
				case ColumnType.GEOGRAPHY:
				case ColumnType.GEOMETRY:
				case ColumnType.XML:
				case ColumnType.LONG_ora:
				case ColumnType.HSTORE_pg:
					o.ColumnType = ColumnType.TEXT;
					o.ClearSizes();
					break;
				case ColumnType.NVARCHARMAX_mssql:
				case ColumnType.NTEXT:
				case ColumnType.JSON:
				case ColumnType.JSONB:
					o.ColumnType = ColumnType.NTEXT;
					o.ClearSizes();
					break;
				case ColumnType.HIERARCHYID:
					o.ColumnType   = ColumnType.VARCHAR;
					o.Precision    = 255;
					o.DefaultValue = null;
					break;
				case ColumnType.FLOAT_binprecision:
					o.ColumnType = ColumnType.FLOAT;
					break;
				case ColumnType.ROWID_ora:
				case ColumnType.UROWID_ora:
					o.ColumnType = ColumnType.CHAR;
					o.Precision  = 18;
					o.Scale      = -1;
					break;
				case ColumnType.CIDR_pg:
				case ColumnType.INET_pg:
				case ColumnType.MACADDR_pg:
					o.ColumnType = ColumnType.VARCHAR;
					o.Precision  = 50;
					break;
				case ColumnType.UserDefinedType:
					o.ColumnType = ColumnType.BLOB;
					break;
				case ColumnType.ENUM:
				case ColumnType.SET_mysql:
					o.ColumnType = ColumnType.VARCHAR;
					o.Precision  = 255;
					break;
				case ColumnType.VARBINARY:
					// A VARBINARY longer than 255, the field limit that VARCHAR has above, becomes a
					// sizeless BLOB through the recursive call; smaller ones keep type and size.
					if (o.PrecisionIsLarger(255))
					{
						o.ColumnType = ColumnType.BLOB;
						o            = SanitizedDataType(o, attributes);
					}
					break;
				case ColumnType.VARBIT:
					o = ColumnDefaultMapping(dataType, attributes);
					break;
				case ColumnType.BINARY:
				case ColumnType.RAW_ora:
					o.ColumnType = ColumnType.VARBINARY;
					// Renamed first and then run through this method again, so BINARY and RAW get
					// the VARBINARY size check above.
					o =  SanitizedDataType(o, attributes);
					break;
			}
			// Runs after every case, so a result whose Format is Unknown always reports
			// ColumnType.Unknown, whatever the case chose.
			if(o.Format == Meta.Model.DataTypeSizeFormat.Unknown)
				o.ColumnType = ColumnType.Unknown;
			return o;
		}
		public override string SqlValue(SimpleDataType dataType, bool notNull, object value)
		{
			// Null and DBNull give NULL before the type switch, whatever notNull says.
			var valueIsNull = value == null || value is DBNull;
			if(valueIsNull) return "NULL";

			string expr;

			switch (dataType.Type)
			{
				case ColumnType.GUID: expr ="'" + value.ToGuid() + "'";	break;
				case ColumnType.IMAGE_mssql: expr = "0x" + Util.Helper.AsBytesHexString(Util.Helper.AsBytes(value));	break;
				case ColumnType.DATETIME:	 	expr = FormatDateTime(value);	break;
				case ColumnType.DATETIME2_mssql:expr = FormatDateTime(value);	break;
				default:						expr = base.SqlValue(dataType, notNull, value);	break;
			}
			return expr;
		}
		/// <summary>
		/// Wraps the value in # delimiters with a year-first, 24-hour pattern.
		/// </summary>
		private static string FormatDateTime(object value)=>$"#{value:yyyy-MM-dd HH:mm:ss}#";

		public override DefaultValue ParseDefaultValue(string value, ColumnType columnType)
		{
			var o = new DefaultValue(this);
			// Empty, whitespace and NULL inputs return the fresh DefaultValue untouched; the
			// checks repeat after TrimWrappingBrackets because its result may also be empty or
			// NULL.
			if (String.IsNullOrWhiteSpace(value)) return o;

			if (Util.Helper.StrEqI(value, "NULL")) return o;
			value = value.TrimWrappingBrackets();
			if (String.IsNullOrWhiteSpace(value)) return o;
			if (Util.Helper.StrEqI(value, "NULL")) return o;

			if (value.ToLowerInvariant().StartsWith("default") && value.EndsWith("'"))
				value = value.Substring(1);
			// check for probable system functions
			o.LiteralString = value;
			// Matching uses a lower-cased copy with leading '=' removed, so "=True" matches true,
			// while LiteralString keeps the original text unless a case replaces it.
			var lcValue = value.ToLower().TrimStart('=');
			switch (lcValue)
			{
				case "null": o.Type          = DefaultValueType.None; break;
				case "false": o.LiteralString  = "0"; break;
				case "true": o.LiteralString   = "1"; break;
				// These four keywords come from StringLookup by number; the first two map to 0 and
				// 1 like false and true, and the last two mark the default as the current date.
				case var _ when lcValue == StringLookup.GetString(1332268558): o.LiteralString = "0"; break;
				case var _ when lcValue == StringLookup.GetString(1332268551): o.LiteralString = "1"; break;
				case var _ when lcValue == StringLookup.GetString(1332268569): o.Type = DefaultValueType.CurrentDate; break;
				case var _ when lcValue == StringLookup.GetString(1332266580): o.Type = DefaultValueType.CurrentDate; break;
				default:
					// newid() is matched case-insensitively and marks a Guid default; otherwise
					// text enclosed in double quotes is rewritten with single quotes, so "abc"
					// becomes 'abc', and anything else is kept as is.
					if (Util.Helper.StrEqI(value, "newid()"))
						o.Type = DefaultValueType.Guid;
					else if (new[] { ColumnType.DATETIME, ColumnType.DATETIME2_mssql }.Contains(columnType) &&
					         Regex.IsMatch(value, @"^#\d+[/\-]\d{1,2}[/\-]\d{1,2} "))
					{
						// Splits on '/' if present, else '-', and rebuilds the literal as first
						// part, second part and third part joined by dashes; the third part keeps
						// everything after the second separator.
						var p = value.Trim('#').Split(value.Contains("/") ? '/' : '-');
						o.LiteralString = $"{p[0]}-{p[1]}-{p[2]}";
					}
					else
						o.LiteralString =
							value.AsSpan().IsEnclosed('"', '"') // string literal ?
								? "'" + value.ExtractSpanExclusive('"', '"') + "'"
								: value;
					break;
			}
			
			return o;
		}

		protected override string SanitizedIdentifierText(string name, MetadataObjectType? metaType = null)
			=>name.Replace('.', '_').Replace("#", string.Empty);
	}
}
