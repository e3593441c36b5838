/*
 * Describes the data-warehouse target: backtick-quoted names, no schemas, wider identifier and
 * table-name limits, views readable as tables, and streaming support. DefaultValueString turns a
 * typed default into a BigQuery expression, and Escape prepares text values. SanitizedDataType
 * builds a fresh type for this engine from the source type and collapses it onto BigQuery's own
 * set. When a case rewrites the type into one handled by another case, it calls itself again.
 */
#region Using Directives

using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

using Meta;
using Meta.Extensions;

using Microsoft.Data.SqlClient;

using Util;
using Util.Extensions;
using Meta.Interfaces;
using Meta.Engines;

#endregion

namespace Meta.Engines
{
	#region BigQuery
	public class BigQueryEngine : BaseEngine
	{
		public BigQueryEngine() { }

		public override EngineType Type                     { get { return EngineType.BigQuery; } }

		public override char       OpeningDelimiter         { get { return '\x60'; } }
		public override char       ClosingDelimiter         { get { return '\x60'; } }
		public override bool       SupportsSchemas          { get { return false; } }
		public override int        MaxIdentifierLength      { get { return    300; } }
		public override bool       CanReadViewsAsTables      => true;
		public override bool       IsDataWarehouse           => true;
		public override int        MaxTableNameLength       { get { return   1024; } }
        public override bool       IsStreamable              => true;
        
		#region String Formatting

		public override string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType)
		{
			string result = defaultValue.LiteralString;
			// Boolean columns bypass the Type switch. Only literals recognised as true or false
			// are rewritten in lower case; any other boolean literal is returned as given.
			if(columnType == ColumnType.BOOLEAN)
			{
				if(defaultValue.IsLiteralBoolTrue)
				{
					result = "true";
				}
				else if(defaultValue.IsLiteralBoolFalse)
				{
					result = "false";
				}
			}
			else
			{
				switch(defaultValue.Type)
				{
				// A missing default yields null here, not an empty string.
				case DefaultValueType.None              : return null;
				case DefaultValueType.Guid              : return    "GENERATE_UUID()";
				case DefaultValueType.LiteralString     : return SanitizedLiteralValue(defaultValue.LiteralString);
				case DefaultValueType.CurrentDate       :
				case DefaultValueType.CurrentTime       :
				case DefaultValueType.CurrentDateTime   :
				case DefaultValueType.CurrentDateTimeUtc:
					// The function is chosen by column type, not by the default's own kind, so a
					// CurrentTime default on a DATETIME column gives CURRENT_DATETIME(). Column
					// types not listed fall back to the literal text.
					return columnType
					switch
					{
						ColumnType.TIME           => "CURRENT_TIME"       ,
						ColumnType.DATE           => "CURRENT_DATE()"     ,
						ColumnType.DATETIME       => "CURRENT_DATETIME()" ,
						ColumnType.TIMESTAMP_WITH_TZ => "CURRENT_TIMESTAMP()",
						_                         => defaultValue.LiteralString,
					};
				case DefaultValueType.MinDate           : return "DATE '1000-01-01'";
				case DefaultValueType.User              : return "SESSION_USER()";
				default                                 : return defaultValue.LiteralString;
				}
			}
			return result;
		}

		[return: NotNullIfNotNull("value")]
		public override string Escape(string? value)
		{
			// Unlike the other engines, this does not call base.Escape; a null value returns null,
			// as the NotNullIfNotNull attribute states.
			return value?
				.ReplaceSimple(@"\", @"\\")
				.ReplaceSimple(@"'", @"\'");
		}
		#endregion

		#region Data Types
		public override ColumnDataType SanitizedDataType(ColumnDataType dataType
			, DatabaseAttributes? attributes = null )
		{
			// The result starts as a new ColumnDataType for this engine, seeded from the source;
			// types the switch does not name keep what Use set.
			var result = new ColumnDataType(Type).Use(dataType);
			switch (dataType.ColumnType)
			{
				default:
					break;

				// All integers up to UI4 and I8, plus YEAR, share the single 64-bit I8 type with
				// sizes cleared.
				case ColumnType.UI1:
				case ColumnType.I1:
				case ColumnType.I2:
				case ColumnType.UI2:
				case ColumnType.I3:
				case ColumnType.UI3:
				case ColumnType.I4:
				case ColumnType.UI4:
				case ColumnType.I8:
				case ColumnType.YEAR:
					result.ColumnType = ColumnType.I8;
					result.ClearSizes();
					break;

				// UI8 can exceed I8's range, so it is stored as DOUBLE together with the floating
				// types.
				case ColumnType.UI8:
				case ColumnType.FLOAT:
				case ColumnType.FLOAT_binprecision:
				case ColumnType.DOUBLE:
					result.ColumnType = ColumnType.DOUBLE;
					result.ClearSizes();
					break;

				case ColumnType.DECIMAL:
					// BigQuery also doesn't like it when a column has no specified size
					result.PrecisionLimit(-1, 38);
					if(result.Precision == 0)
					{
						result.Precision = 1;
					}
					result.ScaleLimit(    -1, 38);
					// Precision may exceed 38 by the positive part of the scale: scale 9 allows up
					// to 47, while a scale of 0 or below allows 38.
					var possible = 38 + Math.Max(0, result.Scale);
					result.PrecisionLimit(-1, possible);
					// Make sure the scale is <= the precision
					result.ScaleLimit(    -1, result.Precision);
					
					// The recursive call reaches the integer case and clears sizes, so
					// DECIMAL(10,0) ends as I8 while DECIMAL(10,2) stays DECIMAL.
					if(result is var d
					&& d.Precision is var precision
					&& 0 < precision
					&& precision <= 18 // 18 is the maximum precision of an Int64.
					&& d.Scale <= 0)
					{
						result.ColumnType = ColumnType.I8;
						result = SanitizedDataType(result, attributes);
					}
					// Do no sanity checking for Oracle sources
					// in case they have a blank Scale.
					else if(attributes is not null)
					{
						// For an Oracle source, precision 38 with a scale of 0 or below loses its
						// sizes; other sources, or null attributes, keep DECIMAL(38,0).
						if(attributes.SourceEngineType == EngineType.Oracle)
						{
							if(  result is var e
							&&   e.Precision == 38
							&&   e.Scale <= 0)
							{
								result.ClearSizes();
							}
						}
					}
					break;
				
				case ColumnType.MONEY_FRAC4:
				case ColumnType.MONEY_FRAC2:
				case ColumnType.SMALLMONEY_mssql:
					// The result is replaced wholesale by ColumnDefaultMapping for the source
					// dataType, discarding what Use copied.
					result = ColumnDefaultMapping(dataType, attributes);
					break;
					
				case ColumnType.TIME:
					result.ColumnType = ColumnType.TIME;
					break;

				case ColumnType.DATE:
					result.ColumnType = ColumnType.DATE;
					break;

				case ColumnType.DATETIME:
				case ColumnType.DATETIME2_mssql:
				case ColumnType.TIMESTAMP:
				case ColumnType.SMALLDATETIME_mssql:
				case ColumnType.TIMESTAMP_WITH_TZ:
					// Every date-time flavour, with or without an offset, becomes
					// TIMESTAMP_WITH_TZ.
					result.ColumnType = ColumnType.TIMESTAMP_WITH_TZ;
					break;
				
				case ColumnType.TIMESPAN:
				case ColumnType.INTERVAL:
					result = ColumnDefaultMapping(dataType, attributes);
					break;
				
				case ColumnType.CHAR:
				case ColumnType.VARCHAR:
				case ColumnType.NCHAR:
				case ColumnType.NVARCHAR:
					result.ColumnType = ColumnType.NVARCHAR;
					// Bounded strings become NVARCHAR, and sizes are dropped when
					// PrecisionIsLarger reports a length beyond int.MaxValue.
					if(result.PrecisionIsLarger(int.MaxValue))
					{
						result.ClearSizes();
					}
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
				case ColumnType.GEOMETRY:
				case ColumnType.XML:
				case ColumnType.INTERVAL_YEAR_MONTH:
				case ColumnType.INTERVAL_DAY_SECOND:
				case ColumnType.CSTRING:
					result.ColumnType = ColumnType.NVARCHAR;
					result.ClearSizes();
					break;
				
				case ColumnType.GUID:
					result.ColumnType = ColumnType.NVARCHAR;
					// 36 characters fit a GUID's canonical hyphenated text: 32 hex digits and 4
					// hyphens.
					result.Precision  = 36;
					break;
				
				case ColumnType.HIERARCHYID:
					result.ColumnType = ColumnType.NVARCHAR;
					result.Precision  = 255;
					result.DefaultValue = null;
					break;
				
				case ColumnType.BIT:
				case ColumnType.BOOLEAN:
					result.ColumnType = ColumnType.BOOLEAN;
					result.ClearSizes();
					break;

				case ColumnType.VARBINARY:
					if(result.PrecisionIsLarger(int.MaxValue))
					{
						result.ClearSizes();
					}
					break;

				case ColumnType.VARBIT:
					result = ColumnDefaultMapping(dataType, attributes);
					break;
				
				case ColumnType.BINARY:
				case ColumnType.VARBINARYMAX_mssql:
				case ColumnType.IMAGE_mssql:
				case ColumnType.BLOB:
				case ColumnType.TINYBLOB_mysql:
				case ColumnType.MEDIUMBLOB_mysql:
				case ColumnType.LONGBLOB_mysql:
				case ColumnType.TIMESTAMP_BIN:
				case ColumnType.JSONB:
				case ColumnType.LONG_ora:
				case ColumnType.RAW_ora:
				case ColumnType.LONG_RAW_ora:
				case ColumnType.BFILE_ora:
				case ColumnType.ROWID_ora:
				case ColumnType.UROWID_ora:
				case ColumnType.CIDR_pg:
				case ColumnType.INET_pg:
				case ColumnType.MACADDR_pg:
				case ColumnType.OID_pg:
				case ColumnType.HSTORE_pg:
					// The recursive call runs the VARBINARY case on the cleared result, so all of
					// these types end as unsized VARBINARY.
					result.ColumnType = ColumnType.VARBINARY;
					result.ClearSizes();
					result = SanitizedDataType(result, attributes);
					break;

				case ColumnType.GEOGRAPHY:
					result.ColumnType = ColumnType.GEOGRAPHY;
					break;

			}
			// This runs after all mapping: a result whose Format is Unknown also gets an Unknown
			// type, whatever the switch chose.
			if(result.Format == Meta.Model.DataTypeSizeFormat.Unknown)
			{
				result.ColumnType = ColumnType.Unknown;
			}
			return result;
		}
		#endregion
	}
	#endregion BigQuery
}
