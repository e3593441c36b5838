/*
 * Wraps another IDataReader and forwards every member to it unchanged. A subclass overrides only
 * the members it wants to transform or observe and keeps pass-through behaviour for the rest. All
 * members are virtual, and the inner reader is fixed at construction and exposed as
 * OriginalReader.
 */
using System;
using System.Data;

namespace MetaAdapter.Base.Readers;

public abstract class PipelineReader : IDataReader
{
	/// <summary>
	/// The wrapper takes over the inner reader's lifetime: Close and Dispose below act on it
	/// directly.
	/// </summary>
	protected PipelineReader(IDataReader originalReader) => OriginalReader = originalReader;

	public readonly IDataReader OriginalReader;

	/// <summary>
	/// Advancing the wrapper advances the inner reader, so both sit on the same row unless a
	/// subclass overrides Read.
	/// </summary>
	public virtual bool Read() => OriginalReader.Read();

	/// <summary>
	/// Overriding this indexer alone does not change GetValue, GetValues or the typed getters. Each
	/// of those forwards straight to the inner reader rather than going through this indexer.
	/// </summary>
	public virtual object this[int i] => OriginalReader[i];

	public virtual object this[string name] => OriginalReader[name];

	public virtual int FieldCount => OriginalReader.FieldCount;

	public virtual void Close() => OriginalReader.Close();

	public virtual void Dispose() => OriginalReader.Dispose();

	public virtual string GetName(int i) => OriginalReader.GetName(i);

	public virtual string GetDataTypeName(int i) => OriginalReader.GetDataTypeName(i);

	public virtual Type GetFieldType(int i) => OriginalReader.GetFieldType(i);

	public virtual object GetValue(int i) => OriginalReader.GetValue(i);

	public virtual int GetValues(object[] values) => OriginalReader.GetValues(values);

	public virtual int GetOrdinal(string name) => OriginalReader.GetOrdinal(name);

	public virtual bool GetBoolean(int i) => OriginalReader.GetBoolean(i);

	public virtual byte GetByte(int i) => OriginalReader.GetByte(i);

	public virtual long GetBytes(int i, long fieldOffset, byte[]? buffer, int bufferoffset, int length) =>
		OriginalReader.GetBytes(i, fieldOffset, buffer, bufferoffset, length);

	public virtual char GetChar(int i) => OriginalReader.GetChar(i);

	public virtual long GetChars(int i, long fieldoffset, char[]? buffer, int bufferoffset, int length) =>
		OriginalReader.GetChars(i, fieldoffset, buffer, bufferoffset, length);

	public virtual Guid GetGuid(int i) => OriginalReader.GetGuid(i);

	public virtual short GetInt16(int i) => OriginalReader.GetInt16(i);

	public virtual int GetInt32(int i) => OriginalReader.GetInt32(i);

	public virtual long GetInt64(int i) => OriginalReader.GetInt64(i);

	public virtual float GetFloat(int i) => OriginalReader.GetFloat(i);

	public virtual double GetDouble(int i) => OriginalReader.GetDouble(i);

	public virtual string GetString(int i) => OriginalReader.GetString(i);

	public virtual decimal GetDecimal(int i) => OriginalReader.GetDecimal(i);

	public virtual DateTime GetDateTime(int i) => OriginalReader.GetDateTime(i);

	public virtual IDataReader GetData(int i) => OriginalReader.GetData(i);

	public virtual bool IsDBNull(int i) => OriginalReader.IsDBNull(i);

	public virtual DataTable GetSchemaTable() => OriginalReader.GetSchemaTable()!;

	public virtual bool NextResult() => OriginalReader.NextResult();

	public virtual int Depth => OriginalReader.Depth;

	public virtual bool IsClosed => OriginalReader.IsClosed;

	public virtual int RecordsAffected => OriginalReader.RecordsAffected;

	/// <summary>
	/// Starts as null and is only stored here, so code that invokes WarningCallback has to cope
	/// with it not having been set.
	/// </summary>
	Action<string, string> _WarningCallback = null!;

	public virtual Action<string, string> WarningCallback
	{
		get => _WarningCallback;
		set => _WarningCallback = value;
	}
}
