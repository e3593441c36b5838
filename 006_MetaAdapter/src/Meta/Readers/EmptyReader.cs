/*
 * Implements IDataReader as a reader with no columns and no rows. Read and NextResult always
 * report nothing more to read. Every typed getter returns zero, false, an empty string or the
 * type's default, and value lookups return DBNull. The constructor is private, so the one shared
 * Instance is what callers pass wherever a reader is required but there is nothing to return.
 */
using System.Data;

namespace Meta.Readers
{
    public sealed class EmptyReader : IDataReader
    {
        private EmptyReader()
        {
            
        }

        public static readonly EmptyReader Instance = new EmptyReader();

        public int FieldCount => 0;
        public int Depth => 0;
        /// <summary>
        /// IsClosed stays false and Close and Dispose do nothing, so the shared instance stays
        /// usable even after a caller disposes it.
        /// </summary>
        public bool IsClosed => false;
        public int RecordsAffected => 0;

        public void Close()
        {
            
        }

        public void Dispose()
        {
            
        }

        public bool Read()
        {
            return false;
        }

        public bool NextResult()
        {
            return false;
        }

        /// <summary>
        /// Each call builds a new empty DataTable, so a caller that adds columns to it does not
        /// change what later callers get.
        /// </summary>
        public DataTable GetSchemaTable()
        {
            return new DataTable();
        }

        public bool GetBoolean(int i)
        {
            return false;
        }

        public byte GetByte(int i)
        {
            return 0;
        }

        public long GetBytes(int i, long fieldOffset, byte[]? buffer, int bufferoffset, int length)
        {
            return 0;
        }

        public char GetChar(int i)
        {
            return default;
        }

        public long GetChars(int i, long fieldoffset, char[]? buffer, int bufferoffset, int length)
        {
            return 0;
        }

        /// <summary>
        /// Returns the reader itself, so nested reads also find no rows.
        /// </summary>
        public IDataReader GetData(int i)
        {
            return this;
        }

        public string GetDataTypeName(int i)
        {
            return string.Empty;
        }

        public DateTime GetDateTime(int i)
        {
            return default;
        }

        public decimal GetDecimal(int i)
        {
            return 0;
        }

        public double GetDouble(int i)
        {
            return 0;
        }

        public Type GetFieldType(int i)
        {
            return typeof(object);
        }

        public float GetFloat(int i)
        {
            return 0;
        }

        public Guid GetGuid(int i)
        {
            return default;
        }

        public short GetInt16(int i)
        {
            return 0;
        }

        public int GetInt32(int i)
        {
            return 0;
        }

        public long GetInt64(int i)
        {
            return 0;
        }

        public string GetName(int i)
        {
            return string.Empty;
        }

        /// <summary>
        /// Reports -1 for every name instead of throwing, because the reader has no columns.
        /// </summary>
        public int GetOrdinal(string name)
        {
            return -1;
        }

        public string GetString(int i)
        {
            return string.Empty;
        }

        public object GetValue(int i)
        {
            return DBNull.Value;
        }

        public int GetValues(object[] values)
        {
            return 0;
        }

        public bool IsDBNull(int i)
        {
            return true;
        }

        public object this[int i] => DBNull.Value;

        public object this[string name] => DBNull.Value;
    }
}
