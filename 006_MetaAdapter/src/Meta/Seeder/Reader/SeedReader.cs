/*
 * Exposes a SeederTable's generated rows as an IDataReader, so a bulk loader can pull them row by
 * row. Column names, types and ordinals come from the table's columns in their stored order. The
 * current row's values come from a SeedRecord that Read advances, so ordinals line up between the
 * two. Values are served by position or by case-insensitive name, and the typed getters convert
 * the boxed value.
 */
using System.Collections.Generic;
using System.Data;
using System;
using System.Linq;

namespace Meta.Seeder.Reader;

public class SeedReader : IDataReader
{
    #region fields

	private readonly ColumnDataType[] dataTypes;
	private readonly string[] names;
	/// <summary>
	/// Maps each column name to its ordinal, ignoring case; two columns whose names differ only in
	/// case make the constructor throw from ToDictionary.
	/// </summary>
	private readonly Dictionary<string, int> nameOrd;
	private readonly int depth;
	private bool isClosed = false;
	private readonly int recordsAffected;

	private SeedRecord record;

    #endregion
    #region ctor

    public SeedReader(SeederTable table, EngineType engine)
    {
	    record	  = new SeedRecord(table, engine);
	    dataTypes = table.Columns.Select(x => x.DataType).ToArray();
	    names	  = table.Columns.Select(x => x.Name).ToArray();
	    nameOrd   = table.Columns.Select((col, index) => (col.Name, index))
		    .ToDictionary(x => x.Name, x => x.index, StringComparer.OrdinalIgnoreCase);
    }

    #endregion
    #region IDataReader

    public SeedRecord Record
    {
	    get => record;
	    set => record = value;
    }

    public object this[int index]
    {
	    get { return Record.GetValue(index); }
    }

    public object this[string name]
    {
	    get 
	    {
		    // An unknown name throws here, whereas GetOrdinal returns -1 for the same input.
		    if (!nameOrd.TryGetValue(name, out int index))
		    {
			    throw new ArgumentException("Нет поля " + name);
		    }

		    return this[index];
	    }
    }

    public void Close()
    {
	    IsClosed = true;
    }

    public DataTable GetSchemaTable()
    {
        throw new NotImplementedException();
    }

    public bool NextResult()
    {
	    return false;
    }

    /// <summary>
    /// Returns false once Count rows have been served, or once a column that has values runs out of
    /// them.
    /// </summary>
    public bool Read()
    {
	    return Record.AdvanceRow();
    }

    public int Depth { get { return this.depth; } }

    public bool IsClosed
    {
	    get => isClosed;
	    private set => isClosed = value;
    }

    public int RecordsAffected { get { return this.recordsAffected; } }

    #endregion
    #region IDataRecord

    public int FieldCount { get { return this.names.Length; } }

    public string GetName(int i)
    {
	    return this.names[i];
    }

    public string GetDataTypeName(int i)
    {
	    return this.dataTypes[i].TypeName;
    }

    public Type GetFieldType(int i)
    {
	    return this.dataTypes[i].SystemType;
    }

    public int GetOrdinal(string name)
    {
	    if (!nameOrd.TryGetValue(name, out int index))
	    {
		    return -1;
	    }

	    return index;
    }

    public object GetValue(int i)
    {
	    return this[i];
    }

    /// <summary>
    /// The caller's array needs at least FieldCount slots; every column is copied and FieldCount is
    /// returned.
    /// </summary>
    public int GetValues(object[] values)
    {
	    for (int i = 0; i < FieldCount; i++)
	    {
		    values[i] = this[i];
	    }

	    return FieldCount;
    }

    /// <summary>
    /// The typed getters go through Convert, so a DBNull value from an empty column throws
    /// InvalidCastException; check IsDBNull first.
    /// </summary>
    public bool GetBoolean(int i)
    {
	    return Convert.ToBoolean(this[i]);
    }

    public byte GetByte(int i)
    {
	    return Convert.ToByte(this[i]);
    }

    public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
    {
	    throw new NotImplementedException();
    }

    public char GetChar(int i)
    {
	    return Convert.ToChar(this[i]);
    }

    public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
    {
	    throw new NotImplementedException();
    }

    public Guid GetGuid(int i)
    {
	    // Casts directly, so the boxed value must already be a Guid; DBNull or a string throws
	    // InvalidCastException.
	    return (Guid)this[i];
    }

    public short GetInt16(int i)
    {
	    return Convert.ToInt16(this[i]);
    }

    public int GetInt32(int i)
    {
	    return Convert.ToInt32(this[i]);
    }

    public long GetInt64(int i)
    {
	    return Convert.ToInt64(this[i]);
    }

    public float GetFloat(int i)
    {
	    return Convert.ToSingle(this[i]);
    }

    public double GetDouble(int i)
    {
	    return Convert.ToDouble(this[i]);
    }

    /// <summary>
    /// Being an explicit implementation, this is reachable only through the IDataRecord interface.
    /// </summary>
    string IDataRecord.GetString(int i)
    {
	    return Convert.ToString(this[i])!;
    }

    public decimal GetDecimal(int i)
    {
	    return Convert.ToDecimal(this[i]);
    }

    public DateTime GetDateTime(int i)
    {
	    return Convert.ToDateTime(this[i]);
    }

    public IDataReader GetData(int i)
    {
	    throw new NotImplementedException();
    }

    public bool IsDBNull(int i)
    {
	    // Both null and DBNull count as missing, since empty columns yield DBNull.Value.
	    return this[i] is null or DBNull;
    }

    public void Dispose()
    {
    }

    #endregion
}
