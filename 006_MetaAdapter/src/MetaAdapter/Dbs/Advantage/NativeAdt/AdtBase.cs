/*
 * Base for reading an Advantage .adt table file. It holds the header, the field list, the record
 * stream and an optional memo object, and turns byte ranges into strings. Subclasses set the file
 * encoding with SetEncoding and open RecordStream. Dispose closes the record stream and the memo.
 * DecodeBytes uses the table's code page, while DecodeSegmentWithRecordEncoding always decodes
 * UTF-16.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Util;

namespace MetaAdapter.Dbs.Advantage.NativeAdt
{
    public class AdtBase : IDisposable
    {
        private string fileName;
        protected FileStream RecordStream;
        private readonly AdtHeader header = new AdtHeader();
        private readonly AdtRecord record;
        private AdtMemo memo;
        protected internal readonly List<AdtField> FieldList = new List<AdtField>();
        /// <summary>
        /// UnicodeEncoding is UTF-16 little-endian. It is used only by
        /// DecodeSegmentWithRecordEncoding.
        /// </summary>
        private readonly System.Text.Encoding encoding = new UnicodeEncoding();
        private Encoding fileEncoding;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="fileName">Table file, with ".adt" extension.</param>
        public AdtBase(string fileName)
        {
            FileName = fileName;
            // The record object is built after FileName is set and gets a reference back to this
            // reader.
            record = new AdtRecord(this);
        }

        protected string FileName
        {
            get { return fileName; }
            set { fileName = value; }
        }

        public AdtHeader Header
        {
            get { return header; }
        }

        internal AdtField[] GetFields()
        {
            // Returns a new array, so callers cannot add or remove entries in FieldList.
            return FieldList.ToArray();
        }

        protected AdtRecord Record
        {
            get { return record; }
        }

        protected internal AdtMemo Memo
        {
            get { return memo; }
            set { memo = value; }
        }

        public long RecordCount
        {
            // The count comes straight from the header's NumberOfRecords, without scanning any
            // records.
            get { return Header.NumberOfRecords; }
        }

        /// <summary>
        /// Returns table file (.adt) with a different extension.
        /// </summary>
        /// <param name="ext">Target extension. Should include delimiting ".", too.</param>
        protected string FileNameWithExtension(string ext) => Util.Helper.FileNameWithExtension(this.FileName, ext);

        internal string GetFileBaseName() => Path.GetFileNameWithoutExtension(FileName);

        /// <summary>
        /// Close open file streams.
        /// </summary>
        public void Dispose()
        {
            // The null-conditional calls do nothing for streams that were never opened.
            RecordStream?.Close();
            RecordStream?.Dispose();
            Memo?.Dispose();
        }

        internal string DecodeBytesSegment(byte[] data, int offset, int size)
        {
            byte[] realData = new byte[size];
            System.Array.Copy(data, offset, realData, 0, size);
            return DecodeBytes(realData);
        }

        internal string DecodeSegmentWithRecordEncoding(byte[] data, int offset, int size)
        {
            byte[] realData = new byte[size];
            System.Array.Copy(data, offset, realData, 0, size);
            // Trailing NUL characters are removed, so fixed-width padded fields come back without
            // their padding.
            return UnicodeEncoding.GetString(realData).TrimEnd('\0');
        }

        internal string DecodeBytes(byte[] data)
        {
            return FileEncoding.GetString(data).TrimEnd('\0');
        }

        protected Encoding FileEncoding
        {
            get { return fileEncoding; }
            set { fileEncoding = value; }
        }

        private Encoding UnicodeEncoding => encoding;

        protected void SetEncoding(string charset)
        {
            // A null or empty charset, or "advantage", selects code page 437. Any other value must
            // be a numeric code page, so "1252" selects 1252 and non-numeric text makes
            // Convert.ToInt32 throw a FormatException. On .NET, code pages such as 437 need the
            // code-pages encoding provider registered.
            FileEncoding = string.IsNullOrEmpty(charset) || charset == "advantage"
                               ? Encoding.GetEncoding(437)
                               : Encoding.GetEncoding(Convert.ToInt32(charset));
        }
    }
}
