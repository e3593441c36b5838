/*
 * Decodes one raw record at a time into boxed values, one for each field of the owning
 * ParadoxBase. ReadNextRecord pulls the next record's bytes through RecordBlockReader, then passes
 * each field's byte range to GetFieldValue. Its type switch turns the stored bytes into strings,
 * integers, doubles, dates, times, BCD numbers or memo and blob data. Integers and doubles are
 * stored big-endian with the sign bit flipped, so Calc and GetDoubleVal undo that before calling
 * BitConverter. The value list is replaced on every read and is what GetValue returns.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Text;
using Meta;

namespace MetaAdapter.Dbs.Paradox.NativeParadox;

public class ParadoxRecord
{
    private ParadoxBase paradoxBase;

    /// <summary>
    /// Holds the current record's values only and is cleared at the start of each ReadNextRecord.
    /// </summary>
    private readonly List<object> values;

    /// <summary>
    /// Counts the records returned so far; reading stops when it equals the header's dataOffset.
    /// </summary>
    private int recordCounter = 0;

    private RecordBlockReader rawRecord;

    public ParadoxRecord(ParadoxBase paradoxBase)
    {
        this.paradoxBase = paradoxBase;
        values = new List<object>();
    }

    internal object[] ToValueArray()
    {
        return values.ToArray();
    }

    private ParadoxFileHeader Hd => paradoxBase.GetHeader();

    public object GetValue(int ix)
    {
        return values[ix];
    }

    internal bool ReadNextRecord(BinaryReader br)
    {
        values.Clear();

        if (recordCounter == paradoxBase.GetHeader().dataOffset) // 0 to (number - 1)
            return false;

        // Created on the first read with a block size of version times 1024 bytes, then kept so
        // that a partly read block carries over to the next record.
        if (rawRecord == null)
            rawRecord = new RecordBlockReader(Hd.version * 1024, paradoxBase);

        // Reads blocks until a full record is buffered.
        while (rawRecord.NeedsMoreData())
        {
            rawRecord.ReadBlock(br);
        }

        var bytes = rawRecord.GetRecordBytes();

        recordCounter++;

        foreach (var field in paradoxBase.Fields)
        {
            // The returned ResultTuple is not used, so a field that fails to decode is simply
            // null.
            GetFieldValue(field, bytes, paradoxBase.Memo, out var value);

            values.Add(value);
        }

        return true;
    }

    private Util.ResultTuple GetFieldValue(ParadoxField fld, byte[] bytes, ParadoxMemo memo, out object value)
    {
        try
        {
            byte[] part;
            value = null;
            // Each field works on its own copy, because Calc and GetDoubleVal rewrite the bytes in
            // place.
            part = new byte[fld.InternalLength];
            Array.Copy(bytes, fld.InternalOffset, part, 0, fld.InternalLength);
            switch (fld.Type)
            {
                case ParadoxColumnType.Alpha:
                    {
                        value = paradoxBase.GetStringInCodePage(part);
                    }

                    break;
                case ParadoxColumnType.Short:
                    {
                        // An all-zero field means empty and stays null; a stored zero is 0x80
                        // 0x00, so it still decodes.
                        if (!CheckEmptyField(part, 2))
                        {
                            value = Calc(part, 2);
                        }
                    }

                    break;
                case ParadoxColumnType.Long:
                case ParadoxColumnType.AutoInc:
                    {
                        if (!CheckEmptyField(part, 4))
                        {
                            value = Calc(part, 4);
                        }
                    }

                    break;
                case ParadoxColumnType.Currency:
                case ParadoxColumnType.Number:
                    {
                        if (!CheckEmptyField(part, 8))
                        {
                            value = GetDoubleVal(part);
                        }
                    }

                    break;
                case ParadoxColumnType.Date:
                    {
                        if (!CheckEmptyField(part, 4))
                        {
                            var day = (int)Calc(part, 4);
                            // Days are offset by 693596 from 1900-01-01, so 693597 gives
                            // 1900-01-02; 693594 and non-positive values stay null.
                            if (day != 693594 && day > 0)
                                value = new DateTime(1900, 1, 1).AddDays(day - 693596);
                        }
                    }

                    break;
                case ParadoxColumnType.Time:
                    {
                        if (!CheckEmptyField(part, 4))
                        {
                            var milliseconds = (int)Calc(part, 4);

                            //rest until next whole day
                            milliseconds %= 86400000; //(24 hours*60 min*60 seconds * 1000 milliseconds)

                            // Example: 45296000 ms gives 12 hours, 34 minutes and 56 seconds;
                            // leftover milliseconds are dropped.
                            var hours = milliseconds / 3600000;
                            var mins = (milliseconds / 60000) % 60;
                            var secs = (milliseconds % 60000) / 1000;

                            value = new TimeSpan(0, hours, mins, secs);
                        }
                    }

                    break;
                case ParadoxColumnType.Timestamp:
                    {
                        if (!CheckEmptyField(part, 8))
                        {
                            // The double holds milliseconds; dividing by 1000 and then splitting
                            // by 86400 gives whole days and the seconds within the day, and a day
                            // of zero stays null.
                            var msVal = GetDoubleVal(part);
                            msVal /= 1000;
                            var day = (int)(msVal / 86400);
                            var secs = (int)(msVal % 86400);
                            var hour = secs / (60 * 60);
                            var minute = (secs / 60) % 60;
                            var second = secs % 60;

                            if (day != 0)
                                value = new DateTime(1900,1, 1, hour, minute, second).AddDays(day - 693596);
                        }
                    }

                    break;
                case ParadoxColumnType.Bcd:
                    {
                        // There is no empty check here because DecodeBcd returns null itself when
                        // the first byte is zero.
                        value = DecodeBcd(part, fld.BcdMantissa);
                    }

                    break;
                case ParadoxColumnType.Logical:
                    {
                        if (!CheckEmptyField(part, 1))
                        {
                            value = (byte)Calc(part, 1) != 0;
                        }
                    }

                    break;
                case ParadoxColumnType.Bytes:
                    {
                        // Returns a copy of the field's bytes.
                        var data = new byte[fld.InternalLength];
                        Array.Copy(part, data, fld.InternalLength);
                        value = data;
                    }

                    break;
                case ParadoxColumnType.MemoBlob:
                case ParadoxColumnType.Blob:
                case ParadoxColumnType.FmtMemoBlob:
                case ParadoxColumnType.Ole:
                case ParadoxColumnType.Graphic:
                    {
                        /* read memo if exists, or blob */
                        var val = memo?.ResolveBlock(part, fld.InternalLength, fld.Type == ParadoxColumnType.Graphic ? 17 : 9);
                        // Graphic passes 17 to ResolveBlock and the other blob types pass 9; with
                        // no memo file val is null and the field stays null.
                        if (val != null && val.Length > 0)
                        {
                            // Blob and Graphic keep raw bytes; the memo types are decoded to text
                            // in the table's code page.
                            value = fld.Type == ParadoxColumnType.Blob || fld.Type == ParadoxColumnType.Graphic
                                ? val
                                : (object)paradoxBase.GetStringInCodePage(val);
                        }
                    }

                    break;
            }

            return Util.ResultTuple.Success;
        }
        catch (Exception ex)
        {
            // Any exception leaves the field null and reports a failure carrying the exception
            // message.
            value = null;
            return Util.ResultTuple.Failure(ex.Message, "GetFieldValue");
        }
    }

    /// <summary>
    /// A positive value has the sign bit set, which is cleared; a negative value has every byte
    /// inverted. The big-endian bytes are then reversed for BitConverter.
    /// </summary>
    private double GetDoubleVal(byte[] values)
    {
        if ((values[0] & 0x80) != 0) // is the sign bit set?
        {
            CorrectFirstByte(ref values);
        }
        else
        {
            for (int i = 0; i < 8; i++)
                values[i] = (byte)~values[i];
        }

        Array.Reverse(values, 0, 8);
        return BitConverter.ToDouble(values, 0);
    }

    /// <summary>
    /// Example for a Short: 0x80 0x05 becomes 0x00 0x05, reversed to 0x05 0x00, giving 5; 0x7F 0xFB
    /// becomes 0xFF 0xFB, giving -5.
    /// </summary>
    private object Calc(byte[] data, int size)
    {
        CorrectFirstByte(ref data);
        Array.Reverse(data, 0, size);
        switch (size)
        {
            case 1:
                return data[0];

            case 2:
                return BitConverter.ToInt16(data, 0);

            case 4:
                return BitConverter.ToInt32(data, 0);

            case 8:
                return BitConverter.ToInt64(data, 0);

            default:
                throw new Exception("wrong size");
        }
    }

    private void CorrectFirstByte(ref byte[] data)
    {
        data[0] ^= 0x80;
    }

    /// <summary>
    /// Tests the raw bytes before any sign flip, so only an all-zero field counts as empty.
    /// </summary>
    private static bool CheckEmptyField(byte[] data, int size)
    {
        switch (size)
        {
            case 1:
                return (data[0] == 0);
            case 2:
                return BitConverter.ToInt16(data, 0) == 0;
            case 4:
                return BitConverter.ToInt32(data, 0) == 0;
            case 8:
                return BitConverter.ToInt64(data, 0) == 0;
            default:
                throw new Exception("wrong size");
        }
    }

    /// <summary>
    /// Reads 17 bytes as 34 four-bit digits. Byte 0 holds the sign bit, and its low six bits must
    /// equal len or the result is 0. The digits run from nibble 2 to nibble 33, and the last len of
    /// them come after the decimal point. A clear top bit means negative, and every digit is then
    /// XORed with 0xF. Example with len 2: digits 0…0 1 2 3 4 5 give 123.45.
    /// </summary>
    public static object DecodeBcd(byte[] data, int len)
    {
        int neg = 0;

        if (data[0] == 0)
            return null;
        var builder = new StringBuilder();
        if ((data[0] & 0x80) == 0)
        {
            builder.Append('-');
            neg = 15; // 0xF
            // A negative value with any zero byte returns null.
            if (data.Any(a => a == 0)) return null;
        }

        if ((data[0] & 0x3F) != len)
            return 0;
        int zeroCounter = 1;
        // Leading zero digits are skipped until the first nonzero one; if every integer digit is
        // zero, a single 0 is written.
        for (int i = 2; i < 34 - len; i++)
        {
            int val = GetVal(i, data);
            if (zeroCounter == 1 && ((val ^ neg) != 0))
                zeroCounter = 0;
            if (zeroCounter == 0)
                builder.Append(GetChar(val, neg));
        }

        if (zeroCounter == 1)
            builder.Append('0');
        builder.Append(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);

        for (int i = 34 - len; i < 34; i++)
        {
            int val = GetVal(i, data);
            builder.Append(GetChar(val, neg));
        }

        return Convert.ToDouble(builder.ToString());
    }

    private char GetCharFromInt(int val)
    {
        return ASCIIEncoding.ASCII.GetChars([(byte)val])[0];
    }

    /// <summary>
    /// Odd positions take the low nibble of byte c/2 and even positions the high nibble, so nibbles
    /// 0 and 1 both come from byte 0.
    /// </summary>
    private static int GetVal(int c, byte[] data) => ((((c % 2) != 0) ? data[c / 2] : (data[c / 2] >> 4)) & 0x0F);

    /// <summary>
    /// Turns a digit, XORed with neg, into its ASCII character.
    /// </summary>
    private static char GetChar(int val, int neg)
    {
        var str = Encoding.ASCII.GetString([(byte)((val ^ neg) + '0')]);
        return str[0];
    }
}
