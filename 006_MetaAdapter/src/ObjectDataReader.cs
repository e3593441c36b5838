/*
 * Presents a SampleRowGenerator as an IDataReader so generated rows can feed code that consumes
 * ADO.NET readers. Read advances the current generator, and the indexers and typed getters all
 * read from it by ordinal, converting with Convert. SetCurrentRecord swaps in another generator at
 * any time. Field names come from a fixed one-entry list, so FieldCount is always 1, while type
 * names and types come from the column-type array by ordinal.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Text;
using Meta;

internal sealed class ObjectDataReader : IDataReader
{
    /// <summary>
    /// Seeds the first generator and answers GetDataTypeName and GetFieldType by ordinal.
    /// </summary>
    private Meta.ColumnDataType[] _columnDataTypes;
    /// <summary>
    /// Current row source; Read advances it and SetCurrentRecord replaces it.
    /// </summary>
    private SampleRowGenerator _values;
    private readonly int _depth;
    private bool _isClosed;
    private readonly int _recordsAffected;

    public ObjectDataReader(ColumnDataType[] columnDataTypes)
    {
        _columnDataTypes = columnDataTypes;
        // Building a generator here lets the reader be read without a prior SetCurrentRecord call.
        _values = new SampleRowGenerator(_columnDataTypes);
    }

    public SampleRowGenerator GetCurrentRecord() => _values;

    public void SetCurrentRecord(SampleRowGenerator dataRow) => _values = dataRow;

    private string[] GetFieldNames() => new[] { "name" };

    public object this[int i] => GetCurrentRecord().GetValue(i);

    /// <summary>
    /// Only "name" resolves, to ordinal 0; any other name throws ArgumentException, whereas
    /// GetOrdinal returns -1 for the same input.
    /// </summary>
    public object this[string name]
    {
        get
        {
            var fieldNames = GetFieldNames();
            var idx = Array.IndexOf(fieldNames, name);

            if (idx >= 0)
                return this[idx];

            throw new ArgumentException("Field name not found: " + name);
        }
    }

    /// <summary>
    /// Only records the flag; nothing is released, Dispose does nothing, and Read does not check
    /// the flag.
    /// </summary>
    public void Close() => SetClosedFlag(isClosed: true);
    public DataTable GetSchemaTable() { throw new NotSupportedException(); }
    public bool NextResult() => false;
    
    /// <summary>
    /// Whether reading continues depends entirely on the generator's Advance result.
    /// </summary>
    public bool Read() => GetCurrentRecord().Advance();

    public int Depth => _depth;

    public bool IsClosed => _isClosed;

    private void SetClosedFlag(bool isClosed) => _isClosed = isClosed;

    public int RecordsAffected => _recordsAffected;

    public int FieldCount => GetFieldNames().Length;
    public string GetName(int i) => GetFieldNames()[i];
    public string GetDataTypeName(int i) => _columnDataTypes[i].TypeName;
    public Type GetFieldType(int i) => _columnDataTypes[i].SystemType;
    
    public object GetValue(int i) => this[i];

    /// <summary>
    /// The caller's array needs at least FieldCount slots, otherwise indexing throws; the return
    /// value is the number of slots filled.
    /// </summary>
    public int GetValues(object[] values)
    {
        for (var i = 0; i < FieldCount; i++) 
            values[i] = this[i];

        return FieldCount;
    }
    
    public int GetOrdinal(string name) => Array.IndexOf(GetFieldNames(), name);
    public bool GetBoolean(int i) => Convert.ToBoolean(this[i]);
    public byte GetByte(int i) => Convert.ToByte(this[i]);
    public long GetBytes(int i, long fieldOffset, byte[]? buffer, int bufferoffset, int length) { throw new NotSupportedException(); }
    public char GetChar(int i) => Convert.ToChar(this[i]);
    public long GetChars(int i, long fieldoffset, char[]? buffer, int bufferoffset, int length) { throw new NotSupportedException(); }
    public Guid GetGuid(int i) => (Guid)this[i];
    public short GetInt16(int i) => Convert.ToInt16(this[i]);
    public int GetInt32(int i) => Convert.ToInt32(this[i]);
    public long GetInt64(int i) => Convert.ToInt64(this[i]);
    public float GetFloat(int i) => Convert.ToSingle(this[i]);
    public double GetDouble(int i) => Convert.ToDouble(this[i]);
    /// <summary>
    /// Explicit interface implementation, so GetString is reachable only through an IDataRecord
    /// reference.
    /// </summary>
    string IDataRecord.GetString(int i) => Convert.ToString(this[i]);
    public decimal GetDecimal(int i) => Convert.ToDecimal(this[i]);
    public DateTime GetDateTime(int i) => Convert.ToDateTime(this[i]);
    public IDataReader GetData(int i) { throw new NotSupportedException(); }
    /// <summary>
    /// Only a null reference counts as missing; a DBNull.Value from the generator is reported as a
    /// value.
    /// </summary>
    public bool IsDBNull(int i) => this[i] == null;

    public void Dispose() { }
}
