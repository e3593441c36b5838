/*
 * Opens one table file, reads its header, optional extended header and field definitions during
 * construction, then serves rows one at a time through IDataReader. The constructor must finish
 * first. It fills the field list with the offsets, lengths and names that ParadoxRecord uses to
 * slice each raw record, and it attaches the memo file that blob-type fields resolve through. Read
 * advances the shared BinaryReader, and the indexers and typed getters all return values from the
 * current Record. A header that fails to parse leaves the header null, which Valid reports as
 * false.
 */
using Meta.Extensions;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;

namespace MetaAdapter.Dbs.Paradox.NativeParadox;

/// <summary>
/// Values come back only as boxed objects; GetFieldType, GetBytes, GetChars and GetData throw
/// NotSupportedException.
/// </summary>
public class ParadoxReader : ParadoxBase, IDataReader, IDataRecord
{
    /// <summary>
    /// Single reader over RecordStream, shared by header parsing, field parsing and record reads,
    /// so its position carries over from one step to the next.
    /// </summary>
    readonly BinaryReader br;

    /// <summary>
    /// Opens with an empty password and no charset.
    /// </summary>
    public ParadoxReader(string fileName) : this(fileName, string.Empty, null)
    {
    }

    public ParadoxReader(string fileName, string password, string charset) : base(fileName)
    {
        Password = password;
        // FileShare.ReadWrite lets the table open even while another process has it open for
        // writing.
        RecordStream = new FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
        br = new BinaryReader(RecordStream, Encoding.ASCII);

        try
        {
            // The header is read before the extended header and field definitions, since both
            // follow it in the stream and depend on its values.
            GetHeader().Read(GetRecordReader());
            if (HasHeader4)
                GetExtendedHeader().Read(GetRecordReader());

            // The encoding is set before ReadFieldHeaders because field names are decoded with
            // GetStringInCodePage.
            SetEncoding(charset);
            ReadFieldHeaders();
        }
        catch
        {
            // Any parsing failure clears the header, so Valid returns false and callers such as
            // FetchSingleTableColumns skip the table instead of throwing.
            SetHeader(null);
        }
        
        try
        {
            // The memo file has the table's name with the MB extension; when it is missing or
            // fails to open, Memo stays null and memo or blob fields read as null.
            string memoFname = Util.Helper.FileNameWithExtension(fileName, "MB");
            if (File.Exists(memoFname))
                Memo = new ParadoxMemo(memoFname, this);

        }
        catch (Exception)
        {
            Memo = null;
        }

    }

    internal BinaryReader GetRecordReader()
    {
        return br;
    }

    /// <summary>
    /// Reads one definition per field, then skips ahead to the name block and gives the fields
    /// their null-terminated names in order. Offsets accumulate: Alpha of length 10, then Long of
    /// 4, then Bcd give offsets 0, 10 and 14, and a following field starts at 31.
    /// </summary>
    private void ReadFieldHeaders()
    {

        int recOffset = 0, j;

        RecordHeader dft = new RecordHeader();
        _fields.Clear();
        // The header's recordLength value is the loop count here, with one two-byte definition
        // read per field.
        for (int i = 0; i < GetHeader().recordLength; i++)
        {
            dft.ReadFrom(GetRecordReader());
            var type = (ParadoxColumnType)dft.FirstByte;

            // Bcd fields always take 17 bytes, and their second definition byte becomes the count
            // of digits after the decimal point used by DecodeBcd.
            var fld = new ParadoxField
            {
                InternalOffset = recOffset,
                Type = type,
                BcdMantissa = type == ParadoxColumnType.Bcd ? dft.SecondByte : 0,
                InternalLength = type == ParadoxColumnType.Bcd ? 17 : dft.SecondByte
            };
            _fields.Add(fld);
            recOffset += fld.InternalLength;
        }

        /* Skip unknown data */
        GetRecordReader().ReadBytes(4);
        // Four bytes per field follow the definitions, then a block whose size depends on
        // GetRecordHeaderOffset: 0x105 bytes when it is 70 or more, 0x4F otherwise.
        GetRecordReader().ReadBytes(GetHeader().recordLength * 4);
        GetRecordReader().ReadBytes(GetRecordHeaderOffset() >= 70 ? 0x105 : 0x4F);
        // Name bytes run from the current position up to the header's keyLength; a keyLength
        // behind the current position gives a negative count, ReadBytes throws, and the
        // constructor's catch turns that into a null header.
        var namesLength = (int)((long)GetHeader().keyLength - GetRecordReader().BaseStream.Position);
        var namesBytes = GetRecordReader().ReadBytes(namesLength);

        /* Read field names */
        recOffset = 0;
        foreach (ParadoxField recordField in _fields)
        {
            List<byte> nameBytes = new();

            // Each name scan resumes just past the previous terminator; if no terminator appears
            // before namesLength, the field keeps no name and later fields find nothing more.
            for (j = recOffset; j < namesLength; j++)
            {
                var chr = namesBytes[j];
                if (chr != 0)
                {
                    nameBytes.Add(chr);
                }
                else
                {
                    recordField.Name = GetStringInCodePage(nameBytes.ToArray());
                    recOffset = j + 1;
                    break;
                }
            }
        }
    }


    /// <summary>
    /// Returns true for unencrypted tables; otherwise it compares the key stored in the file with
    /// GetPasswordKey.
    /// </summary>
    private bool IsPasswordValid()
    {
        if (!IsEncrypted())
            return true;

        uint fileKey = GetEncryptionKey();
        uint passwordKey = GetPasswordKey();

        return fileKey == passwordKey;
    }

    public static bool IsTableEncrypted(string fname)
    {
        using var pdxreader = new ParadoxReader(fname, string.Empty, null);
        // When the header's fileSize holds 0xFF00FF00, the extended header's stamp
        // decides; otherwise any nonzero fileSize counts as encrypted.
        return pdxreader.GetHeader().fileSize == 0xFF00FF00 ? pdxreader.GetExtendedHeader().stamp != 0 : pdxreader.GetHeader().fileSize != 0;
    }

    /// <summary>
    /// Maps the header's encryption value by range: 3 or less gives 30, 4 gives 35, 5 to 9 give 40,
    /// 10 and 11 give 50, 12 gives 70, anything higher gives 65535. ReadFieldHeaders only compares
    /// the result with 70.
    /// </summary>
    private int GetRecordHeaderOffset()
    {
        if (GetHeader().encryption <= 3)
        {
            return 30;
        }

        if (GetHeader().encryption <= 4)
        {
            return 35;
        }

        if (GetHeader().encryption <= 9)
        {
            return 40;
        }

        if (GetHeader().encryption <= 11)
        {
            return 50;
        }

        if (GetHeader().encryption <= 12)
        {
            return 70;
        }

        return 65535; // ushort MaxValue
    }

    public void Dispose()
    {
        // Disposing the BinaryReader also closes RecordStream, which it owns by default, before
        // the base cleanup runs.
        GetRecordReader()?.Dispose();
        base.Dispose();
    }

    public object this[int index] => Record.GetValue(index);

    /// <summary>
    /// Case-insensitive name lookup; a missing name throws ArgumentException, whereas GetOrdinal
    /// returns -1.
    /// </summary>
    object IDataRecord.this[string idx]
    {
        get
        {
            for (int i = 0; i < FieldCount; i++)
                if (Fields[i].Name.Equals(idx, StringComparison.OrdinalIgnoreCase))
                    return this[i];
            throw new ArgumentException("Column name not found: " + idx);
        }
    }

    /// <summary>
    /// Opens the file only to read its header and returns the dataOffset value, the same value
    /// ReadNextRecord uses as the number of records.
    /// </summary>
    internal static long GetRecordCount(string filename)
    {
        using var px = new ParadoxReader(filename, string.Empty, null);
        return px.GetHeader().dataOffset;
    }

    public void Close()
    {
    }

    /// <summary>
    /// Builds one schema row per field, with ColumnOrdinal counting from 1; the precision from
    /// ToColumnDataType fills both ColumnSize and NumericPrecision.
    /// </summary>
    public DataTable GetSchemaTable()
    {
        DataTable dt = new DataTable();

        dt.Columns.Add("IsKey", typeof(bool));
        dt.Columns.Add("BaseCatalogName", typeof(string));
        dt.Columns.Add("BaseColumnName", typeof(string));
        dt.Columns.Add("BaseSchemaName", typeof(string));
        dt.Columns.Add("BaseTableName", typeof(string));
        dt.Columns.Add("DataType", typeof(string));
        dt.Columns.Add("ColumnName", typeof(string));
        dt.Columns.Add("ColumnOrdinal", typeof(int));
        dt.Columns.Add("ColumnSize", typeof(string));
        dt.Columns.Add("DataTypeName", typeof(string));
        dt.Columns.Add("AllowDBNull", typeof(bool));
        dt.Columns.Add("IsUnique", typeof(bool));
        dt.Columns.Add("IsAliased", typeof(bool));
        dt.Columns.Add("IsExpression", typeof(bool));
        dt.Columns.Add("IsReadOnly", typeof(bool));
        dt.Columns.Add("IsRowVersion", typeof(bool));
        dt.Columns.Add("IsAutoIncrement", typeof(bool));
        dt.Columns.Add("IsLong", typeof(bool));
        dt.Columns.Add("IsHidden", typeof(bool));
        dt.Columns.Add("IsCaseSensitive", typeof(bool));
        dt.Columns.Add("IsFilelink", typeof(bool));
        dt.Columns.Add("NumericPrecision", typeof(string));
        dt.Columns.Add("NumericScale", typeof(string));
        dt.Columns.Add("ProviderDbType", typeof(string));
        dt.Columns.Add("ProviderSpecificDataType", typeof(string));
        dt.Columns.Add("BaseServerName", typeof(string));
        dt.Columns.Add("UdtAssemblyQualifiedName", typeof(string));
        dt.Columns.Add("XmlSchemaCollectionDatabase", typeof(string));
        dt.Columns.Add("XmlSchemaCollectionOwningSchema", typeof(string));
        dt.Columns.Add("XmlSchemaCollectionName", typeof(string));

        int ordinal = 1;
        foreach (ParadoxField field in Fields)
        {
            DataRow newRow = dt.NewRow();
            newRow["IsKey"] = true;
            newRow["BaseCatalogName"] = string.Empty;
            newRow["BaseColumnName"] = field.Name;
            newRow["BaseSchemaName"] = string.Empty;
            newRow["BaseTableName"] = GetBaseFileName();
            newRow["DataType"] = Meta.Model.TableColumn.GetSystemType(field.ToColumnDataType().ColumnType);
            newRow["ColumnName"] = field.Name;
            newRow["ColumnOrdinal"] = ordinal;
            newRow["ColumnSize"] = field.ToColumnDataType().Precision;
            newRow["DataTypeName"] = field.ToColumnDataType().TypeName;
            newRow["AllowDBNull"] = false;
            newRow["IsUnique"] = false;
            newRow["IsAliased"] = false;
            newRow["IsExpression"] = false;
            newRow["IsReadOnly"] = false;
            newRow["IsRowVersion"] = false;
            newRow["IsAutoIncrement"] = false;
            newRow["IsLong"] = field.ToColumnDataType().ColumnType.IsLargeObject();
            newRow["IsHidden"] = false;
            newRow["IsCaseSensitive"] = false;
            newRow["IsFilelink"] = false;
            newRow["NumericPrecision"] = field.ToColumnDataType().Precision;
            newRow["NumericScale"] = field.ToColumnDataType().Scale;

            dt.Rows.Add(newRow);

            ordinal += 1;
        }

        return dt;
    }

    public bool NextResult()
    {
        return false;
    }

    /// <summary>
    /// Each call decodes the next record into Record's value list and returns false once the
    /// header's record count is reached.
    /// </summary>
    public bool Read()
    {
        return Record.ReadNextRecord(GetRecordReader());
    }

    public int Depth { get; }

    public bool IsClosed { get; }

    public int RecordsAffected { get; }

    string IDataRecord.GetName(int i)
    {
        return Fields[i].Name;
    }

    string IDataRecord.GetDataTypeName(int i)
    {
        return Fields[i].ToColumnDataType().TypeName;
    }

    Type IDataRecord.GetFieldType(int i)
    {
        throw new NotSupportedException();
    }

    object IDataRecord.GetValue(int i)
    {
        return this[i];
    }

    /// <summary>
    /// Fills values in field order, so the array must hold at least FieldCount items or an
    /// IndexOutOfRangeException is thrown.
    /// </summary>
    int IDataRecord.GetValues(object[] values)
    {
        for (int i = 0; i < FieldCount; i++)
        {
            values[i] = this[i];
        }

        return FieldCount;
    }

    int IDataRecord.GetOrdinal(string name)
    {
        for (int i = 0; i < FieldCount; i++)
        {
            if (Fields[i].Name.Equals(name, StringComparison.OrdinalIgnoreCase))
            {
                return i;
            }
        }

        return -1;
    }

    bool IDataRecord.GetBoolean(int i)
    {
        return Convert.ToBoolean(this[i]);
    }

    byte IDataRecord.GetByte(int i)
    {
        return Convert.ToByte(this[i]);
    }

    long IDataRecord.GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
    {
        throw new NotSupportedException();
    }

    char IDataRecord.GetChar(int i)
    {
        return Convert.ToChar(this[i]);
    }

    long IDataRecord.GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
    {
        throw new NotSupportedException();
    }

    Guid IDataRecord.GetGuid(int i)
    {
        return (Guid)this[i];
    }

    short IDataRecord.GetInt16(int i)
    {
        return Convert.ToInt16(this[i]);
    }

    int IDataRecord.GetInt32(int i)
    {
        return Convert.ToInt32(this[i]);
    }

    long IDataRecord.GetInt64(int i)
    {
        return Convert.ToInt64(this[i]);
    }

    float IDataRecord.GetFloat(int i)
    {
        return Convert.ToSingle(this[i]);
    }

    double IDataRecord.GetDouble(int i)
    {
        return Convert.ToDouble(this[i]);
    }

    string IDataRecord.GetString(int i)
    {
        return Convert.ToString(this[i]);
    }

    decimal IDataRecord.GetDecimal(int i)
    {
        return Convert.ToDecimal(this[i]);
    }

    DateTime IDataRecord.GetDateTime(int i)
    {
        return Convert.ToDateTime(this[i]);
    }

    IDataReader IDataRecord.GetData(int i)
    {
        throw new NotSupportedException();
    }

    /// <summary>
    /// Empty fields are stored as null rather than DBNull.Value, so this checks for null.
    /// </summary>
    public bool IsDBNull(int i)
    {
        return this[i] == null;
    }

    public int FieldCount => _fields.Count;

    /// <summary>
    /// Checks the header values against fixed ranges; a null header, left by a failed parse in the
    /// constructor, is invalid.
    /// </summary>
    public bool Valid
    {
        get
        {
            if (GetHeader() == null) return false;
            if (GetHeader().fileType > 8) return false;
            if (GetHeader().version > 32 || GetHeader().version < 1) return false;
            if (GetHeader().encryption > 15 || GetHeader().encryption < 3) return false;
            return GetHeader().recordLength > 0;
        }
    }
    internal string GetStringField(int i) => (string)this[i];
    /// <summary>
    /// Unboxing cast: any entry that isn't a boxed int, null included, throws.
    /// </summary>
    internal int GetIntField(int i) => (int)this[i];

    /// <summary>
    /// Skips ahead i records and returns false as soon as the table runs out; for zero or negative
    /// i it returns true at once.
    /// </summary>
    public bool ReadN(int i)
    {
        for (int n = 0; n < i; n++)
        {
            if (!Read())
                return false;
        }

        return true;
    }
}
