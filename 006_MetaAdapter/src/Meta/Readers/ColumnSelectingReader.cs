/*
 * A reader over another reader that shows only the named columns, in the order
 * given; names match case-insensitively. Original is the reader underneath.
 */
using System.Data;

namespace Meta;

public sealed class ColumnSelectingReader : IDataReader
{
    /// <summary>
    /// Position i of this reader maps to _ordinals[i] in Original; for requested columns ["b","a"]
    /// over an original with columns a, b, c, this holds [1, 0].
    /// </summary>
    private readonly int[] _ordinals;
    /// <summary>
    /// Kept as passed so GetOrdinal can search the requested names; GetName instead reports the
    /// spelling of the original reader.
    /// </summary>
    private readonly string[] _names;

    public ColumnSelectingReader(IDataReader original, string[] columnNames)
    {
        Original = original;
        _names = columnNames;
        // Each name is resolved once, through the GetOrdinal of the original reader, so that
        // reader's matching rules apply here and an unknown name fails at construction rather than
        // on the first read.
        _ordinals = columnNames.Select(original.GetOrdinal).ToArray();
    }

    public IDataReader Original { get; }

    public int FieldCount => _ordinals.Length;
    public object this[int i] => GetValue(i);
    public object this[string name] => GetValue(GetOrdinal(name));
    public int Depth => Original.Depth;
    public bool IsClosed => Original.IsClosed;
    public int RecordsAffected => Original.RecordsAffected;

    public int GetOrdinal(string name)
    {
        // Array.FindIndex returns the first match, so if a name was requested twice, the later
        // position can only be reached by index.
        var i = Array.FindIndex(_names, a => string.Equals(a, name, StringComparison.OrdinalIgnoreCase));
        return i >= 0 ? i : throw new IndexOutOfRangeException(name);
    }

    public string GetName(int i) => Original.GetName(_ordinals[i]);
    public string GetDataTypeName(int i) => Original.GetDataTypeName(_ordinals[i]);
    public Type GetFieldType(int i) => Original.GetFieldType(_ordinals[i]);
    public object GetValue(int i) => Original.GetValue(_ordinals[i]);
    public int GetValues(object[] values)
    {
        // Copies no more than the caller's array holds and returns how many were copied; for
        // example, 3 selected columns into a 2-slot array gives 2.
        var n = Math.Min(values.Length, _ordinals.Length);
        for (var i = 0; i < n; i++) values[i] = GetValue(i);
        return n;
    }
    public bool GetBoolean(int i) => Original.GetBoolean(_ordinals[i]);
    public byte GetByte(int i) => Original.GetByte(_ordinals[i]);
    public long GetBytes(int i, long fieldOffset, byte[]? buffer, int bufferoffset, int length) => Original.GetBytes(_ordinals[i], fieldOffset, buffer, bufferoffset, length);
    public char GetChar(int i) => Original.GetChar(_ordinals[i]);
    public long GetChars(int i, long fieldoffset, char[]? buffer, int bufferoffset, int length) => Original.GetChars(_ordinals[i], fieldoffset, buffer, bufferoffset, length);
    public IDataReader GetData(int i) => Original.GetData(_ordinals[i]);
    public DateTime GetDateTime(int i) => Original.GetDateTime(_ordinals[i]);
    public decimal GetDecimal(int i) => Original.GetDecimal(_ordinals[i]);
    public double GetDouble(int i) => Original.GetDouble(_ordinals[i]);
    public float GetFloat(int i) => Original.GetFloat(_ordinals[i]);
    public Guid GetGuid(int i) => Original.GetGuid(_ordinals[i]);
    public short GetInt16(int i) => Original.GetInt16(_ordinals[i]);
    public int GetInt32(int i) => Original.GetInt32(_ordinals[i]);
    public long GetInt64(int i) => Original.GetInt64(_ordinals[i]);
    public string GetString(int i) => Original.GetString(_ordinals[i]);
    public bool IsDBNull(int i) => Original.IsDBNull(_ordinals[i]);
    /// <summary>
    /// This view offers no schema table and only the current result set.
    /// </summary>
    public DataTable? GetSchemaTable() => null;
    public bool NextResult() => false;
    public bool Read() => Original.Read();
    /// <summary>
    /// Close and Dispose act on Original, so disposing this wrapper also disposes the reader
    /// underneath.
    /// </summary>
    public void Close() => Original.Close();
    public void Dispose() => Original.Dispose();
}
