/*
 * Holds the values of the current row and refills them on each read. ReadNext pulls fixed-size
 * records from the table stream, skips records flagged deleted, and decodes each field at its
 * offset according to its type. Empty values and marker values become null. Memo, NMemo and Binary
 * fields hold a block reference that is resolved through the table's memo reader.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Util;

namespace MetaAdapter.Dbs.Advantage.NativeAdt;

public class AdtRecord
{
	private AdtBase _adtBase;
	private readonly List<object> _record;
	/// <summary>
	/// Counts the live records returned so far; reading stops once it reaches the header's record
	/// count.
	/// </summary>
	private int _currentRecord;

	public AdtRecord(AdtBase adtBase)
	{
		_adtBase = adtBase;
		_record = [];
	}

	internal object[] ToValues() => _record.ToArray();

	public object GetValue(int ix) => _record[ix];

	/// <summary>
	/// Clears the previous row first, so after a false return the row holds no values and lookups
	/// by index fail.
	/// </summary>
	internal bool ReadNext(BinaryReader reader)
	{
		// loop for dealing with possibly deleted records,
		// we loop until we find the first undeleted record
		_record.Clear();
		while (_currentRecord < _adtBase.Header.NumberOfRecords)
		{
			var data = reader.ReadBytes(_adtBase.Header.RecordSize);
			// A set low bit in a record's first byte marks it deleted: a first byte of 0x05 is
			// skipped and 0x04 is kept. Deleted records do not advance the counter.
			while (data.Length != 0 && (data[0] & 0x01) == 0x01) { data = reader.ReadBytes(_adtBase.Header.RecordSize); }

			// An empty read means the stream ended before the header's count was reached.
			if (data.Length == 0) { return false; }

			_currentRecord++;
			foreach (var field in _adtBase.GetFields())
			{
				// The decode result is not checked, so a field that fails to decode is stored as
				// null.
				GetFieldValue(field, data, _adtBase.Memo, out var fieldValue);
				_record.Add(fieldValue);
			}

			return true;
		}

		// we get here if we ran past the number of records
		return false;
	}

	/// <summary>
	/// Decodes one field from the raw record using the field's Offset and Length. Any exception,
	/// including one for an unknown type, is caught and reported in the returned result, and the
	/// value is left null.
	/// </summary>
	private Util.ResultTuple GetFieldValue(AdtField field, byte[] recordByteArray, AdtMemo memo, out object objectFromRecord)
	{
		objectFromRecord = null;
		try
		{
			var pos = field.Internal.Offset;
			var length = field.Internal.Length;
			byte[] blockTypeBuff;
			int blockNumber, blockLength;

			switch(field.Type)
			{
				case AdtColumnType.Character:
				case AdtColumnType.CiCharacter:
				{
					var st = _adtBase.DecodeBytesSegment(recordByteArray, pos, length).TrimEnd().TrimEnd('\0');
					objectFromRecord = st != string.Empty ? st : null;
					break;
				}
				case AdtColumnType.NChar:
				case AdtColumnType.NVarchar:
				{
					// The last two bytes of the field are dropped before decoding with the record
					// encoding.
					var st = _adtBase.DecodeSegmentWithRecordEncoding(recordByteArray, pos, length - 2).TrimEnd().TrimEnd('\0');
					objectFromRecord = st != string.Empty ? st : null;
					break;
				}
				case AdtColumnType.VarcharFox:
				{
					var st = _adtBase.DecodeBytesSegment(recordByteArray, pos, length).TrimEnd().TrimEnd('\0');
					objectFromRecord = st != string.Empty ? st : null;
					break;
				}
				case AdtColumnType.Date:
				{
					var julDay = BitConverter.ToInt32(recordByteArray, pos);
					// Day 2440588 maps to 1970-01-01, so 2440589 becomes 1970-01-02; zero means no
					// date.
					objectFromRecord = julDay == 0 ? null : new DateTime(1970, 1, 1).AddDays(julDay - 2440588);
					break;
				}
				case AdtColumnType.Time:
				{
					var msecs = BitConverter.ToInt32(recordByteArray, pos);
					// Only whole seconds are kept, so 5400123 ms becomes 01:30:00 on the first day
					// of year 1, and -1 gives midnight.
					var ts = (msecs == -1) ? new TimeSpan() : new TimeSpan(0, 0, msecs / 1000);
					objectFromRecord = new DateTime().Add(ts);
					break;
				}
				case AdtColumnType.RowVersion:
				{
					objectFromRecord = BitConverter.ToInt64(recordByteArray, pos);
					break;
				}
				case AdtColumnType.TimeStamp:
				case AdtColumnType.ModTime:
				{
					var julDay = BitConverter.ToInt32(recordByteArray, pos);
					// Milliseconds since midnight follow the day number in the next four bytes.
					var msecs  = BitConverter.ToInt32(recordByteArray, pos + 4);

					objectFromRecord = julDay == 0 ? null : new DateTime(1970, 1, 1).AddDays(julDay - 2440588).AddMilliseconds(msecs);
					break;
				}
				case AdtColumnType.Double:
				{
					var st = Encoding.ASCII.GetString(recordByteArray, pos, 2);
					// Two leading spaces mark an empty double.
					objectFromRecord = st != "  " ? (object) BitConverter.ToDouble(recordByteArray, pos) : null;
					break;
				}
				case AdtColumnType.Numeric:
				{
					var st  = Encoding.ASCII.GetString(recordByteArray, pos, length).TrimEnd().TrimEnd('\0').Trim();
					// Numeric values are stored as ASCII text and parsed to a double by the
					// helper; blank text means null.
					objectFromRecord = st != string.Empty ? (object) Util.Helper.StrToDoubleAnyDelimiter(st) : null;
					break;
				}
				case AdtColumnType.Currency:
				{
					objectFromRecord = BitConverter.ToDouble(recordByteArray, pos);
					break;
				}
				case AdtColumnType.Money:
				{
					// Stored as a count of ten-thousandths, so 123450000 becomes 12345.0000m.
					objectFromRecord = BitConverter.ToInt64(recordByteArray, pos) / (decimal) 10000;
					break;
				}
				case AdtColumnType.Logical:
				{
					// Only 'T' and 'F' map to booleans; any other byte, such as a space, gives
					// null.
					switch((char) recordByteArray[pos])
					{
						case 'F':
							objectFromRecord = false;
							break;
						case 'T':
							objectFromRecord = true;
							break;
						default:
							objectFromRecord = null;
							break;
					}

					break;
				}
				case AdtColumnType.Short:
				{
					objectFromRecord = BitConverter.ToInt16(recordByteArray, pos);
					break;
				}
				case AdtColumnType.Raw:
				{
					// Returns a copy of the field's bytes.
					objectFromRecord = recordByteArray.Skip(pos).Take(length).ToArray();
					break;
				}
				case AdtColumnType.Memo:
				{
					// Of the nine reference bytes, the first four hold the block number and the
					// next four the byte length; a zero length means no content, so the value
					// stays null.
					blockNumber = GetBlockInfo(recordByteArray, pos, out blockTypeBuff, out blockLength);
					if (blockLength != 0) { objectFromRecord = memo?.ReadMemo(blockNumber, blockLength); }

					break;
				}
				case AdtColumnType.NMemo:
				{
					blockNumber = GetBlockInfo(recordByteArray, pos, out blockTypeBuff, out blockLength);
					if (blockLength != 0) { objectFromRecord = memo?.ReadNMemo(blockNumber, blockLength); }

					break;
				}
				case AdtColumnType.Binary:
				case AdtColumnType.Image:
				{
					blockTypeBuff = new byte[9];
					Array.Copy(recordByteArray, pos, blockTypeBuff, 0, 9);
					blockNumber = BitConverter.ToInt32(blockTypeBuff, 0);
					blockLength = BitConverter.ToInt32(blockTypeBuff, 4);
					if (blockLength != 0) { objectFromRecord = memo?.ReadBytes(blockNumber, blockLength); }

					break;
				}
				case AdtColumnType.Integer:
				case AdtColumnType.Autoinc:
				{
					var i = BitConverter.ToInt32(recordByteArray, pos);
					// int.MinValue marks an empty integer.
					objectFromRecord = i != int.MinValue ? i : null;
					break;
				}
				case AdtColumnType.CString:
				{
					var st = _adtBase.DecodeBytesSegment(recordByteArray, pos, length);
					// The text is cut at the first NUL, so "AB\0C" yields "AB".
					var ix = st.IndexOf('\0');
					if (ix >= 0) { st = st.Substring(0, ix); }

					objectFromRecord = st != string.Empty ? st : null;
					break;
				}
				default:
					throw new Exception($"Uexpected DbfColumn Field Type. {field.Type.ToString()}");
			}

			return Util.ResultTuple.Success;
		}
		catch(Exception exc)
		{
			objectFromRecord = null;
			return Util.ResultTuple.Failure(exc.Message, nameof(GetFieldValue));
		}
	}

	private static int GetBlockInfo(byte[] bytes, int pos, out byte[] blockTypeBuff, out int blockLength)
	{
		blockTypeBuff = new byte[9];
		Array.Copy(bytes, pos, blockTypeBuff, 0, 9);
		int blockNumber = BitConverter.ToInt32(blockTypeBuff, 0);
		blockLength = BitConverter.ToInt32(blockTypeBuff, 4);
		return blockNumber;
	}
}
