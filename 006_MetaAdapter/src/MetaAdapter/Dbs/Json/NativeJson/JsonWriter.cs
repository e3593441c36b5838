/*
 * Writes one table's rows as a JSON array, one object a line keyed by column name,
 * into a file of the storage, as JsonDatabase hands it out for direct loads; JsonReader reads the
 * file as one document, a root array giving one record an element. GetFileName is where the file
 * goes, which JsonDatabase also reports as the table's path.
 */
using System.IO;
using System.Text.Json;
using Meta;
using Meta.FileStorage;
using Meta.Interfaces;
using Meta.Loader;
using Util.Helpers;

namespace MetaAdapter.Dbs.Json.NativeJson;

public sealed class JsonWriter : IDirectDataWriter
{
    private readonly Stream _stream;
    private readonly Utf8JsonWriter _writer;
    private readonly LoaderColumnInfo[] _columns;
    private long _rows;
    private bool _finished;

    public JsonWriter(IStorage storage, QualifiedName tableName, LoaderColumnInfo[] columns)
    {
        _columns = columns;
        _stream = storage.GetWriteStream(GetFileName(storage, tableName));
        _writer = new Utf8JsonWriter(_stream);
    }

    public static string GetFileName(IStorage storage, QualifiedName tableName) =>
        Path.Combine(storage.StoragePath, FileHelper.SanitizeFilename($"{tableName}") + ".json");

    public ValueTask WriteRow(object?[] values, long bytesRead)
    {
        _stream.WriteByte((byte)(_rows++ == 0 ? '[' : ','));
        _writer.WriteStartObject();
        for (var i = 0; i < _columns.Length; i++)
        {
            _writer.WritePropertyName(_columns[i].Name);
            JsonSerializer.Serialize(_writer, values[i] is DBNull ? null : values[i]);
        }
        _writer.WriteEndObject();
        _writer.Flush();
        // Each object is a value of its own to the writer, so it starts afresh after the line break.
        _stream.WriteByte((byte)'\n');
        _writer.Reset(_stream);
        return ValueTask.CompletedTask;
    }

    public async ValueTask Finish()
    {
        if (_finished)
            return;
        _finished = true;
        // An empty table is an empty array.
        if (_rows == 0)
            _stream.WriteByte((byte)'[');
        _stream.WriteByte((byte)']');
        await _writer.FlushAsync();
        await _stream.FlushAsync();
    }

    public async ValueTask DisposeAsync()
    {
        await Finish();
        await _writer.DisposeAsync();
        await _stream.DisposeAsync();
    }
}
