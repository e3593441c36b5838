/*
 * Implements most of IDataReader over what a subclass supplies: the FieldNames array, the
 * positional indexer and Read. Name lookups scan FieldNames, and every typed getter reads through
 * the positional indexer and converts with Convert. The reader always exposes a single result set
 * with Depth 0 and RecordsAffected -1.
 */
using System;
using System.Data;
using Type = System.Type;
using Util.Extensions;

namespace MetaAdapter.Base.Readers;

public abstract class BaseReader : IDataReader
{
	public abstract string GetDataTypeName(int i);

	public abstract Type GetFieldType(int i);

	string[] _FieldNames = [];

	public virtual string[] FieldNames
	{
		get => _FieldNames;
		protected set => _FieldNames = value;
	}

	public string GetName(int i) => FieldNames[i];

	public int FieldCount => FieldNames.Length;

	public virtual DataTable GetSchemaTable() => null; // readers without a schema table (CSV, JSON) give none
	string[] _IndexedFields = [];

	public string[] IndexedFields
	{
		get => _IndexedFields;
		protected set => _IndexedFields = value!;
	}

	public abstract object this[int i] { get; }

	/// <summary>
	/// Scans FieldNames in order with EqualsSimple and returns the first match; unlike GetOrdinal,
	/// a missing name throws ArgumentException instead of returning -1.
	/// </summary>
	public object this[string name]
	{
		get
		{
			for (var i = 0; i < FieldCount; i++)
				if (FieldNames[i].EqualsSimple(name))
					return this[i];

			throw new ArgumentException(@"Invalid IDataRecord field name: " + name);
		}
	}

	public object GetValue(int i) => this[i];

	/// <summary>
	/// The caller's array must hold at least FieldCount slots; exactly FieldCount values are
	/// written and that count is returned.
	/// </summary>
	public int GetValues(object[] values)
	{
		for (var i = 0; i < FieldCount; i++) values[i] = this[i];
		return FieldCount;
	}

	public int GetOrdinal(string name)
	{
		for (var i = 0; i < FieldCount; i++)
			if (FieldNames[i].EqualsSimple(name))
				return i;
		return -1;
	}

	public bool IsDBNull(int i)
	{
		// Treats both a null and a DBNull value as a database null.
		var value = this[i];
		return value == null || value is DBNull;
	}

	/// <summary>
	/// Because of Convert, the stored value need not match the getter's type: a stored string "42"
	/// reads back as 42 from GetInt32. GetGuid below is a plain cast and needs a boxed Guid.
	/// </summary>
	public bool GetBoolean(int i) => Convert.ToBoolean(this[i]);

	public byte GetByte(int i) => Convert.ToByte(this[i]);

	public long GetBytes(int i, long fieldOffset, byte[]? buffer, int bufferoffset, int length) =>
		throw new NotImplementedException();

	public char GetChar(int i) => Convert.ToChar(this[i]);

	public long GetChars(int i, long fieldoffset, char[]? buffer, int bufferoffset, int length) =>
		throw new NotImplementedException();

	public Guid GetGuid(int i) => (Guid) this[i];

	public short GetInt16(int i) => Convert.ToInt16(this[i]);

	public int GetInt32(int i) => Convert.ToInt32(this[i]);

	public long GetInt64(int i) => Convert.ToInt64(this[i]);

	public float GetFloat(int i) => Convert.ToSingle(this[i]);

	public double GetDouble(int i) => Convert.ToDouble(this[i]);

	public string GetString(int i) => Convert.ToString(this[i])!;

	public decimal GetDecimal(int i) => Convert.ToDecimal(this[i]);

	public DateTime GetDateTime(int i) => Convert.ToDateTime(this[i]);

	public IDataReader GetData(int i) => throw new NotImplementedException();

	public void Dispose()
	{
		Dispose(true);
		GC.SuppressFinalize(this);
	}

	protected abstract void Dispose(bool disposing);

	public abstract bool Read();

	public int Depth => 0;

	public abstract void Close();

	long _RecordCount;

	public long RecordCount
	{
		get => _RecordCount;
		protected set => _RecordCount = value;
	}

	public int RecordsAffected => -1;

	bool _IsClosed;

	public bool IsClosed
	{
		get => _IsClosed;
		protected set => _IsClosed = value;
	}

	public bool NextResult() => false;
}
