/*
 * Opens a table file and serves its rows through the ADO.NET data reader interface. The
 * constructor runs in a fixed order: the encoding is set first so field names decode correctly,
 * then the header and field list are read. After that, logical names come from a dictionary table
 * and index keys from the .adi file. A memo reader is created only when a column needs one. Read
 * advances the shared record, and the indexers and typed getters read from that current row.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.Versioning;
using System.Text;
using Util;
using Util.Extensions;
using Meta.Model;

namespace MetaAdapter.Dbs.Advantage.NativeAdt
{
	public class AdtReader : AdtBase, IDataReader
	{
		private readonly string _charSet;
		private readonly BinaryReader _dataReader;
		private string[] _indexedFields = [];

		/// <summary>
		/// Kept so the dictionary table opened later is read with the same charset.
		/// </summary>
		public AdtReader(string fileName, string charset) : base(fileName)
		{
			_charSet = charset;
			RecordStream = new FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
			_dataReader = new BinaryReader(RecordStream, Encoding.ASCII);
			try
			{
				SetEncoding(charset);
				Header.Read(GetRecordReader(), FileEncoding);
				MakeFieldList();
				// Must run after MakeFieldList, because it renames entries in that list, and before
				// ReadIndexedFields, which maps index columns through FieldNames.
				ReadLogicalFieldNames();
				ReadIndexedFields();
			}
			catch
			{
				_dataReader.Dispose();
				throw;
			}

			// Memo stays unset unless a Memo, Binary or NMemo field exists; the record decoder
			// then reads memo values through a null-conditional call and gets null.
			if (FieldList.Any(a => a.Type is AdtColumnType.Memo or AdtColumnType.Binary or AdtColumnType.NMemo)) 
			{ Memo = new AdtMemo(this, fileName); }
		}

		#region // ..Properties..
		internal BinaryReader GetRecordReader() => _dataReader;

		public int Depth => 0;
		
		public bool IsClosed => false;
		
		public int RecordsAffected => 0;

		#endregion // ..Properties..

		#region // ..Methods ..
		public object GetValue(int i) { return this[i]; }

		/// <summary>
		/// Fills values by ordinal, so the array must hold at least FieldCount entries.
		/// </summary>
		public int GetValues(object[] values)
		{
			for (int i = 0; i < FieldCount; i++) { values[i] = this[i]; }

			return FieldCount;
		}

		/// <summary>
		/// Case-insensitive linear search; a missing name returns -1, whereas the string indexer
		/// throws.
		/// </summary>
		public int GetOrdinal(string name)
		{
			for (var i = 0; i < FieldCount; i++)
			{
				if (GetFields()[i].FieldName.Equals(name, StringComparison.OrdinalIgnoreCase)) { return i; }
			}

			return -1;
		}

		/// <summary>
		/// The typed getters pass the boxed value to Convert, so an empty field, which decodes to
		/// null, comes back as false or zero; call IsDBNull first to tell the two apart.
		/// </summary>
		public bool GetBoolean(int i) => Convert.ToBoolean(this[i]);

		public byte GetByte(int i) => Convert.ToByte(this[i]);

		public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset
												 , int length) { throw new NotSupportedException(); }

		public char GetChar(int i) => Convert.ToChar(this[i]);

		public long GetChars(int i, long fieldoffset, char[] buffer
												 , int bufferoffset, int length) { throw new NotSupportedException(); }

		public Guid GetGuid(int i) => (Guid) this[i];

		public short GetInt16(int i) => Convert.ToInt16(this[i]);

		public int GetInt32(int i) => Convert.ToInt32(this[i]);

		public long GetInt64(int i) => Convert.ToInt64(this[i]);

		public float GetFloat(int i) => Convert.ToSingle(this[i]);

		public double GetDouble(int i) => Convert.ToDouble(this[i]);

		string IDataRecord.GetString(int i) => Convert.ToString(this[i]);

		public decimal GetDecimal(int i) => Convert.ToDecimal(this[i]);

		public DateTime GetDateTime(int i) => Convert.ToDateTime(this[i]);

		public IDataReader GetData(int i) { throw new NotSupportedException(); }

		/// <summary>
		/// These two helpers cast the current value directly, so they suit only the dictionary
		/// table's string and integer columns; GetUsage throws on null.
		/// </summary>
		private string GetIndexFieldName(int i) => (string) this[i];

		private int GetUsage(int i) => (int) this[i];

		/// <summary>
		/// Builds one AdtField per header field in header order, so list positions match field
		/// ordinals.
		/// </summary>
		private void MakeFieldList()
		{
			for (int i = 0; i < Header.NumberOfFields; i++)
			{
					var field = new AdtField(Header.Fields[i]);
					FieldList.Add(field);
			}
		}

		/// <summary>
		/// Collects index keys from the .adi file as comma-joined field-name lists. IndexedFields
		/// stays empty when the file is missing or its first byte is not 1.
		/// </summary>
		private void ReadIndexedFields()
		{
			var path = FileNameWithExtension(".adi");
			if (!File.Exists(path)) { return; }

			var idxFields = new List<string>();
			using var fileStream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
			using var binaryReader = new BinaryReader(fileStream, Encoding.ASCII);
			{
				if (binaryReader.ReadByte() != 1) { return; }

				binaryReader.ReadBytes(17);  // trash
				var blockSize = binaryReader.ReadUInt16();

				int blockNumber = 0;
				// Blocks are visited from block 1 on. The walk stops once a block's offset plus
				// 2048 passes the file length, or at a block whose first byte is 2; blocks
				// starting with 0 or 1 are skipped.
				while (true)
				{
					blockNumber++;
					if (blockSize * blockNumber + 2048 > binaryReader.BaseStream.Length) { break; }

					binaryReader.BaseStream.Seek(blockSize * blockNumber, SeekOrigin.Begin);
					var block_header = binaryReader.ReadByte();
					if (block_header is 0 or 1) { continue; }

					if (block_header == 2) { break; }

					// The key text starts 512 bytes into the block, after the type byte and these
					// 511 bytes, and runs up to a zero character.
					binaryReader.ReadBytes(511); //trash
					{
						var builder = new StringBuilder();
						while (binaryReader.ReadChar() is var charX && charX != 0) { builder.Append(charX); }

						if (builder.Length == 0) { continue; }

						if (builder.ToString().Contains("[NULL_FOR_TAG_TEMPLATE]")) { continue; }

						var fieldNames = new List<string>();
						foreach (var s in builder.ToString().Split(';'))
						{
							// Each part drops its first character and reads the rest as a 1-based
							// field number. With fields ID, NAME and CITY, the text "x2;x3"
							// becomes "NAME,CITY"; a number outside the range is logged and left
							// out.
							if (int.TryParse(s[1..], out var fieldIndex) && fieldIndex > 0 && fieldIndex <= FieldNames.Length)
							{
								fieldNames.Add(FieldNames[fieldIndex - 1]);
							}
							else
							{
								Helper.DebugLog($"{nameof(AdtReader)}.{nameof(IndexedFields)}", $"Cannot find field name alias {s[1..]}.");
							}
						}

						idxFields.Add(string.Join(",", fieldNames));
					}
				}

				SetIndexedFields(idxFields.Distinct().ToArray());
			}
		}

		public void Close() { throw new NotSupportedException(); }

		public DataTable GetSchemaTable()
		{
			// based on System.Data.OleDb.OleDbDataReader.GetSchemaTable()
			//
			var table = new DataTable();
			table.Columns.Add("ColumnName", typeof(string));                  //0
			table.Columns.Add("ColumnOrdinal", typeof(int));                  //1
			table.Columns.Add("ColumnSize", typeof(int));                     //2
			table.Columns.Add("NumericPrecision", typeof(int));               //3
			table.Columns.Add("NumericScale", typeof(int));                   //4
			table.Columns.Add("DataType", typeof(Type));                      //5
			table.Columns.Add("ProviderType");                                //6
			table.Columns.Add("IsLong", typeof(bool));                        //7
			table.Columns.Add("AllowDBNull", typeof(bool));                   //8
			table.Columns.Add("IsReadOnly", typeof(bool));                    //9
			table.Columns.Add("IsRowVersion", typeof(bool));                  //10
			table.Columns.Add("IsUnique", typeof(bool));                      //11
			table.Columns.Add("IsKey", typeof(bool));                         //12
			table.Columns.Add("IsAutoIncrement", typeof(bool));               //13
			table.Columns.Add("BaseServerName");                              //14
			table.Columns.Add("BaseCatalogName");                             //15
			table.Columns.Add("BaseTableName");                               //16
			table.Columns.Add("BaseColumnName");                              //17
			table.Columns.Add("AllowDbNull", typeof(int));                    //18
			table.Columns.Add("IsAliased", typeof(int));                      //19
			table.Columns.Add("BaseSchemaName");
			table.Columns.Add("DataTypeName");
			table.Columns.Add("UdtAssemblyQualifiedName");
			table.Columns.Add("NonVersionedProviderType");
			table.Columns.Add("IsColumnSet");

			for (int i = 0; i < FieldCount; i++)
			{
				var col = this.GetFields()[i];
				var row  = table.NewRow();

				row["ColumnName"] = col.FieldName;
				// ColumnOrdinal is 1-based here, while GetOrdinal and the indexers are 0-based.
				row["ColumnOrdinal"] = i + 1;
				// Size and precision both come from the converted precision, so an NChar field
				// reports characters, not bytes.
				row["ColumnSize"] = col.DataType.Precision;
				row["NumericPrecision"] = col.DataType.Precision;
				row["NumericScale"] = col.DataType.Scale;
				var colType = TableColumn.GetSystemType(col.DataType.ColumnType);
				row["DataType"] = colType;
				row["ProviderType"] = DBNull.Value;
				// Only Memo counts as long, and every column is reported as nullable, writable and
				// not a key.
				row["IsLong"] = col.Type == AdtColumnType.Memo;
				row["AllowDBNull"] = true;
				row["IsReadOnly"] = false;
				row["IsRowVersion"] = false;
				row["IsUnique"] = false;
				row["IsKey"] = false;
				row["IsAutoIncrement"] = col.Type == AdtColumnType.Autoinc;
				row["BaseServerName"] = DBNull.Value;
				row["BaseCatalogName"] = DBNull.Value;
				row["BaseTableName"] = Path.GetFileNameWithoutExtension(FileName) ?? string.Empty;
				row["BaseColumnName"] = col.FieldName;
				row["AllowDbNull"] = 1;
				row["IsAliased"] = 1;
				row["BaseSchemaName"] = DBNull.Value;
				row["DataTypeName"] = DBNull.Value;
				row["UdtAssemblyQualifiedName"] = DBNull.Value;
				row["NonVersionedProviderType"] = DBNull.Value;
				row["IsColumnSet"] = DBNull.Value;
				table.Rows.Add(row);
			}

			return table;
		}

		public bool NextResult() { return false; }

		/// <summary>
		/// Moves to the next live record; the indexers read the row this loads, so they are valid
		/// only after a true result.
		/// </summary>
		public bool Read() => Record.ReadNext(GetRecordReader());

		public string GetName(int i) => GetFields()[i].FieldName;

		public string GetDataTypeName(int i) => GetFields()[i].DataType.TypeName;

		public Type GetFieldType(int i) { throw new NotSupportedException(); }

		/// <summary>
		/// Empty fields decode to null, so the test is against null, not DBNull.
		/// </summary>
		public bool IsDBNull(int i) => this[i] == null;

		public int FieldCount => FieldList.Count;

		public string[] IndexedFields => _indexedFields;

		private void SetIndexedFields(string[] fields) { _indexedFields = fields; }

		public string[] FieldNames => GetFields().Select(a => a.FieldName).ToArray();

		/// <summary>
		/// Calls Read i times and ignores its result, so skipping past the end just leaves no
		/// current row.
		/// </summary>
		public void Skip(int i)
		{
			for (var j = 0; j < i; j++) { Read(); }
		}

		// Record Access Methods
		//
		public object this[int index] => Record.GetValue(index);

		public object this[string name]
		{
			get
			{
				for (int i = 0; i < FieldCount; i ++)
				{
					if (GetFields()[i].FieldName.Equals(name, StringComparison.OrdinalIgnoreCase)) { return this[i]; }
				}

				throw new ArgumentException("Unknown Field Name = " + name);
			}
		}
		
		/// <summary>
		/// Returns the number of records in an Advantage Table.
		/// </summary>
		/// <param name="adtTablePath"> Path to the .adt File. </param>
		/// <param name="charset"> The Character Set of the adt file. </param>
		public static long GetRecordCount(string adtTablePath, string charset)
		{
			// Opens a full reader, including dictionary, index and memo files, only to return the
			// header's record count.
			using var reader = new AdtReader(adtTablePath, charset);
			return reader.Header.NumberOfRecords;
		}
		#endregion // ..Methods ..

		/// <summary>
		/// Looks in this table's directory for the table whose file name is stored in the header's
		/// memo-name slot. If the name is blank or the file is missing, the header names stay in
		/// place.
		/// </summary>
		private void ReadLogicalFieldNames()
		{
			if (string.IsNullOrWhiteSpace(Header.MemoFileName)) { return; }

			var tableFieldPath = Path.GetDirectoryName(FileName) + Path.DirectorySeparatorChar + Header.MemoFileName;
			if (!File.Exists(tableFieldPath)) { return; }

			using var reader = new AdtReader(tableFieldPath, _charSet);
			var dataTableId = 0;
			var fieldIndex = 0;
			while (reader.Read())
			{
				if (dataTableId == 0 && reader.GetIndexFieldName(2) != "A") { continue; }

				// A row with "A" in its third column, and a fourth column that equals this file's
				// name ignoring case once ".ADT" is appended, supplies the table id from its first
				// column; for example, "CUST" matches cust.adt.
				if (reader.GetIndexFieldName(2) == "A" && (reader.GetIndexFieldName(3) + ".ADT").Equals(Path.GetFileName(FileName), StringComparison.OrdinalIgnoreCase)) { dataTableId = reader.GetUsage(0); }
				else if (reader.GetIndexFieldName(2) == "L" && (reader.GetUsage(1) == dataTableId))
				{
					// An "L" row whose second column equals the id renames the field at the
					// running position, so names are assigned in row order starting from the first
					// field.
					FieldList[fieldIndex].FieldName = reader.GetIndexFieldName(3);
					fieldIndex++;
				}
			}
		}

		/// <summary>
		/// Disposes the record stream's reader before the base class cleans up.
		/// </summary>
		public void Dispose()
		{
			GetRecordReader()?.Dispose();
			base.Dispose();
		}
	}
}
