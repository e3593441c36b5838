/*
 * Exposes the rows of a stored diff file through IDataReader. Each constructor opens the file
 * through DiffFileWriter, keeps its row serializer and caches the row count. Read fetches rows in
 * order by index and decodes each into the serializer, and the getters read the decoded values
 * from it. The diff mode picks which value set the getters return. Only value access by ordinal is
 * supported, and the name and schema lookups throw NotSupportedException.
 */
using System.Data;
using Meta;
using ReplicationEngine.Diff;

public sealed class DiffDataReader : IDataReader
{
    private readonly DiffMode mode;
    private readonly DiffFileWriter manager;
    private readonly RowSerializer tupleDock;
    private bool disposed = false;
    private readonly long RecordCount;
    /// <summary>
    /// Fixed at construction: it reports whether the file had any rows at all, not whether unread
    /// rows remain.
    /// </summary>
    private readonly bool HasMoreRows;
    /// <summary>
    /// Index of the last row read, which is -1 before the first Read.
    /// </summary>
    private int _index = -1;

    public DiffDataReader(string database, QualifiedName tableName, int partition, DiffMode diffMode)
    {
        ArgumentNullException.ThrowIfNull(database);
        this.mode = diffMode;
        manager = DiffFileWriter.OpenRead(database, tableName, partition, this.mode);
        tupleDock = manager.GetRowSerializer();
        RecordCount = manager.GetRowCount();
        HasMoreRows = RecordCount > 0;
    }

    public DiffDataReader(string database, string file, DiffMode diffMode)
    {
        ArgumentNullException.ThrowIfNull(database);
        ArgumentNullException.ThrowIfNull(file);
        this.mode = diffMode;

        manager = DiffFileWriter.OpenRead(database,
                                      file,
                                      diffMode);

        tupleDock = manager.GetRowSerializer();
        RecordCount = manager.GetRowCount();
        HasMoreRows = RecordCount > 0;
    }

    public DiffTableMetadata GetMetadata()
    {
        return manager.GetMetadata();
    }

    public DiffFileHeader GetSchema()
    {
        return manager.GetFileHeader();
    }

    public object this[int i] => GetValue(i);

    public object this[string name]
    {
        get
        {
            var ordinal = GetOrdinal(name);
            if (ordinal != -1)
                return GetValue(ordinal);
            throw new Exception("Column " + name + " was not found");
        }
    }

    /// <summary>
    /// FULL mode reads OtherValues and any other mode reads CurrentValues. The typed getters below
    /// unbox from here, so a type mismatch throws InvalidCastException.
    /// </summary>
    public object GetValue(int i) => this.mode == DiffMode.FULL ? tupleDock.OtherValues[i] : tupleDock.CurrentValues[i];

    public int GetValues(object[] values)
    {
        // Copies FieldCount values, so the values array must hold at least that many slots.
        Array.Copy(this.mode == DiffMode.FULL ? tupleDock.OtherValues : tupleDock.CurrentValues, values, FieldCount);
        return FieldCount;
    }

    public bool GetBoolean(int i) => (bool)(GetValue(i));

    public byte GetByte(int i) => (byte)GetValue(i);

    public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length) => throw new NotSupportedException();

    public char GetChar(int i) => (char)GetValue(i);

    public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length) => throw new NotSupportedException();

    public IDataReader GetData(int i) => throw new NotSupportedException();

    public Guid GetGuid(int i) => (Guid)GetValue(i);

    public short GetInt16(int i) => (short)GetValue(i);

    public int GetInt32(int i) => (int)GetValue(i);

    public long GetInt64(int i) => (long)GetValue(i);

    public float GetFloat(int i) => (float)GetValue(i);

    public double GetDouble(int i) => (double)GetValue(i);

    public string GetString(int i) => (string)GetValue(i);

    public decimal GetDecimal(int i) => (decimal)GetValue(i);

    public DateTime GetDateTime(int i) => (DateTime)GetValue(i);

    /// <summary>
    /// Null marks a missing value here, not DBNull.Value.
    /// </summary>
    public bool IsDBNull(int i) => GetValue(i) == null;

    public string GetName(int i) => throw new NotSupportedException();

    public Type GetFieldType(int i) => throw new NotSupportedException();

    public int GetOrdinal(string name) => throw new NotSupportedException();

    public string GetDataTypeName(int i) => throw new NotSupportedException();

    public RowSerializer GetBuffer() => tupleDock;

    public int FieldCount => GetBuffer().ColumnCount();

    /// <summary>
    /// Repeat calls return early.
    /// </summary>
    public void Dispose()
    {
        if (disposed)
            return;
        manager.Dispose();
        disposed = true;
        GC.SuppressFinalize(this);
    }

    /// <summary>
    /// Passes the outcome to the file's Cleanup before releasing the file through Dispose.
    /// </summary>
    public void CloseSource(bool successful)
    {
        manager.Cleanup(successful);
        Dispose();
    }

    public long GetTotalRows() => RecordCount;

    public bool HasRows() => HasMoreRows;

    public int Depth => 0;

    public int RecordsAffected => 0;

    public bool IsClosed => false;

    /// <summary>
    /// Does nothing; the file is released only by Dispose or CloseSource.
    /// </summary>
    public void Close() { }

    public DataTable GetSchemaTable()
    {
        throw new NotSupportedException();
    }

    public bool NextResult()
    {
        throw new NotSupportedException();
    }

    /// <summary>
    /// An offset beyond the row count leaves the position unchanged. For offset 5, _index becomes 4
    /// and the file seeks to row 5, so the next Read returns row 5. Offset 0 gives an _index of -1
    /// and seeks to row 0.
    /// </summary>
    public void SkipTo(int offset)
    {
        if (GetTotalRows() < offset)
            return;
        _index = Math.Max(-1, offset - 1);
        manager.SeekToRow(_index + 1);
    }

    public long GetByteCount() => manager.GetRowCount() * 4L;

    /// <summary>
    /// Reads the next record from the diff reader.
    /// </summary>
    /// <returns>True if a record was successfully read, false if end of stream is reached.</returns>
    public bool Read()
    {
        // Pre-increments so the first call reads row 0, and an empty byte array marks the end of
        // the rows.
        var bytes = manager.ReadRow(++_index);
        if (bytes.Length > 0)
        {
            tupleDock.ReadDiffRow(bytes, mode, manager.GetFileHeader(), false);
            return true;
        }
        return false;
    }
}
