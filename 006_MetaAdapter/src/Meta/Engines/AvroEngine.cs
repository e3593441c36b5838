/*
 * Maps source column types onto the small set of types the Avro writer handles, and converts
 * incoming values to the CLR objects those types expect. SanitizedDataType starts from the base
 * engine's result and lets an intermediate engine's eventual final type override it. It falls back
 * to the source type while the type is still unknown, then collapses it through a switch. GetValue
 * is then called once per value with the resulting ColumnType. The static
 * SanitizedDataTypeWarehouse repeats only the decimal precision-equals-scale adjustment.
 */
#region Using Directives

using System;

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
	#region Avro
	public class AvroEngine : BaseEngine
	{
        public AvroEngine() : base() { }

        public override bool CanCreateTables           => false;
        public override bool SupportsSchemas           => true;
        public override bool IsStreamable              => true;
		
		#region String Formatting

		public override char ClosingDelimiter { get { return '\u0022'; } }
		public override char OpeningDelimiter { get { return '\u0022'; } }
		/// <summary>
		/// Base escaping runs first, then every embedded double quote is doubled so it stays inside
		/// the quoted name, e.g. my"col becomes my""col.
		/// </summary>
		public override string Escape(string value) => base.Escape(value)?.Replace("\"", "\"\"");

		#endregion

		public override EngineType Type { get { return EngineType.Avro; } }

		public override int MaxIdentifierLength { get { return 255; } }
		
		#region Data Types

		/// <summary>
		/// Order matters here. The intermediate's EventualFinalType, when known, replaces whatever
		/// the base chose, and only a type that is still Unknown falls back to the source dataType.
		/// The switch therefore keys on the most final type available.
		/// </summary>
		public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
		{
			var result = base.SanitizedDataType(dataType, attributes);

			var i = attributes?.Intermediate;
			if(i?.EventualFinalType is ColumnType ty && ty != ColumnType.Unknown)
			{
				result.ColumnType = ty;
			}

			// Always start with what is the target type
			if (result.ColumnType == ColumnType.Unknown)
			{
				result.ColumnType = dataType.ColumnType;
			}

			switch (result.ColumnType)
			{
			// Unlisted types, including an Unknown that survived the fallback above, become NTEXT.
			default:
				result.ColumnType = ColumnType.NTEXT;
				break;
			
			// Every integer width whose full range fits a signed 32-bit value, plus YEAR, becomes
			// I4 with sizes cleared.
			case ColumnType.UI1:
			case ColumnType.I1:
			case ColumnType.I2:
			case ColumnType.UI2:
			case ColumnType.I3:
			case ColumnType.UI3:
			case ColumnType.I4:
			case ColumnType.YEAR:
				result.ColumnType = ColumnType.I4;
				result.ClearSizes();
				break;
			
			// UI4 can reach 4294967295, above the I4 maximum of 2147483647, so it is widened to I8
			// together with I8 itself.
			case ColumnType.UI4:
			case ColumnType.I8:
				result.ColumnType = ColumnType.I8;
				result.ClearSizes();
				break;
			
			// UI8 can exceed the I8 range, so it becomes an exact DECIMAL(20,0); 20 digits hold
			// the UI8 maximum of 18446744073709551615.
			case ColumnType.UI8:
				result.ColumnType = ColumnType.DECIMAL;
				result.Precision  = 20;
				result.Scale      = 0;
				break;
			
			case ColumnType.FLOAT:
				// We have to do a conditional here
				result.ColumnType = ColumnType.FLOAT;
				// The width is decided by the source dataType's precision, not the base result's:
				// precision up to 24 stays FLOAT, while 53, for example, becomes DOUBLE.
				result.ColumnType = dataType.Precision > 24 ? ColumnType.DOUBLE : ColumnType.FLOAT;
				break;
			
			case ColumnType.DOUBLE:
				result.ColumnType = ColumnType.DOUBLE;
				break;
			
			case ColumnType.FLOAT_binprecision:
				// We have to do a conditional here
				result.ColumnType = dataType.Precision > 24 ? ColumnType.DOUBLE : ColumnType.FLOAT;
				break;
			
			case ColumnType.DECIMAL:
				result.ColumnType = ColumnType.DECIMAL;
				
				result.Precision.Limit( 1, 38);
				result.Scale    .Limit( 0, result.Precision);
				
				// Should now avoid any negative scale concerns
				// https://issues.apache.org/jira/browse/AVRO-1402
				if(result.Precision == result.Scale)
				{
					// This is wierd to me but it avoids problems
					if(result.Precision < 38)
					{
						// When precision equals scale there are no integer digits, so one is added
						// by raising precision: DECIMAL(10,10) becomes DECIMAL(11,10).
						result.Precision++;
					}
					else
					{
						// At the ceiling of 38 the precision cannot grow, so scale gives up a
						// digit instead: DECIMAL(38,38) becomes DECIMAL(38,37).
						result.Scale = result.Scale - 1;
					}
					result.Scale.AtLeast(0);
				}
				break;

			case ColumnType.MONEY_FRAC4:
			case ColumnType.MONEY_FRAC2:
			case ColumnType.SMALLMONEY_mssql:
				// Money types are not remapped here. The result is replaced by what
				// ColumnDefaultMapping returns for the original dataType, not for the adjusted
				// result.
				result = ColumnDefaultMapping(dataType, attributes);
				break;
			
			case ColumnType.TIME:
				// The time logical type is represented as timeInMicrosecondsFromMidnight.
				result.ColumnType = ColumnType.TIME;
				break;
			
			case ColumnType.DATE:
				result.ColumnType = ColumnType.DATE;
				break;
			
			case ColumnType.DATETIME:
			case ColumnType.DATETIME2_mssql:
			case ColumnType.TIMESTAMP:
			case ColumnType.SMALLDATETIME_mssql:
				result.ColumnType = ColumnType.DATETIME;
				break;
			
			case ColumnType.TIMESTAMP_WITH_TZ:
				result.ColumnType = ColumnType.TIMESTAMP_WITH_TZ;
				break;

			case ColumnType.TIMESPAN:
			case ColumnType.INTERVAL:
				result         = ColumnDefaultMapping(dataType, attributes);
				break;
			
			case ColumnType.CHAR:
			case ColumnType.VARCHAR:
			case ColumnType.VARCHARMAX_mssql:
			case ColumnType.NCHAR:
			case ColumnType.NVARCHAR:
			case ColumnType.NVARCHARMAX_mssql:
			case ColumnType.TEXT:
			case ColumnType.TINYTEXT_mysql:
			case ColumnType.MEDIUMTEXT_mysql:
			case ColumnType.LONGTEXT_mysql:
			case ColumnType.NTEXT:
			case ColumnType.CITEXT:
			case ColumnType.HIERARCHYID:
			case ColumnType.GEOGRAPHY:
			case ColumnType.GEOMETRY:
			case ColumnType.XML:
			case ColumnType.JSON: // These types do not exist in Avro
			case ColumnType.JSONB:
			case ColumnType.ENUM:
			case ColumnType.SET_mysql:
			case ColumnType.LONG_ora:
			case ColumnType.ROWID_ora:
			case ColumnType.UROWID_ora:
			case ColumnType.CIDR_pg:
			case ColumnType.INET_pg:
			case ColumnType.MACADDR_pg:
			case ColumnType.HSTORE_pg:
				// Text, spatial, document and engine-specific textual types all become NTEXT, so
				// their values reach GetValue's NTEXT case and are written as strings.
				result.ColumnType = ColumnType.NTEXT;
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
			case ColumnType.TIMESTAMP_BIN:
			case ColumnType.RAW_ora:
			case ColumnType.LONG_RAW_ora:
			case ColumnType.UserDefinedType: // Assume any UDT is a ByteArray
				result.ColumnType = ColumnType.BLOB;
				break;

			case ColumnType.BIT:
			case ColumnType.BOOLEAN:
				result.ColumnType = ColumnType.BOOLEAN;
				break;
			
			case ColumnType.GUID:
				// Avro logical type UUID is represented as String.
				result.ColumnType = ColumnType.GUID;
				break;
			}

			// This runs after the switch, so a Spanner intermediate overrides the decimal
			// adjustment above: every DECIMAL ends as DECIMAL(38,9), DECIMAL(12,4) included.
			if(i?.EngineTypeIntermediate == EngineType.Spanner)
			{
				if(result.ColumnType == ColumnType.DECIMAL)
				{
					result.Precision = 38;
					result.Scale     = 9;
				}
			}


			return result;
		}

		/// <summary>
		/// Applies only the precision-equals-scale adjustment to the given dataType, without
		/// remapping its type; attributes is never read.
		/// </summary>
		public static void SanitizedDataTypeWarehouse(ColumnDataType dataType, DatabaseAttributes attributes = null)
		{
			if(dataType.ColumnType == ColumnType.DECIMAL
			&& dataType.Precision  == dataType.Scale)
			{
				// This is wierd to me but it avoids problems
				if(dataType.Precision < 38)
				{
					dataType.Precision++;
				}
				else
				{
					dataType.Scale = dataType.Scale - 1;
				}
				dataType.Scale.AtLeast(0);
			}
		}

		#endregion

		/// <summary>
		/// Values that already have the expected CLR type pass through unchanged. Others go through
		/// Convert, which throws on unconvertible or overflowing input, e.g. 300 for I1. The
		/// TimeOnly path of TIME, and the DATE and TIMESPAN cases, return null when text cannot be
		/// parsed.
		/// </summary>
		public object? GetValue(ColumnType columnType, object value, Type clrType)
        {
            if (value.IsDbNull())
            {
                return null;
            }

            object result;
            switch (columnType)
            {
                case ColumnType.I1:
                    result = value is sbyte  ? value : Convert.ToSByte (value);
                    break;

                case ColumnType.I2:
                    result = value is short  ? value : Convert.ToInt16 (value);
                    break;

                case ColumnType.I4:
                    result = value is int    ? value : Convert.ToInt32 (value);
                    break;

                case ColumnType.I8:
                    result = value is long   ? value : Convert.ToInt64 (value);
                    break;

                case ColumnType.UI1:
                    result = value is byte   ? value : Convert.ToByte  (value);
                    break;

                case ColumnType.UI2:
                    result = value is ushort ? value : Convert.ToUInt16(value);
                    break;

                case ColumnType.UI4:
                    result = value is uint   ? value : Convert.ToUInt32(value);
                    break;

                case ColumnType.UI8:
                    result = value is ulong  ? value : Convert.ToUInt64(value);
                    break;

                case ColumnType.FLOAT:
                    result = value is float  ? value : Convert.ToSingle(value);
                    break;

                case ColumnType.DOUBLE:
                    result = value is double ? value : Convert.ToDouble(value);
                    break;

                case ColumnType.DECIMAL:
                    result = value is decimal ? value : Convert.ToDecimal(value);
                    break;

                case ColumnType.TIME:
					// With a DateTime CLR type, times become a DateTime on day one: a TimeSpan of
					// 01:30 gives 0001-01-01 01:30, while a DateOnly keeps its date at midnight.
					if(clrType != null && clrType == typeof(System.DateTime))
					{
						result =
							value is System.DateTime       ch ? ch
							: value is System.DateOnly     dt ? new System.DateTime (dt.Year  , dt.Month, dt.Day)
							: value is System.TimeOnly     to ? new System.DateTime (to.Ticks )
							: value is System.TimeSpan     ts ? new System.DateTime (ts.Ticks )
							: value is System.DateTimeOffset dto ? new System.DateTime (dto.UtcDateTime.Ticks)
							: (object)Convert.ToDateTime(value);
					}
					else
					{
						// Otherwise the result is a TimeOnly. A DateTimeOffset is first shifted to
						// UTC, so 10:00 at +02:00 gives 08:00. TimeOnly.FromTimeSpan throws for
						// spans outside one day.
						result = 
							value is System.TimeOnly         th ? th
							: value is System.TimeSpan       ts ? System.TimeOnly.FromTimeSpan(ts)
							: value is System.DateTime       dt ? System.TimeOnly.FromDateTime(dt)
							: value is System.DateTimeOffset dto ? new System.TimeOnly(dto.UtcDateTime.TimeOfDay.Ticks)
							: System.TimeOnly.TryParse(value.ToString(), out var ho) ? ho
							: null;
					}
					break;

				case ColumnType.DATE:
				{
					// A TimeSpan's whole days are used as a day number counted from 0001-01-01, so
					// 3 days gives 0001-01-04. For a TimeOnly, Hour / 24 is 0 for every hour,
					// giving 0001-01-01. A DateTimeOffset keeps its own date rather than the UTC
					// one.
					result = 
						value is System.DateOnly         ye ? ye
						: value is System.TimeSpan       ts ? System.DateOnly.FromDayNumber(ts.Days)
						: value is System.TimeOnly       to ? System.DateOnly.FromDayNumber(to.Hour / 24)
						: value is System.DateTime       da ? System.DateOnly.FromDateTime (da)
						: value is System.DateTimeOffset dto ? new System.DateOnly (dto.Year, dto.Month, dto.Day)
						: System.DateOnly.TryParse(value.ToString(), out var yh) ? yh
						: null;
					break;
				}

				case ColumnType.DATETIME:
				{
					// A DateOnly becomes midnight with Unspecified kind, and a DateTimeOffset
					// becomes its UTC instant with Utc kind. TimeOnly and TimeSpan are read as
					// ticks since 0001-01-01.
					result = 
						value is System.DateTime       da ? da
						: value is System.DateOnly     dt ? new System.DateTime (dt.Year  , dt.Month, dt.Day, 0, 0, 0, System.DateTimeKind.Unspecified)
						: value is System.TimeOnly     to ? new System.DateTime (to.Ticks)
						: value is System.TimeSpan     ts ? new System.DateTime (ts.Ticks)
						: value is System.DateTimeOffset dto ? new System.DateTime (dto.UtcDateTime.Ticks, System.DateTimeKind.Utc)
						: (object)Convert.ToDateTime(value);
					break;
				}

				case ColumnType.TIMESPAN:
				{
					// Date-bearing values become their full tick count since 0001-01-01, not a
					// time of day: DateTime 0001-01-02 06:00 gives 1.06:00:00.
					result = 
						value is System.TimeSpan         ts ? ts
						: value is System.TimeOnly        to ? System.TimeSpan.FromTicks(to.Ticks)
						: value is System.DateOnly        dd ? System.TimeSpan.FromTicks(dd.ToDateTime(System.TimeOnly.MinValue).Ticks)
						: value is System.DateTime        d1 ? System.TimeSpan.FromTicks(d1.Ticks)
						: value is System.DateTimeOffset dto ? System.TimeSpan.FromTicks(dto.UtcDateTime.Ticks)
						: System.TimeSpan.TryParse(value.ToString(), out var sh) ? sh
						: null;
					break;
				}

				case ColumnType.NTEXT:
					result = value is string ? value : Convert.ToString(value);
                    break;

                case ColumnType.BLOB:
                    result = value is byte[] ? value : Util.Helper.AsBytes(value);
                    break;

                case ColumnType.BOOLEAN:
                    result = value is bool ? value : Convert.ToBoolean(value);
                    break;

				case ColumnType.GUID:
				{
					// A 16-byte array is read as a Guid, and strings go through the Guid
					// constructor, which throws on malformed text. Any other object, including a
					// byte array of another length, is parsed from its ToString text and yields
					// null on failure.
					result =
						value is System.Guid    gg       ? gg
						: value is byte[]       byteGuid && byteGuid.Length == 16 ? byteGuid.ToGuid()
						: value is string       sssGuid  ? new System.Guid(sssGuid)
						: System.Guid.TryParse(value.ToString(), out var to) ? to
						: null;
					break;
				}                               

                default:
                    // Types without a case here, such as TIMESTAMP_WITH_TZ, are returned exactly
                    // as received.
                    result = value;
                    break;
            }
            return result;
        }
	}
	#endregion Avro
}
