/*
 * Holds the state of one table file: its path, header, field array, a DbfRecord created over this
 * object, an optional memo, the encoding used for strings, and the FileStream that other code
 * assigns. Dispose closes the stream and the memo. The encoding must be set through SetCodePage or
 * SetEncoding before DecodeString or GetBytesInCodePage is called, since both use it directly.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.Dbf.NativeDbf
{
	/// <summary>
	/// Microsoft Visual FoxPro Dbf table file.
	/// This class implements the mechanism to access a Dbf file based on the specifications in Visual FoxPro Fundamentals Guide - Appendix A Table file structure.
	/// </summary>
	public class DbfFile : IDisposable
	{
		private string _fileLocation;
		
		private readonly DbfRecord _record;
		private DbfMemo _memo;
		
		/// <summary>
		/// This field stores the code page under which string fields are expected to be decoded with.
		/// </summary>
		private Encoding _callerFileEncoding;

		/// <summary>
		/// Implicit link between this file and on-disk file stream.
		/// </summary>
		internal FileStream fileStream;
		
		private readonly DbfHeader _header = new DbfHeader();
		
		private DbfField[] _fields = Array.Empty<DbfField>();
		
		/// <summary>
		/// Creates a DbfFile object for the given file name.
		/// </summary>
		/// <param name="fileName"></param>
		public DbfFile(string fileName)
		{
			_fileLocation = fileName;
			// The record is handed this object at construction, so it is tied to this file for its
			// whole life.
			_record = new DbfRecord(this);

			// The path is lowered before the comparison, so both .DBC and .dbc set IsDbc.
			IsDbc = fileName.ToLowerInvariant().EndsWithSimple(".dbc");
		}

		/// <summary>
		/// See <see cref="IDisposable"/> for details.
		/// </summary>
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// See <see cref="IDisposable"/> for details.
		/// </summary>
		/// <param name="disposing"></param>
		protected virtual void Dispose(bool disposing)
		{
			// With no finalizer path doing work, the stream and memo are closed only by an
			// explicit Dispose.
			if (!disposing) return;

			fileStream?.Dispose();
			Memo?.Dispose();
		}

		internal DbfVersion GetVersion() => _header.GetVersion();
		internal string GetFileName() => this._fileLocation;
		internal void SetFileName(string v) => this._fileLocation = v;
        internal DbfHeader GetHeader() => this._header;
        internal DbfField[] GetFields() => this._fields;
        internal void SetFields(DbfField[] v) => this._fields = v;
        
		public DbfRecord Record => this._record;
		public DbfMemo Memo {
			get => _memo;
			set => _memo = value;
		}

		/// <summary>
		/// Read from the header on each access, so it follows whatever the header currently holds.
		/// </summary>
		public long RecordCount => GetHeader().RecordCount;

		internal string GetFileNameWithExtension(string extension)
		{
			return Helper.FileNameWithExtension(GetFileName(), extension);
		}
		internal string GetFileNameWithoutExtension()
		{
			return Path.GetFileNameWithoutExtension(this.GetFileName());
		}

		internal string DecodeString(byte[] data)
		{
			// Only trailing NUL characters are removed: "AB\0\0" becomes "AB", while trailing
			// spaces remain.
			return GetEncoding().GetString(data).TrimEnd('\0');
		}
		internal Encoding GetEncoding()
		{
			return _callerFileEncoding;
		}

		internal void SetEncoding(Encoding v)
		{
			_callerFileEncoding = v;
		}
		internal void SetCodePage(String codePage)
		{
			// Empty, whitespace or "japanese" selects the code page stored in the header; any
			// other text is parsed as a code page number, and non-numeric text makes
			// Convert.ToInt32 throw FormatException.
			SetEncoding(codePage.IsNullOrWhiteSpace() || codePage.EqualsSimple("japanese")
				? Encoding.GetEncoding(GetHeader().GetCodePage()) 
				: Encoding.GetEncoding(Convert.ToInt32(codePage) ) 
				);
		}

		/// <summary>
		///Obtains a string (represented by a byte array) in a new instance of the code page.
		/// </summary>
		/// <param name="toDecode">Byte array with encoding data.</param>
		/// <param name="offset">Offset in the array data.</param>
		/// <param name="count">Count of elements to decode.</param>
		/// <returns>Decoded string.</returns>
		internal string DecodeString(Byte[] toDecode, int offset, int count)
		{
			var data = new byte[count];
			// The range is copied out first so that the decoding and NUL trimming apply only to
			// those bytes; a range past the array's end throws ArgumentException.
			Array.Copy(toDecode, offset, data, 0, count);
			return DecodeString(data);
		}

		public byte[] GetBytesInCodePage(string str)
		{
			return GetEncoding().GetBytes(str);
		}

		internal bool IsMemoEnabled() => GetHeader().HasExtendedHeader();

		public bool IsDbc { get; }
	}
}
