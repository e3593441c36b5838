/*
 * Builds a Paradox table file byte by byte and reads it through the engine. Connect writes the
 * file, named after the table with a .DB extension, and opens a database on the folder. TableFile
 * lays out a header, three field definitions and one data block holding three records. The first
 * test checks field names, types, the record count and values; the second stores the key 0x1234 in
 * the header and expects Read to throw NotSupportedException.
 */
using System.Buffers.Binary;
using System.Text;
using Meta;
using Xunit;

namespace MetaAdapter.Tests;

/// <summary>The Paradox engine on a folder the test makes: a table file laid out as ParadoxReader reads it.</summary>
public sealed class ParadoxJobsTests : IDisposable
{
    private readonly string _folder = Directory.CreateTempSubdirectory("meta_paradox").FullName;

    public void Dispose() => Directory.Delete(_folder, true);

    [Fact]
    public async Task Reads_a_tables_columns_and_rows()
    {
        var db = Connect("PEOPLE", 0);
        db.FetchTables(false);
        var table = Assert.Single(db.Tables);
        Assert.Equal("PEOPLE", table.Name.Name);
        db.FetchSingleTableColumns(table, false);
        Assert.Equal(["id", "name", "price"], table.Columns.Select(c => c.Name));
        Assert.Equal([ColumnType.I4, ColumnType.VARCHAR, ColumnType.DOUBLE], table.Columns.Select(c => c.DataType.ColumnType));
        Assert.Equal(3, await db.GetTableRecordCountAsync(table.Name, null));

        using var reader = db.GetTableReader(table.Name, ["id", "name", "price"], ["id", "name", "price"], null);
        var rows = new List<string>();
        while (reader.Read()) rows.Add(FormattableString.Invariant($"{reader.GetValue(0)}:{reader.GetValue(1)}:{reader.GetValue(2)}"));
        Assert.Equal(["1:Ann:2.5", "2:Zoë:", "-3:Cy:-0.75"], rows);
    }

    [Fact]
    public void Refuses_the_rows_of_an_encrypted_table()
    {
        var db = Connect("SECRET", 0x1234);
        using var reader = db.GetTableReader(new QualifiedName("SECRET", false), ["id"], ["id"], null);
        Assert.Throws<NotSupportedException>(() => reader.Read());
    }

    private Meta.Interfaces.IDatabase Connect(string table, uint key)
    {
        File.WriteAllBytes(Path.Combine(_folder, table + ".DB"), TableFile(key));
        var db = Creator.NewDatabase(new ConnInfo(EngineType.Paradox) { Database = _folder });
        db.Connect();
        return db;
    }

    /// <summary>
    /// Header (88 bytes), extended header (32, code page at 18), field types and lengths, skipped bytes,
    /// field names up to the header size; then one 1 KB block: 6-byte block header and 22-byte records
    /// (Long id, Alpha(10) name, Number price), numbers big-endian with the sign bit flipped.
    /// </summary>
    private static byte[] TableFile(uint key)
    {
        var names = Encoding.Latin1.GetBytes("id\0name\0price\0");
        // The field names are copied last so that they end exactly at headerSize, where the data
        // block starts.
        var headerSize = 88 + 32 + 6 + 4 + 12 + 0x105 + names.Length;
        var file = new byte[headerSize + 1024];
        var span = file.AsSpan();
        // 22 is the record length used for every record below: 4 + 10 + 8 bytes, following the
        // field definitions.
        BinaryPrimitives.WriteUInt16LittleEndian(span, 22);
        BinaryPrimitives.WriteUInt16LittleEndian(span[2..], (ushort)headerSize);
        file[4] = 2;
        file[5] = 1;
        BinaryPrimitives.WriteUInt32LittleEndian(span[6..], 3);
        BinaryPrimitives.WriteUInt16LittleEndian(span[33..], 3);
        // The key passed by the caller is stored at offset 37.
        BinaryPrimitives.WriteUInt32LittleEndian(span[37..], key);
        file[57] = 12;
        // Offset 106 is the code page slot of the extended header; 28591 is Latin-1, the same
        // encoding used for the names and text values.
        BinaryPrimitives.WriteUInt16LittleEndian(span[(88 + 18)..], 28591);
        // Type and length pairs for the three fields; the lengths 4, 10 and 8 add up to the
        // 22-byte record.
        new byte[] { 0x04, 4, 0x01, 10, 0x06, 8 }.CopyTo(span[120..]);
        names.CopyTo(span[(headerSize - names.Length)..]);

        var block = span[headerSize..];
        BinaryPrimitives.WriteInt16LittleEndian(block[4..], 2 * 22);
        (int Id, string Name, double? Price)[] rows = [(1, "Ann", 2.5), (2, "Zoë", null), (-3, "Cy", -0.75)];
        for (var i = 0; i < rows.Length; i++)
        {
            // Records follow the 6-byte block header at offsets 6, 28 and 50.
            var record = block.Slice(6 + i * 22, 22);
            BinaryPrimitives.WriteInt32BigEndian(record, rows[i].Id);
            // Flipping the top bit of the big-endian integer gives the stored form: 1 becomes 80
            // 00 00 01, and -3 (FF FF FF FD) becomes 7F FF FF FD.
            record[0] ^= 0x80;
            Encoding.Latin1.GetBytes(rows[i].Name).CopyTo(record[4..]);
            // A null price leaves its 8 bytes at zero, and the reader returns that as an empty
            // value.
            if (rows[i].Price is not { } price) continue;
            BinaryPrimitives.WriteDoubleBigEndian(record[14..], price);
            // A non-negative double gets its sign bit flipped; a negative one has every byte
            // inverted, as for -0.75.
            if (price >= 0) record[14] ^= 0x80;
            else foreach (ref var b in record[14..]) b = (byte)~b;
        }
        return file;
    }
}
