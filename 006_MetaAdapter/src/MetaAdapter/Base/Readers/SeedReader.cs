/*
 * Produces fake rows for a table schema. Read reports a row for the first maxCount calls, and each
 * field access builds a fresh random value from the column's ColumnType, so the same column read
 * twice in one row gives two different values. Column names, types and count come from the
 * TableColumn array, and no value is ever a database null. Close and Dispose do nothing, so the
 * reader needs no cleanup.
 */
using Meta;
using Meta.Model;
using System;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using Util;

namespace MetaAdapter.Base.Readers;

public class SeedReader : IDataReader
{
	string[] FieldNames = null!;
	readonly long MaxCount;

	readonly TableColumn[] Schema;

	/// <summary>
	/// Field names are taken from the schema's column names in schema order, so ordinals line up
	/// with schema positions.
	/// </summary>
	internal SeedReader(TableColumn[] schema, long maxCount)
	{
		Schema = schema;
		SetFieldNames(schema.Select(tc => tc.Name).ToArray());
		MaxCount = maxCount;
	}

	internal string[] GetFieldNames() => FieldNames;

	/// <summary>
	/// Replacing the names changes GetOrdinal and name lookups only; GetName still reads names from
	/// the schema.
	/// </summary>
	internal void SetFieldNames(string[] fields) => FieldNames = fields;

	long GetMaxCount() => MaxCount;

	TableColumn[] GetSchema() => Schema;

	long currentCount;

	long GetCurrentCount() => currentCount;

	void SetCurrentCount(long count) => currentCount = count;

	void IDisposable.Dispose()
	{
	}

	string IDataRecord.GetName(int i) => GetSchema()[i].Name;

	string IDataRecord.GetDataTypeName(int i) => GetSchema()[i].DataType.TypeName;

	Type IDataRecord.GetFieldType(int i) => GetSchema()[i].DataType.SystemType;

	/// <summary>
	/// Generates a new value on every call and keeps no row state, so GetValue, GetValues and both
	/// indexers are independent draws.
	/// </summary>
	public object GetValue(int i) => GetRandomValue(GetSchema()[i].DataType);

	int IDataRecord.GetValues(object[] values)
	{
		for (var i = 0; i < FieldCount; i++)
			values[i] = GetValue(i);
		return values.Length;
	}

	/// <summary>
	/// Array.IndexOf uses string equality, so the match is exact and case-sensitive; an unknown
	/// name gives -1.
	/// </summary>
	public int GetOrdinal(string name) => Array.IndexOf(GetFieldNames(), name);

	bool IDataRecord.GetBoolean(int i) => Convert.ToBoolean(GetValue(i));

	byte IDataRecord.GetByte(int i) => Convert.ToByte(GetValue(i));

	char IDataRecord.GetChar(int i) => Convert.ToChar(GetValue(i));

	Guid IDataRecord.GetGuid(int i) => Util.Helper.ToGuid(GetValue(i));

	short IDataRecord.GetInt16(int i) => Convert.ToInt16(GetValue(i));

	int IDataRecord.GetInt32(int i) => Convert.ToInt32(GetValue(i));

	long IDataRecord.GetInt64(int i) => Convert.ToInt64(GetValue(i));

	float IDataRecord.GetFloat(int i) => (float) Convert.ToDouble(GetValue(i));

	double IDataRecord.GetDouble(int i) => Convert.ToDouble(GetValue(i));

	string IDataRecord.GetString(int i) => Convert.ToString(GetValue(i))!;

	decimal IDataRecord.GetDecimal(int i) => Convert.ToDecimal(GetValue(i));

	DateTime IDataRecord.GetDateTime(int i) => Convert.ToDateTime(GetValue(i));

	bool IDataRecord.IsDBNull(int i) => false;

	public int FieldCount => GetSchema().Length;

	object IDataRecord.this[int i] => GetRandomValue(GetSchema()[i].DataType);

	object IDataRecord.this[string name] => GetRandomValue(GetSchema()[GetOrdinal(name)].DataType);

	void IDataReader.Close()
	{
	}

	DataTable IDataReader.GetSchemaTable() => null!;

	bool IDataReader.NextResult() => false;

	bool IDataReader.Read()
	{
		// The counter rises before the check. With maxCount 3, the first three calls return true
		// and the fourth returns false, and later calls keep returning false.
		SetCurrentCount(GetCurrentCount() + 1);

		return GetCurrentCount() <= GetMaxCount();
	}

	int IDataReader.Depth => throw new NotImplementedException();

	bool IDataReader.IsClosed => false;

	int IDataReader.RecordsAffected => 0;

	object GetRandomValue(ColumnDataType type)
	{
		switch (type.ColumnType)
		{
			case ColumnType.UI1:
				return (Util.Helper.RandomGenerator.Next(5));
			case ColumnType.I1:
				return (Util.Helper.RandomGenerator.Next(5) - 2 ^ 7);
			case ColumnType.I2:
				return (Util.Helper.RandomGenerator.Next(13) - 2 ^ 15);
			case ColumnType.UI2:
				return (Util.Helper.RandomGenerator.Next(13));
			case ColumnType.I3:
				return (Util.Helper.RandomGenerator.Next(21) - 2 ^ 23);
			case ColumnType.UI3:
				return (Util.Helper.RandomGenerator.Next(21));
			case ColumnType.I4:
				return (Util.Helper.RandomGenerator.Next(29) - 2 ^ 16);
			case ColumnType.UI4:
				return (Util.Helper.RandomGenerator.Next(29));
			case ColumnType.I8:
				return (long) (Util.Helper.RandomGenerator.NextDouble() * 61) - 2L ^ 63L;
			case ColumnType.UI8:
				return (long) (Util.Helper.RandomGenerator.NextDouble() * 61);
			case ColumnType.FLOAT:
			case ColumnType.FLOAT_binprecision:
				return (float) Util.Helper.RandomGenerator.NextDouble();
			case ColumnType.DOUBLE:
				return Util.Helper.RandomGenerator.NextDouble();
			case ColumnType.DECIMAL:
				return Util.Helper.RandomGenerator.NextDouble() * (10 ^ type.Precision);
			// DATE gives midnight of the current local day, and the date-time types give the
			// current local time.
			case ColumnType.DATE:
				return DateTime.Now.Date;
			case ColumnType.DATETIME:
			case ColumnType.DATETIME2_mssql:
			case ColumnType.SMALLDATETIME_mssql:
			case ColumnType.TIMESTAMP_WITH_TZ:
				return DateTime.Now;
			case ColumnType.TIME:
			case ColumnType.TIMESPAN:
				return new TimeSpan(Util.Helper.RandomGenerator.Next(23), Util.Helper.RandomGenerator.Next(59),
					Util.Helper.RandomGenerator.Next(59));
			case ColumnType.TIMESTAMP:
				return DateTime.Now;
			case ColumnType.YEAR:
				return Util.Helper.RandomGenerator.Next(200) + 1900;
			case ColumnType.CHAR:
			case ColumnType.VARCHAR:
			case ColumnType.NCHAR:
			case ColumnType.NVARCHAR:
				// Character types get a random string whose length argument is the column's
				// Precision. Fixed lengths follow: 255 for TINYTEXT and 10000 for the large text
				// types.
				return Util.Helper.RandomString(type.Precision, true);
			case ColumnType.BIT:
				// BIT yields an int 1 or 0, while BOOLEAN below yields a bool.
				return (Util.Helper.RandomGenerator.NextDouble() >= 0.5) ? 1 : 0;
			case ColumnType.BOOLEAN:
				return (Util.Helper.RandomGenerator.NextDouble() >= 0.5);
			case ColumnType.BINARY:
			case ColumnType.VARBINARY:
			case ColumnType.RAW_ora:
				// Binary types follow the same pattern: Precision for sized columns, 255 for
				// TINYBLOB and 10000 for the large ones.
				return Util.Helper.RandomBytes(type.Precision);
			case ColumnType.TINYTEXT_mysql:
				return Util.Helper.RandomString(255, true);
			case ColumnType.VARCHARMAX_mssql:
			case ColumnType.NVARCHARMAX_mssql:
			case ColumnType.TEXT:
			case ColumnType.MEDIUMTEXT_mysql:
			case ColumnType.LONGTEXT_mysql:
			case ColumnType.NTEXT:
			case ColumnType.LONG_ora:
				return Util.Helper.RandomString(10000, true);
			case ColumnType.TINYBLOB_mysql:
				return Util.Helper.RandomBytes(255);
			case ColumnType.VARBINARYMAX_mssql:
			case ColumnType.IMAGE_mssql:
			case ColumnType.BLOB:
			case ColumnType.MEDIUMBLOB_mysql:
			case ColumnType.LONGBLOB_mysql:
			case ColumnType.LONG_RAW_ora:
				return Util.Helper.RandomBytes(10000);
			case ColumnType.GUID:
				return Guid.NewGuid();
			case ColumnType.MONEY_FRAC4:
			case ColumnType.MONEY_FRAC2:
			case ColumnType.SMALLMONEY_mssql:
				// The cast to int and the division by 100 are both integer operations, so the
				// result is a whole-number int. For example, a product of 12345.6 truncates to
				// 12345 and then divides to 123.
				return (int) (Util.Helper.RandomGenerator.NextDouble() * 100000.0) / 100;
			case ColumnType.XML:
				// XML columns always get the same fixed document.
				return "<NONE></NONE>";
			default: 
				// Any ColumnType not listed above throws SwitchExpressionException when a field of
				// that column is read.
				throw new SwitchExpressionException(type.ColumnType);
		}
	}

	long IDataRecord.GetBytes(int i, long fieldOffset, byte[]? buffer, int bufferoffset, int length) => throw new NotImplementedException();

	long IDataRecord.GetChars(int i, long fieldoffset, char[]? buffer, int bufferoffset, int length) => throw new NotImplementedException();

	IDataReader IDataRecord.GetData(int i) => throw new NotImplementedException();
}
