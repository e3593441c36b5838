/*
 * The byte compression the licence cache and the legacy project files use: raw
 * deflate of a payload, and one named item read from a zip archive.
 */
using System.IO;
using System.IO.Compression;

public static class Compressor
{
    public static byte[] Deflate(byte[] data)
    {
        using var output = new MemoryStream();
        using (var deflate = new DeflateStream(output, CompressionLevel.Optimal, leaveOpen: true))
            deflate.Write(data, 0, data.Length);
        return output.ToArray();
    }

    public static byte[] Inflate(byte[] data)
    {
        using var input = new MemoryStream(data);
        using var deflate = new DeflateStream(input, CompressionMode.Decompress);
        using var output = new MemoryStream();
        deflate.CopyTo(output);
        return output.ToArray();
    }

    /// <summary>
    /// Returns the bytes of the archive entry with the given name, or null when there is none.
    /// </summary>
    public static byte[] UnzipArchiveItem(byte[] archive, string itemName)
    {
        using var input = new MemoryStream(archive);
        using var zip = new ZipArchive(input, ZipArchiveMode.Read);
        var entry = zip.GetEntry(itemName);
        if (entry == null)
            return null;
        using var stream = entry.Open();
        using var output = new MemoryStream();
        stream.CopyTo(output);
        return output.ToArray();
    }
}
