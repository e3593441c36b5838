/*
 * The direct writer that DbfDatabase hands out, which no file held. It creates
 * <folder>/<table>.dbf in the connection's dBase version (a dBase 3 table with memo fields takes
 * the memo variant), lays the header out from the loader columns (DbfHeader.Initialize), writes
 * each row through DbfRecord.Write and the memo companion through DbfMemo, and on Finish writes
 * the header again with the record count and ends the file with the 0x1A marker.
 */
using Meta;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Model;

namespace MetaAdapter.Dbs.Dbf.NativeDbf;

public sealed class DbfDirectTableWriter : IDirectDataWriter
{
    private readonly DbfFile dbf;
    private readonly BinaryWriter writer;
    private bool finished;

    public DbfDirectTableWriter(ConnInfo info, QualifiedName tableName, LoaderColumnInfo[] columns)
    {
        var fileName = Path.Combine(info.Database, tableName.Name) + ".dbf";
        var hasMemo = columns.Any(c => c.DataType.Type is ColumnType.TEXT or ColumnType.BLOB or ColumnType.VARBINARY);
        var version = info.DbfTargetVersion == DbfTargetVersionType.VisualFoxPro ? DbfVersion.VisualFoxPro
            : hasMemo ? DbfVersion.DBase3Memo : DbfVersion.DBase3;

        dbf = new DbfFile(fileName);
        dbf.fileStream = new FileStream(fileName, FileMode.Create, FileAccess.ReadWrite, FileShare.None);
        writer = new BinaryWriter(dbf.fileStream, System.Text.Encoding.ASCII);
        dbf.SetCodePage(info.Charset);
        dbf.GetHeader().Initialize(dbf, columns, version);
        if (hasMemo)
        {
            dbf.Memo = new DbfMemo(dbf, fileName, dbf.GetHeader().FileType, FileMode.Create, FileAccess.ReadWrite, FileShare.None);
        }

        dbf.GetHeader().Write(writer, false);
    }

    public ValueTask WriteRow(object?[] values, long bytesRead)
    {
        var header = dbf.GetHeader();
        if (!dbf.Record.Write(dbf.GetFields(), values!, writer, dbf.Memo, header.RecordLength))
        {
            throw new IOException($"Row {header.RecordCount + 1} could not be written to {dbf.GetFileName()}");
        }

        header.RecordCount++;
        return ValueTask.CompletedTask;
    }

    public ValueTask Finish()
    {
        if (finished)
        {
            return ValueTask.CompletedTask;
        }

        finished = true;
        writer.Write((byte)0x1A);
        writer.Seek(0, SeekOrigin.Begin);
        dbf.GetHeader().Write(writer, false);
        writer.Flush();
        dbf.Memo?.Finish();
        dbf.Dispose();
        return ValueTask.CompletedTask;
    }

    public ValueTask DisposeAsync() => Finish();
}
