/*
 * Drains a source reader fully into memory when constructed, sorts the buffered rows by the named
 * key columns, then serves them back through IDataReader as a forward-only cursor. The source
 * reader is disposed once drained, so this reader owns its rows for its whole lifetime. Rows are
 * ordered by comparing their key values through CompareToHelper.CompareValues, with the key column
 * types on both sides. A Read must come before any value access, because the cursor starts before
 * the first row.
 */
using Meta;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Util;

namespace MetaAdapter.Base.Readers;

public sealed class SortedTableReader : IDataReader
{
    private readonly string[] _columns;
    /// <summary>
    /// One-based cursor: it is 0 before the first Read and n after the n-th, which is why
    /// CurrentRowValues reads _data[index - 1].
    /// </summary>
    private int index;
    private List<RowValues> _data = [];
    public SortedTableReader(
        IDataReader reader,
        string[] columnNames,
        ColumnType[] columnTypes,
        string[] keys,
        bool ignoreMilliseconds)
    {
        _columns = columnNames;

        Sort(reader, columnTypes, keys, ignoreMilliseconds);
    }

    private void Sort(IDataReader reader, ColumnType[] columnTypes, string[] keys, bool ignoreMilliseconds)
    {
        // Resolves each key name to its column position and type. A key absent from the column
        // names throws before any row is read.
        var keyIndices = new int[keys.Length];
        var keysTypes = new ColumnType[keys.Length];
        for (var i = 0; i < keys.Length; i++)
        {
            keyIndices[i] = System.Array.IndexOf(_columns, keys[i]);
            if (keyIndices[i] < 0)
            {
                reader.Dispose();
                throw new System.Exception(StringResolver.GetString(1332241749));
            }
            keysTypes[i] = columnTypes[keyIndices[i]];
        }

        // The using disposes the passed reader even when reading fails, so callers must not reuse
        // it. Each row keeps reader.FieldCount values, while GetValues copies only
        // columnNames.Length of them.
        using (reader)
        {
            while (reader.Read())
            {
                var v = new object[reader.FieldCount];
                _ = reader.GetValues(v);
                _data.Add(new RowValues(v));
            }
        }

        // List.Sort is not stable, so rows with equal keys can come out in any order relative to
        // each other.
        _data.Sort((a, b) => CompareToHelper.CompareValues(a.SelectValues(keyIndices), b.SelectValues(keyIndices), keysTypes, keysTypes, ignoreMilliseconds));
    }
    public int GetOrdinal(string name) => System.Array.IndexOf(_columns, name);

    public int FieldCount => _columns.Length;
    public string GetName(int i) => _columns[i];
    public string GetDataTypeName(int i) => throw new System.NotSupportedException();
    public System.Type GetFieldType(int i) => throw new System.NotSupportedException();
    private object[] CurrentRowValues => _data[index - 1].Values;
    public object this[int i] => (CurrentRowValues)[i];
    public object this[string name] => (CurrentRowValues)[GetOrdinal(name)];
    /// <summary>
    /// True for a null reference or for a DBNull.Value stored in the row.
    /// </summary>
    public bool IsDBNull(int i) => (CurrentRowValues)[i] is null or System.DBNull;
    public object GetValue(int i) => (CurrentRowValues)[i];
    public int GetValues(object[] values)
    {
        System.Array.Copy(CurrentRowValues, values, _columns.Length);
        return _columns.Length;
    }

    public bool GetBoolean(int i) => System.Convert.ToBoolean(CurrentRowValues[i]);

    public byte GetByte(int i) => System.Convert.ToByte(CurrentRowValues[i]);

    public char GetChar(int i) => System.Convert.ToChar(CurrentRowValues[i]);

    public System.Guid GetGuid(int i) => (System.Guid)(CurrentRowValues)[i];

    public short GetInt16(int i) => System.Convert.ToInt16(CurrentRowValues[i]);

    public int GetInt32(int i) => System.Convert.ToInt32(CurrentRowValues[i]);

    public long GetInt64(int i) => System.Convert.ToInt64(CurrentRowValues[i]);
    public float GetFloat(int i) => (float)System.Convert.ToDouble(CurrentRowValues[i]);

    public double GetDouble(int i) => System.Convert.ToDouble(CurrentRowValues[i]);

    public string GetString(int i) => System.Convert.ToString((CurrentRowValues)[i]);

    public decimal GetDecimal(int i) => System.Convert.ToDecimal((CurrentRowValues)[i]);

    public System.DateTime GetDateTime(int i) => System.Convert.ToDateTime((CurrentRowValues)[i]);

    public IDataReader GetData(int i) => throw new System.NotSupportedException();
    public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length) => throw new System.NotSupportedException();
    public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length) => throw new System.NotSupportedException();

    /// <summary>
    /// Releases the row list for collection. The reader holds no other resource, and Close leaves
    /// the rows in place.
    /// </summary>
    public void Dispose()
    {
        _data = null;
        Util.Helper.FullGarbageCollect();
    }

    /// <summary>
    /// With three rows, the first three calls return true as index moves to 1, 2 and 3. The fourth
    /// returns false and leaves index at 3.
    /// </summary>
    public bool Read()
    {
        if (index < _data.Count)
        {
            _ = ++index;
            return true;
        }

        return false;
    }

    public void Close()
    {
    }

    public DataTable GetSchemaTable() => null;
    public bool NextResult() => false;
    public int Depth => throw new System.NotSupportedException();
    public bool IsClosed => false;
    public int RecordsAffected => 0;

}
