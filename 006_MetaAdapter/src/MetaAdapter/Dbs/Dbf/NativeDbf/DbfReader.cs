/*
 * Exposes a table file as an IDataReader. The constructor reads the header, builds the field list
 * with record offsets, collects indexed field names from an .MDX file, attaches the memo file when
 * it exists, and finally swaps column names for long names or titles from companion files. Read
 * advances dbf.Record through the single BinaryReader over the table stream, and the indexer
 * returns values from the record last loaded. FieldNames and dbf's fields are paired by index, so
 * every rename updates both.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using MetaAdapter.Base.Readers;
using Meta;
using Meta.Extensions;
using Util;
using Util.Extensions;
using Util.Telemetry;
using Util.Telemetry.Events;

namespace MetaAdapter.Dbs.Dbf.NativeDbf;

public sealed class DbfReader : BaseReader, IDataReader
{
    private readonly DbfFile dbf;
    private readonly BinaryReader binaryReader;
    public DbfReader(string fileName, string? charset)
    {
        dbf = new DbfFile(fileName);
        // FileShare.ReadWrite lets the table be opened while another process has it open for
        // writing.
        dbf.fileStream = new FileStream(dbf.GetFileName(), FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
        binaryReader = new BinaryReader(dbf.fileStream, System.Text.Encoding.ASCII);
        // Set before the header and field names are read, since later text, including MDX tag
        // names, is decoded through dbf.
        dbf.SetCodePage(charset);
        dbf.GetHeader().Read(GetReader(), dbf);
        ReadFields();
        // Taken after ReadFields has deduplicated the names. ReadFieldTitles may later overwrite
        // entries in place.
        FieldNames = dbf.GetFields().Select(f => f.ColumnName).ToArray();
        ReadIndexedFields();
            
        // The memo file is opened only when the companion for this file-type byte exists;
        // otherwise no memo is attached.
        if (File.Exists(DbfMemo.GetMemoFileName(fileName, DbfMemo.ParseMemoType(dbf.GetHeader().FileType))))
        {
            dbf.Memo = new DbfMemo(dbf, fileName, dbf.GetHeader().FileType, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
        }

        IsClosed = false;
        ReadFieldTitles();
        // RecordCount is the count stored in the header, not a count of records read.
        RecordCount = GetHeader().RecordCount;
    }

    public DbfField[] Fields => dbf.GetFields();

    /// <summary>
    /// The three bytes after the version byte must equal the three at offset 44, or the file is
    /// ignored. Version 0x02 yields nothing.
    /// </summary>
    private void ReadIndexedFields()
    {
        var mdxFilename = dbf.GetFileNameWithExtension(".MDX");

        if (!File.Exists(mdxFilename))
        {
            return;
        }

        using var fs = new FileStream(mdxFilename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
        using var reader = new BinaryReader(fs, System.Text.Encoding.ASCII);

        var version = reader.ReadByte();
        var version1 = reader.ReadBytes(3);

        fs.Position = 44;

        var version2 = reader.ReadBytes(3);

        if (!version1.SequenceEqual(version2))
        {
            return;
        }

        switch (version)
        {
            case 0x02:
                return;
            case 0x03:
                fs.Position = 551; // 0x227

                var c = 1;

                var indexedFields = new List<string>();

                // Version 0x03 stores 43-byte tag entries from offset 551: a 1-based sequence
                // byte, 7 skipped bytes, an 11-byte name and 24 skipped bytes. The loop stops at
                // the first entry whose sequence byte doesn't match, so entries numbered 1, 2, 3
                // followed by 0 give three names.
                while (reader.ReadByte() == c)
                {
                    reader.ReadBytes(7);

                    var name = dbf.DecodeString(reader.ReadBytes(11)).TrimEnd().TrimEnd('\0');

                    reader.ReadBytes(24);

                    indexedFields.Add(name);

                    c++;
                }

                IndexedFields = indexedFields.ToArray();

                break;
        }
    }

    /// <summary>
    /// The binary reader wraps the stream assigned to dbf.fileStream, so it is disposed before dbf.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
        GetReader().Dispose();
        dbf.Dispose();
    }

    /// <summary>
    /// Builds a complete reader, companion files included, only to return the header's record
    /// count, and disposes it at once.
    /// </summary>
    public static long GetRecordCount(string dbfTablePath, string charset)
    {
        using var dbf = new DbfReader(dbfTablePath, charset);
        return dbf.RecordCount;
    }

    internal BinaryReader GetReader()
    {
        return binaryReader;
    }

    private DbfHeader GetHeader()
    {
        return dbf.GetHeader();
    }

    /// <summary>
    /// Long names are applied first, and Alpha Five titles then override them for Alpha Five
    /// tables.
    /// </summary>
    private void ReadFieldTitles()
    {
        if (dbf.IsMemoEnabled())
        {
            ReadLongFieldNames();
        }

        if (GetHeader().GetVersion() == DbfVersion.AlphaFive)
        {
            ReadAlphaFiveFieldNames();
        }
    }

    /// <summary>
    /// Offsets start at 1, leaving the first byte of each record before the first field. With
    /// internal lengths of 10 and 8, the offsets are 1 and 11.
    /// </summary>
    private void ReadFields()
    {
        var fields = new List<DbfField>(16);
        var column = 1;

        for (var i = 0; i < GetHeader().FieldCount; i++)
        {
            var field = new DbfField();

            switch (dbf.GetVersion())
            {
                case DbfVersion.DBase7Memo or DbfVersion.DBase7NoMemo:
                {
                    field.Populate(GetHeader().GetFields7()[i]);

                    // A field of unknown type is reported through telemetry but is still added.
                    if (field.DataType.Type == ColumnType.Unknown)
                    {
                        TelemetrySvc.Send(new DataTypeUnknownEvent(BaseEngine.CodeFromType(EngineType.DBF),
                            GetHeader().GetFields7()[i].Type.ToString(), StringResolver.GetString(1332227016)));
                    }

                    break;
                }
                default:
                {
                    // A descriptor with this name gets no DbfField, and its length is not added to
                    // the running offset.
                    if (GetHeader().GetFields5()[i].FieldName == StringResolver.GetString(1332226717))
                    {
                        continue;
                    }

                    field.Populate(GetHeader().GetFields5()[i], GetHeader().GetVersion());

                    if (field.DataType.Type == ColumnType.Unknown)
                    {
                        TelemetrySvc.Send(new DataTypeUnknownEvent(BaseEngine.CodeFromType(EngineType.DBF),
                            GetHeader().GetFields5()[i].TypeCode.ToString(), StringResolver.GetString(1332227034)));
                    }

                    break;
                }
            }

            field.SetOffset(column);
            column += field.InternalLength;

            fields.Add(field);
        }

        // All names are made unique in one pass and written back by index, so the fields and the
        // result line up one to one.
        var dedupedColumnNames = Meta.Deduplicator.StringDeduplicator.DeduplicateCollection(fields.Select(f => f.ColumnName));

        for (var i = 0; i < fields.Count; i++)
        {
            fields[i].ColumnName = dedupedColumnNames[i];
        }

        dbf.SetFields(fields.ToArray());
    }

    /// <summary>
    /// Returns a value from the record most recently loaded by Read.
    /// </summary>
    public override object this[int i] => dbf.Record.GetValue(i);

    /// <summary>
    /// ExtendedData names another table next to this one, and trailing NULs are trimmed from the
    /// path. That table is read with a nested reader. A row with the first marker and this table's
    /// name in column 3 (case-insensitive) sets recNo from column 0. Rows with the second marker
    /// and column 1 equal to recNo then rename fields 0, 1, 2… in order. If the table's row holds
    /// 12, each later field row with 12 renames the next field.
    /// </summary>
    private void ReadLongFieldNames()
    {
        if (string.IsNullOrWhiteSpace(GetHeader().ExtendedData))
        {
            return;
        }

        var directoryName = Path.GetDirectoryName(dbf.GetFileName()) + StringResolver.GetString(1332330917) + GetHeader().ExtendedData;
        var dirName = directoryName.TrimEnd('\0');

        if (!File.Exists(dirName))
        {
            return;
        }

        var dbfName = Path.GetFileNameWithoutExtension(dbf.GetFileName());

        using var reader = new DbfReader(dirName, null);
            
        var recNo = 0;
        var i = 0;

        while (reader.Read())
        {
            var c1 = reader.GetString(2);
            var c2 = reader.GetString(3);

            if (c1 == StringResolver.GetString(1332245379))
            {
                if (Util.Helper.StrEqI(c2, dbfName))
                {
                    recNo = reader.GetInt32(0);
                }
            }
            else if (c1 == StringResolver.GetString(1332245399))
            {
                if (reader.GetInt32(1) == recNo)
                {
                    dbf.GetFields()[i].ColumnName = c2;
                    FieldNames[i] = c2;
                    i++;
                }
            }
        }
    }

    /// <summary>
    /// The .INI file holds, from offset 512, a big-endian id that must be 1 to 5 and a big-endian
    /// length of at most 10000. Length minus one bytes are then read as ASCII.
    /// </summary>
    private void ReadAlphaFiveFieldNames()
    {
        var titleFilename = dbf.GetFileNameWithExtension(".INI");

        if (!File.Exists(titleFilename))
        {
            return;
        }

        using var fs = new FileStream(titleFilename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
        using var reader = new BinaryReader(fs, System.Text.Encoding.ASCII);

        reader.BaseStream.Seek(512, SeekOrigin.Begin);

        var offsetId = Util.Helper.ReverseUInt32(reader.ReadUInt32());

        if (offsetId < 1 || offsetId > 5)
        {
            return;
        }

        var fieldNamesLength = (int) Util.Helper.ReverseUInt32(reader.ReadUInt32());

        if (fieldNamesLength > 10000)
        {
            return;
        }

        var fieldNameBytes = reader.ReadBytes(fieldNamesLength - 1);
        var fieldNamesString = System.Text.Encoding.ASCII.GetString(fieldNameBytes);

        // If the text contains this two-character sequence, the titles are left unused and the
        // names stay as they are.
        if (fieldNamesString.ContainsSimple("Ãº"))
        {
            return;
        }

        // Titles are separated by semicolons, with a trailing semicolon dropped. "Name;City;"
        // gives two titles, applied only when the table has exactly two fields.
        var titles = fieldNamesString.TrimEnd(';').Split(';');

        if (titles.Length != dbf.GetFields().Length)
        {
            return;
        }

        for (var i = 0; i < titles.Length; i++)
        {
            dbf.GetFields()[i].ColumnName = titles[i];
            FieldNames[i] = titles[i];
        }
    }

    /// <summary>
    /// Only sets the flag; the file and memo stay open until Dispose.
    /// </summary>
    public override void Close()
    {
        IsClosed = true;
    }

    public override DataTable GetSchemaTable()
    {
        // Defines 30 columns and then fills one row per field using the same resolved names.
        // Columns that are never set stay DBNull.
        var schemaTable = new DataTable();

        schemaTable.Columns.Add(StringResolver.GetString(1332244521), typeof(bool));
        schemaTable.Columns.Add(StringResolver.GetString(1332244608), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332244807), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332244654), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332227051), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332244667), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332250012), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332245419), typeof(int));
        schemaTable.Columns.Add(StringResolver.GetString(1332245431), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332227056), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332226947), typeof(bool));
        schemaTable.Columns.Add(StringResolver.GetString(1332244730), typeof(bool));
        schemaTable.Columns.Add(StringResolver.GetString(1332226963), typeof(bool));
        schemaTable.Columns.Add(StringResolver.GetString(1332227005), typeof(bool));
        schemaTable.Columns.Add(StringResolver.GetString(1332226120), typeof(bool));
        schemaTable.Columns.Add(StringResolver.GetString(1332226143), typeof(bool));
        schemaTable.Columns.Add(StringResolver.GetString(1332244710), typeof(bool));
        schemaTable.Columns.Add(StringResolver.GetString(1332244500), typeof(bool));
        schemaTable.Columns.Add(StringResolver.GetString(1332244539), typeof(bool));
        schemaTable.Columns.Add(StringResolver.GetString(1332244676), typeof(bool));
        schemaTable.Columns.Add(StringResolver.GetString(1332244695), typeof(bool));
        schemaTable.Columns.Add(StringResolver.GetString(1332226152), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332244544), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332244591), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332226063), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332244489), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332226094), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332226253), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332226287), typeof(string));
        schemaTable.Columns.Add(StringResolver.GetString(1332226189), typeof(string));

        var i = 1;
        

        foreach (var field in dbf.GetFields())
        {
            var schemaRow = schemaTable.NewRow();

            schemaRow[StringResolver.GetString(1332244521)] = true;
            schemaRow[StringResolver.GetString(1332244608)] = string.Empty;
            schemaRow[StringResolver.GetString(1332244807)] = field.ColumnName;
            schemaRow[StringResolver.GetString(1332244654)] = string.Empty;
            schemaRow[StringResolver.GetString(1332227051)] = string.Empty;
            schemaRow[StringResolver.GetString(1332244667)] = dbf.GetFileNameWithoutExtension();
            schemaRow[StringResolver.GetString(1332250012)] = field.ColumnName;
            // The ordinal counts from 1 in field order, after names have been deduplicated and
            // titles applied.
            schemaRow[StringResolver.GetString(1332245419)] = i;
            schemaRow[StringResolver.GetString(1332245431)] = field.DataType.Precision;
            schemaRow[StringResolver.GetString(1332227056)] = field.DataType.TypeName;
            schemaRow[StringResolver.GetString(1332226947)] = false;
            schemaRow[StringResolver.GetString(1332244730)] = false;
            schemaRow[StringResolver.GetString(1332226963)] = false;
            schemaRow[StringResolver.GetString(1332227005)] = false;
            schemaRow[StringResolver.GetString(1332226120)] = false;
            schemaRow[StringResolver.GetString(1332226143)] = false;
            schemaRow[StringResolver.GetString(1332244710)] = false;
            // Only this flag varies per field, following the column type; the other flags are
            // constant.
            schemaRow[StringResolver.GetString(1332244500)] = field.DataType.Type.IsLargeObject();
            schemaRow[StringResolver.GetString(1332244539)] = false;
            schemaRow[StringResolver.GetString(1332244676)] = false;
            schemaRow[StringResolver.GetString(1332244695)] = false;
            // Precision is written a second time here, with scale beside it.
            schemaRow[StringResolver.GetString(1332244544)] = field.DataType.Precision;
            schemaRow[StringResolver.GetString(1332244591)] = field.DataType.Scale;

            i++;

            schemaTable.Rows.Add(schemaRow);
        }

        return schemaTable;
    }

    public override bool Read()
    {
        // Reads at the shared reader's current position, so records come back one after another.
        // The result tells whether a record was loaded.
        return dbf.Record.ReadRecord(GetReader());
    }

    public override string GetDataTypeName(int i)
    {
        return dbf.GetFields()[i].DataType.TypeName;
    }

    public override Type GetFieldType(int i)
    {
        // The CLR type comes from DecodedType mapped for the DBF engine, not from DataType.
        return new ColumnDataType(EngineType.DBF) { ColumnType = dbf.GetFields()[i].DecodedType }.SystemType!;
    }
}
