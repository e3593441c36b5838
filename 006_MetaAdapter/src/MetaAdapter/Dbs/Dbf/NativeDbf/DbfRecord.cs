/*
 * Converts one fixed-length record of a flat database file between raw bytes and .NET values, one
 * value per field in the owning file's field order. ReadRecord moves forward through the file,
 * skips rows flagged as deleted and decodes each field with ReadValue. ReadValue chooses text,
 * binary, packed date or memo-pointer decoding by column type and fetches memo and binary payloads
 * from the side file. Write goes the other way: GetBytes encodes each value, first appending memo
 * data to the side file and then storing the block number it started at. The read counters persist
 * between calls, so one instance reads a file strictly in sequence.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Meta;
using Microsoft.SqlServer.Types;
using Util;
using static Util.Helper;

namespace MetaAdapter.Dbs.Dbf.NativeDbf
{
	/// <summary>
	/// Holds the decoded values of the current record; the same list is cleared and refilled on
	/// every read.
	/// </summary>
	public class DbfRecord
	{
		/// <summary>
		/// Supplies the header, field list, memo side file, code page and IsDbc flag that both
		/// decoding and encoding depend on.
		/// </summary>
		private DbfFile _dbfBase;
		/// <summary>
		/// Values in the same order as _dbfBase.GetFields(), one entry per field after a successful
		/// read.
		/// </summary>
		private readonly List<object> _values;

		// the record number (one based), counting only records that are not deleted
		private int recordIndex;

		// the position in the file (one based)
		private int _filePosition;

		public DbfRecord(DbfFile dbfBase)
		{
			this._dbfBase = dbfBase ;
			this._values = new List<object>();
		}

		/// <summary>
		/// List.ToArray copies, so the returned array survives the next ReadRecord clearing
		/// _values.
		/// </summary>
		internal object[] GetValues()
		{
			return _values.ToArray();
		}

		/// <summary>
		/// ix follows field order; before any successful read the list is empty and every index
		/// throws ArgumentOutOfRangeException.
		/// </summary>
		public object GetValue(int ix)
		{
			return _values[ix];
		}

		/// <summary>
		/// Nothing seeks: the reader must sit at the start of the record after _filePosition,
		/// because each pass reads exactly RecordLength bytes. Returns false once the header's
		/// record count is used up.
		/// </summary>
		internal bool ReadRecord(BinaryReader reader)
		{
			// clear our existing column values
			_values.Clear();

			// _filePosition counts every record consumed, deleted or not, so the loop stops at the
			// true end even when the last rows are deleted.
			while (_filePosition < _dbfBase.GetHeader().RecordCount)
			{
				// Reading the whole record, including the leading flag byte, leaves the stream on
				// the next record boundary even for skipped rows.
				var chars = reader.ReadBytes((int)_dbfBase.GetHeader().RecordLength);

				_filePosition++;

				// skip 'deleted' records
				if (chars[0] == 0x2A) continue;

				// Only rows whose first byte is not 0x2A get here. For example, with rows 1 and 2
				// deleted, reading row 3 gives _filePosition 3 and recordIndex 1.
				recordIndex++;

				// Every field decodes from its own offset in the same byte array. A field that
				// fails still adds null, so the value count always equals the field count.
				foreach (DbfField column in _dbfBase.GetFields())
				{
					var columnValue = default(object)!;
					var readRes = ReadValue(field: column, bytes: chars, memo: _dbfBase.Memo, out columnValue);
					_values.Add(columnValue);
				}

				return true;
			}
			return false;
		}

		/// <summary>
		/// Every exception is caught and turned into a null value plus a failure result, so one bad
		/// field never stops the rest of the record.
		/// </summary>
		private ResultTuple ReadValue(DbfField field, byte[] bytes, DbfMemo memo, out object columnValue)
		{
			columnValue = null;

			var resultProc = ResultTuple.Success;
			try
			{
				var offset = field.GetOffset();
				var length = field.InternalLength;
				// s is the ASCII text of the field with surrounding whitespace removed.
				// Text-stored types (dates, numbers, text memo pointers) parse it; binary types
				// ignore it.
				var s = System.Text.Encoding.ASCII.GetString(bytes, offset, length).Trim();
				switch (field.ColumnType)
				{
					case DbfColumnType.Char:
						// Char text is decoded in the file's code page rather than ASCII, and only
						// trailing padding is removed, so leading spaces stay.
						columnValue = _dbfBase.DecodeString(bytes, offset, length).TrimEnd();
						break;
					case DbfColumnType.Date:
						// An all-blank date yields null. Otherwise characters 0–3, 4–5 and 6–7 are
						// year, month and day. Non-digits or an impossible day throw and end as
						// null.
						if (!String.IsNullOrWhiteSpace(s))
						{
							var year = Int32.Parse(System.Text.Encoding.ASCII.GetString(bytes, offset, 4));
							var month = Int32.Parse(System.Text.Encoding.ASCII.GetString(bytes, offset + 4, 2));
							var day = Int32.Parse(System.Text.Encoding.ASCII.GetString(bytes, offset + 6, 2));
							var date = new DateTime(year, month, day);
							columnValue = date;
						}
						break;
					case DbfColumnType.Timestamp:
						// Timestamp columns always read as DateTime.MinValue; the field bytes are
						// not looked at.
						columnValue = DateTime.MinValue;
						break;
					case DbfColumnType.Blob:
					case DbfColumnType.General:
					case DbfColumnType.VarBinary:
						// A field of width 4 holds a 4-byte integer block number; any other width
						// holds right-aligned ASCII digits. It is read only when a memo side file
						// is open and IsDbc is false. Block 0 or a blank field means no data and
						// leaves null.
						if (memo != null && !_dbfBase.IsDbc)
						{
							var memoBlock = length == 4 ? BitConverter.ToInt32(bytes, offset) : (String.IsNullOrEmpty(s) ? 0 : Convert.ToInt32(s));
							if (memoBlock != 0)
							{
								columnValue = memo.ReadBytes(memoBlock);
							}
						}

						break;
					case DbfColumnType.Memo:
						if (memo != null)
						{
							int memoOffset;
							// A binary memo file stores the pointer as a 4-byte integer. Otherwise
							// it is ASCII digits padded with spaces, and a blank field means no
							// memo.
							if (_dbfBase.GetHeader().IsBinaryMemoFile())
							{
								memoOffset = BitConverter.ToInt32(bytes, offset);
							}
							else
							{
								var strMemoOffset = s.Trim();
								if (string.IsNullOrEmpty(strMemoOffset))
								{
									break;
								}
								// Non-digit text makes Convert.ToInt32 throw, which the catch
								// turns into a null value.
								memoOffset = Convert.ToInt32(strMemoOffset);
							}
							if (memoOffset != 0)
							{
								columnValue = memo.ReadMemo(memoOffset);
							}
						}

						break;
					case DbfColumnType.Double:
					{
						var doubleValue = BitConverter.ToDouble(bytes, offset);
						// Eight spaces are what GetBytes writes for null.
						columnValue = bytes.Skip(offset).Take(8).All(x => x == 0x20) ? null : (object)doubleValue;
						break;
					}
					case DbfColumnType.DateTime:
					{
						// The 8 bytes are a Julian day number followed by milliseconds since
						// midnight. Both zero means an empty value (null).
						var date = BitConverter.ToInt32(bytes, offset);
						var time = BitConverter.ToInt32(bytes, offset + 4);

						if (date != 0 || time != 0)
						{
							var timestamp = new DateTime(1, 1, 1);
							// 1721426 is the Julian day number of DateTime's origin, so date
							// 1721427 with time 3600000 gives one day and one hour after
							// 0001-01-01.
							timestamp = timestamp.AddDays(date - 1721426);
							columnValue = timestamp.AddMilliseconds(time);
						}

						break;
					}
					case DbfColumnType.Logical:
						// The lowercased single character gives null if it equals the first
						// resolved marker. It gives true if it matches either of the other two,
						// and false for anything else.
						var valueLogical = System.Text.Encoding.ASCII.GetString(bytes, offset, 1).ToLowerInvariant();
						columnValue = valueLogical == StringResolver.GetString(1332331628) ? null : valueLogical == StringResolver.GetString(1332226219) || valueLogical == StringResolver.GetString(1332226211);
						break;
					case DbfColumnType.Currency:
						// Currency is a 64-bit integer scaled by 10000; for example, a stored
						// 123456 becomes 12.3456.
						var currencyValue = BitConverter.ToInt64(bytes, offset) / 10000d;
						columnValue = currencyValue;
						break;
					case DbfColumnType.Numeric:
					case DbfColumnType.Float:
						var valueStr = s.Trim();
						// Blank text, or text starting with '*' or a NUL character, gives null.
						// Anything else goes to StrToDoubleAnyDelimiter.
						columnValue = !String.IsNullOrEmpty(valueStr) && valueStr[0] != '*' && valueStr[0] != 0 ? StrToDoubleAnyDelimiter(s.Trim()) : null;
						break;
					case DbfColumnType.Integer:
					case DbfColumnType.AutoIncrement:
						columnValue = BitConverter.ToInt32(bytes, offset);
						break;
					default:
						// Reaching this for an unknown type still ends as a null value with a
						// failure result, through the catch below.
						throw new Exception(StringResolver.GetString(1332226235) + field.ColumnType);
				}
			}
			catch (Exception ex)
			{
				columnValue = null;
				var errorMsg = ex.Message;
				resultProc = ResultTuple.Failure(errorMsg, StringResolver.GetString(1332244905));
			}
			return resultProc;
		}

		/// <summary>
		/// fields and values must match index for index. The record is built in memory and written
		/// in one call. Any exception is logged and returned as false instead of propagating.
		/// </summary>
		public bool Write(DbfField[] fields, object[] values, BinaryWriter writer, DbfMemo memo, ushort recordSize)
		{
			try
			{
				var ms = new MemoryStream { Capacity = recordSize };
				// The space flag byte marks the row as live; ReadRecord treats only 0x2A as
				// deleted.
				ms.WriteByte(0x20);
				for (var i = 0; i < fields.Length; i++)
				{
					var f = fields[i];
					var val = values[i];
					var b = GetBytes(f, val, memo);
					ms.Write(b, 0, b.Length);
				}

				writer.Write(ms.GetBuffer(), 0, recordSize);
				return true;
			}
			catch (Exception ex)
			{
				DebugLog(ex, null, StringResolver.GetString(1332226388));
				return false;
			}
		}

		/// <summary>
		/// decimalCount comes from DataType.Precision. It is the padded width for Char, Numeric and
		/// Float, and the pointer-layout selector for binary fields.
		/// </summary>
		private byte[] GetBytes(DbfField field, object val, DbfMemo memo)
		{
			var decimalCount = field.DataType.Precision;
			uint blockIndex;
			byte[] b;

			var type = field.ColumnType;
			switch (type)
			{
				case DbfColumnType.Char:
				{
					var valString = Convert.ToString(val);
					return GetBytesPadded(valString, decimalCount);
				}
				case DbfColumnType.Date:
				{
					const int dateFieldLength = 8;

					// Only a DateTime is written; null, TimeSpan and every other type become 8
					// spaces, which ReadValue reads back as null.
					if (IsNullOrDBNull(val))
					{
						return GetBytesSpaces(dateFieldLength);
					}

					if (val is TimeSpan)
					{
						return GetBytesSpaces(dateFieldLength);
					}
					else if (val is DateTime)
					{
						var dateTimeVal = (DateTime)val;
						var valString = dateTimeVal.ToString(StringResolver.GetString(1332226408));
						return GetBytesPadded(valString, dateFieldLength);
					}
					else
					{
						return GetBytesSpaces(dateFieldLength);
					}
				}
				case DbfColumnType.Timestamp:
					return GetBytesSpaces(8);

				case DbfColumnType.Blob:
				case DbfColumnType.General:
				case DbfColumnType.VarBinary:
					// The block number is taken before memo.Write, so it points at where this
					// value's data starts.
					blockIndex = memo.NextFreeBlock;
					b = AsBytes(val);
					// A width of 4 selects a 4-byte integer pointer with 0 for null. Any other
					// width stores 10 right-aligned ASCII digits, with 10 spaces for null.
					if (decimalCount == 4)
					{
						if (IsNullOrDBNull(val))
						{
							return BitConverter.GetBytes((int)0);
						}
						memo.Write(b);
						return BitConverter.GetBytes(blockIndex);
					}
					else
					{
						if (IsNullOrDBNull(val))
						{
							return GetBytesSpaces(10);
						}
						else
						{
							memo.Write(b);
							return GetBytesFromBlockIndex(blockIndex, 10);
						}
					}
				case DbfColumnType.Memo:
				{
					blockIndex = memo.NextFreeBlock;

					string valString;
					if (val is string)
					{
						valString = (string)val;
					}
					else if (val is SqlHierarchyId id)
					{
						valString = id.ToString();
					}
					else if (val is SqlGeography v)
					{
						valString = v.ToString();
					}
					else if (val is SqlGeometry v2)
					{
						valString = v2.ToString();
					}
					else
					{
						valString = Convert.ToString(val);
					}

					// The pointer layout follows the same header flag ReadValue checks, so reader
					// and writer agree on a 4-byte integer versus 10-character text.
					if (_dbfBase.GetHeader().IsBinaryMemoFile())
					{
						if (IsNullOrDBNull(val))
						{
							return BitConverter.GetBytes((int)0);
						}
						memo.Write(valString);
						return BitConverter.GetBytes(blockIndex);
					}
					else
					{
						if (IsNullOrDBNull(val))
						{
							return GetBytesSpaces(10);
						}
						memo.Write(valString);
						return GetBytesFromBlockIndex(blockIndex, 10);
					}
				}
				case DbfColumnType.Double:
				{
					if (IsNullOrDBNull(val))
					{
						return GetBytesSpaces(8);
					}
					// The cast unboxes, so val must be a boxed double; any other numeric type
					// throws, and Write then returns false.
					return BitConverter.GetBytes((double)val);
				}
				case DbfColumnType.Logical:
				{
					if (IsNullOrDBNull(val))
					{
						return GetBytesSpaces(1);
					}
					// Either resolved marker is padded or cut to exactly one byte; null becomes a
					// single space.
					return GetBytesPadded((bool)val ? StringResolver.GetString(1332298726) : StringResolver.GetString(1332226431), 1);
				}
				case DbfColumnType.Numeric:
				case DbfColumnType.Float:
				{
					if (IsNullOrDBNull(val))
					{
						return GetBytesSpaces(decimalCount);
					}
					var numberVal = Convert.ToDecimal(val);
					// The number is right-aligned invariant-culture text cut from the left. For
					// example, 12.5 in width 6 becomes "  12.5", and 123.456 in width 5 becomes
					// "123.4".
					return GetBytesPadded(numberVal, decimalCount);
				}
				case DbfColumnType.Integer:
				case DbfColumnType.AutoIncrement:
					// Null is stored as 0, so it reads back as 0 rather than null.
					var intVal = IsNullOrDBNull(val) ? 0 : Convert.ToInt32(val);
					return BitConverter.GetBytes(intVal);
				case DbfColumnType.DateTime:
				{
					/* Number of days since Julian Calendar or 1 January 4713 BC.  4713 BC = -4712 for .NET */
					var hDaySinceJulianCalendar = 1721426;

					if (val is TimeSpan)
					{
						return GetBytesSpaces(8);
					}

					if (IsNullOrDBNull(val))
					{
						return GetBytesSpaces(8);
					}
					else if (val is DateTime)
					{
						val = (DateTime)val;
					}
					else
					{
						return GetBytesSpaces(8);
					}

					// Days since 0001-01-01 plus 1721426 give the Julian day number, which inverts
					// ReadValue; two days after the origin gives 1721428.
					var spanSinceJulianCalendar = (DateTime)val - new DateTime(1, 1, 1);
					var julian = spanSinceJulianCalendar.Days + hDaySinceJulianCalendar;

					var timeOfDay = (DateTime)val - new DateTime(((DateTime)val).Year, ((DateTime)val).Month, ((DateTime)val).Day);
					// The int cast drops sub-millisecond ticks.
					var time = (int)timeOfDay.TotalMilliseconds;

					b = new byte[8];
					// The Julian day goes in bytes 0–3 and the milliseconds in bytes 4–7, the
					// layout ReadValue expects.
					Buffer.BlockCopy(BitConverter.GetBytes(julian), 0, b, 0, 4);
					Buffer.BlockCopy(BitConverter.GetBytes(time), 0, b, 4, 4);
					return b;
				}
				case DbfColumnType.Currency:
					return BitConverter.GetBytes(IsNullOrDBNull(val) ? 0L : (long)Math.Round(Convert.ToDecimal(val) * 10000m));
				default:
					throw new Exception(StringResolver.GetString(1332226235) + field.ColumnType);
			}
		}

		/// <summary>
		/// Right-aligns the block number in numBytesOutput characters; block 42 with 10 gives eight
		/// spaces then "42". Longer numbers keep only their leading characters.
		/// </summary>
		private byte[] GetBytesFromBlockIndex(uint blockIndex, int numBytesOutput)
		{
			string indexString = blockIndex.ToString().PadLeft(numBytesOutput);
			if (indexString.Length > numBytesOutput)
				indexString = indexString.Substring(0, numBytesOutput);
			var bytes = System.Text.Encoding.ASCII.GetBytes(indexString);
			return bytes;
		}

		private byte[] GetBytesSpaces(int length)
		{
			return GetBytesPadded(new string(' ', length), length);
		}

		private static bool IsNullOrDBNull(object val)
		{
			bool nullOrDbnull = val == null || val is DBNull;
			return nullOrDbnull;
		}

		/// <summary>
		/// Get the bytes for a string using optional padding if it is less than the fixed length.
		/// </summary>
		/// <param name="s"></param>
		/// <param name="length"></param>
		/// <returns></returns>
		private byte[] GetBytesPadded(string s, int length)
		{
			// Left-aligns and cuts to length characters before encoding in the file's code page;
			// "abc" with 5 becomes "abc  ".
			string str = s.PadRight(length);
			if (str.Length > length)
				str = str.Substring(0, length);
			var bytes = _dbfBase.GetBytesInCodePage(str);
			if (bytes.Length > length)
				Array.Resize(ref bytes, length);
			return bytes;
		}

		private byte[] GetBytesPadded(decimal num, int length)
		{
			string numInString = num.ToString(System.Globalization.CultureInfo.InvariantCulture).PadLeft(length);
			if (numInString.Length > length)
				numInString = numInString.Substring(0, length);
			// ASCII is enough here because invariant decimal text holds only digits, '-' and '.'.
			var bytes = System.Text.Encoding.ASCII.GetBytes(numInString);
			return bytes;
		}
	}
}
