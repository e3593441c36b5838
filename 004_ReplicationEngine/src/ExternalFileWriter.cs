/*
 * Writes byte payloads as files into a table's external storage directory and names each file by a
 * base-62 encoding of a sequence number. Numbers are reserved in blocks of one million through the
 * supplied callback, which returns the first number of the block. Both write methods share the
 * same counters.
 */
using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using MetaAdapter.Base;
using Util;
using Util.Extensions;

public sealed class ExternalFileWriter
{
    private const ulong SequenceRangeSize = 1000000;

    private readonly Meta.FileStorage.IStorage storage;
    private readonly Func<ulong, Task<ulong>> getSequenceRange;
    private readonly string directory;
    private ulong nextSequence;
    /// <summary>
    /// Starts at the block size so the very first write reserves a block before any file is named.
    /// </summary>
    private ulong usedInRange = SequenceRangeSize;

    public ExternalFileWriter(Meta.ConnInfo connInfo, Meta.QualifiedName tableName, Func<ulong, Task<ulong>> getSequenceRange)
    {
        this.storage = BaseCreator.CreateExternalStorage(connInfo);
        this.directory = Meta.FileStorage.Storage.GetExternalTableDirectory(tableName);
        this.getSequenceRange = getSequenceRange;
    }

    private async Task RefreshFileIndexAsync()
    {
        this.usedInRange = 0;
        this.nextSequence = await this.getSequenceRange(SequenceRangeSize);
    }

    public string WriteObject(object data)
    {
        if (this.usedInRange >= SequenceRangeSize)
        {
            this.RefreshFileIndexAsync().RunAndWait();
        }

        string fileName = NextFileName();

        using (var stream = storage.GetWriteStream(fileName))
        {
            // Data that is not a byte array is written as an empty file.
            stream.Write(data as byte[] ?? ReadOnlySpan<byte>.Empty);
            return fileName;
        }
    }

    public async Task<string> WriteBytesAsync(byte[] data)
    {
        if (this.usedInRange >= SequenceRangeSize)
        {
            await this.RefreshFileIndexAsync().ConfigureAwait(false);
        }

        string fileName = NextFileName();

        await using var stream = storage.GetWriteStream(fileName);
        await stream.WriteAsync(data, 0, data.Length, CancellationToken.None).ConfigureAwait(false);

        return fileName;
    }

    private string NextFileName()
    {
        // Example: with a block starting at 5000000, the first name encodes 5000000; after 1000000
        // names, the next write reserves a new block.
        string fileName = Path.Combine(this.directory, BaseAscii62.Encode(nextSequence));

        nextSequence++;
        usedInRange++;

        return fileName;
    }
}
