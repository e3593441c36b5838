/*
 * Turns objects, strings and byte arrays into Brotli-compressed bytes, with objects first
 * serialized to UTF-8 JSON and, in the encrypt variants, the compressed bytes then passed through
 * Encryptor. The decompress side reverses this path: it decrypts, decompresses through a
 * BrotliStream into a MemoryStream, decodes the result as UTF-8 text and optionally deserializes
 * the JSON into a requested type. The object and string overloads only convert their input to
 * bytes and forward to the byte-array compressors. The byte-array, string, object and stream
 * overloads return null or default for null input. Decryption retries once with a built-in default
 * key or password when the first attempt throws.
 */
using System;
using System.Buffers;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Text.Json;
using System.Threading.Tasks;
using ICSharpCode.SharpZipLib.Zip;
using Util.Crypto;
using Util.Extensions;
using Util.Json;

namespace Util.Helpers;

/// <summary>
/// 压缩Helper
/// </summary>
public static class CompressionHelper
{
    /// <summary>
    /// Evaluated anew on every access, and its result is cast with as, so the value is null when
    /// that call returns something other than a byte array. It is the fallback key used by the
    /// byte-key decrypt methods.
    /// </summary>
    private static byte[] DefaultKeyBytes => fm.dje_zQT4PNK5ULTJBH68JNA5B3UTVJFZ89HF7BD6B24QHPJWFDD3V66X8YTSM2EBQ_ejd().dje_tpcB8YwNhGt2MoHK(fm.bdd(), "") as byte[];

    /// <summary>
    /// String counterpart of DefaultKeyBytes, read on every access and null when the call does not
    /// return a string. It is the fallback used by the password-based decrypt method.
    /// </summary>
    private static string DefaultPassword => fm.dje_zQT4PNK5ULTJBH68JNA5B3UTVJFZ89HF7BD6B24QHPJWFDD3V66X8YTSM2EBQ_ejd().dje_tpcB8YwNhGt2MoHK(fm.bdd(), "") as string;

    #region 压缩

    /// <summary>
    /// 压缩到Byte数组
    /// </summary>
    /// <param name="item">待压缩的实体</param>
    /// <param name="level">压缩等级</param>
    public static Task<byte[]?> BrotliCompressAsync(object? item, CompressionLevel level = CompressionLevel.Fastest)
    {
        // Serializes with JsonHelper.OptionsDefault, the same options the generic decompress
        // methods deserialize with. A null item completes at once with null instead of serializing
        // a JSON null.
        return item == null ? ((byte[]?)null).ToTask() : BrotliCompressAsync(JsonSerializer.SerializeToUtf8Bytes(item, JsonHelper.OptionsDefault), level);
    }

    /// <summary>
    /// 压缩到Byte数组
    /// </summary>
    /// <param name="data">待压缩的字符串</param>
    /// <param name="level">压缩等级</param>
    public static Task<byte[]?> BrotliCompressAsync(string? data, CompressionLevel level = CompressionLevel.Fastest)
    {
        // Encodes as UTF-8, matching the UTF-8 decoding used by the decompress methods, so a round
        // trip gives back the same string.
        return data == null ? ((byte[]?)null).ToTask() : BrotliCompressAsync(Encoding.UTF8.GetBytes(data), level);
    }

    /// <summary>
    /// 压缩到Byte数组
    /// </summary>
    /// <param name="data">待压缩的数组</param>
    /// <param name="level">压缩等级</param>
    [return: NotNullIfNotNull("data")]
    public static byte[]? BrotliCompress(byte[]? data, CompressionLevel level = CompressionLevel.Fastest)
    {
        if (data == null)
        {
            return null;
        }
        using var memoryStream = new MemoryStream();
        // The inner block disposes the BrotliStream before ToArray is read. Disposing writes the
        // final Brotli block, so reading the MemoryStream earlier would give truncated output that
        // fails to decompress.
        using (var brotliStream = new BrotliStream(memoryStream, level))
        {
            brotliStream.Write(data);
        }
        return memoryStream.ToArray();
    }

    /// <summary>
    /// 压缩到Byte数组
    /// </summary>
    /// <param name="data">待压缩的数组</param>
    /// <param name="level">压缩等级</param>
    public static async Task<byte[]?> BrotliCompressAsync(byte[]? data, CompressionLevel level = CompressionLevel.Fastest)
    {
        if (data == null)
        {
            return null;
        }
        await using var memoryStream = new MemoryStream();
        // Same ordering as the synchronous version: this block must end before ToArray so that the
        // final block reaches memoryStream.
        await using (var brotliStream = new BrotliStream(memoryStream, level))
        {
            await brotliStream.WriteAsync(data);
        }
        return memoryStream.ToArray();
    }

    /// <summary>
    /// 压缩并加密
    /// </summary>
    /// <param name="item">待压缩的对象</param>
    /// <param name="keyBytes">秘钥</param>
    /// <param name="level">压缩等级</param>
    [return: NotNullIfNotNull("item")]
    public static byte[]? BrotliCompressEncrypt(object? item, byte[]? keyBytes, CompressionLevel level = CompressionLevel.Fastest)
    {
        if (item == null)
        {
            return null;
        }
        // The steps run serialize, compress, encrypt. The decrypt methods undo them as decrypt,
        // decompress, deserialize, so both sides must use the same JSON options and key.
        var bytes = BrotliCompress(JsonSerializer.SerializeToUtf8Bytes(item, JsonHelper.OptionsDefault), level);
        var bytesEncrypt = Encryptor.Encrypt(bytes, keyBytes);
        return bytesEncrypt;
    }

    /// <summary>
    /// 压缩并加密
    /// </summary>
    /// <param name="item">待压缩的对象</param>
    /// <param name="keyBytes">秘钥</param>
    /// <param name="level">压缩等级</param>
    public static async Task<byte[]?> BrotliCompressEncryptAsync(object? item, byte[]? keyBytes, CompressionLevel level = CompressionLevel.Fastest)
    {
        if (item == null)
        {
            return null;
        }
        // The compressed result is not null here because item was already checked, so Encrypt
        // always receives the compressed bytes.
        var bytes = await BrotliCompressAsync(JsonSerializer.SerializeToUtf8Bytes(item, JsonHelper.OptionsDefault), level);
        var bytesEncrypt = Encryptor.Encrypt(bytes, keyBytes);
        return bytesEncrypt;
    }

    #endregion 压缩

    #region 解压缩

    /// <summary>
    /// 解密并解压缩
    /// </summary>
    /// <param name="inData">待解压的数组</param>
    /// <param name="keyBytes">秘钥(解密失败时使用默认秘钥)</param>
    public static T? BrotliDecompressDecrypt<T>(byte[]? inData, byte[]? keyBytes)
    {
        if (inData == null)
        {
            return default;
        }
        byte[] data;
        // Any exception from the first decrypt is caught, and the default key is tried next. If
        // that attempt also throws, its exception reaches the caller and the first one is lost.
        try
        {
            data = Encryptor.Decrypt(inData, keyBytes);
        }
        catch
        {
            data = Encryptor.Decrypt(inData, DefaultKeyBytes);
        }
        // The decrypted bytes are Brotli-decompressed to UTF-8 text, which is then parsed as JSON
        // into T.
        return JsonSerializer.Deserialize<T>(BrotliDecompress(data), JsonHelper.OptionsDefault);
    }

    /// <summary>
    /// 解密并解压缩
    /// </summary>
    /// <param name="inData">待解压的数组</param>
    /// <param name="password">秘钥(为空使用默认秘钥)</param>
    public static async Task<T?> BrotliDecompressDecryptAsync<T>(byte[]? inData, string? password)
    {
        if (inData == null)
        {
            return default;
        }
        byte[] data;
        try
        {
            // A null password is replaced by DefaultPassword, so in that case the catch block
            // repeats the same attempt before any exception escapes.
            data = Encryptor.Decrypt(inData, password ?? DefaultPassword);
        }
        catch
        {
            data = Encryptor.Decrypt(inData, DefaultPassword);
        }
        return JsonSerializer.Deserialize<T>(await BrotliDecompressAsync(data), JsonHelper.OptionsDefault);
    }

    /// <summary>
    /// 解密并解压缩
    /// </summary>
    /// <param name="inData">待解压的数组</param>
    /// <param name="keyBytes">秘钥(为空使用默认秘钥)</param>
    public static async Task<T?> BrotliDecompressDecryptAsync<T>(byte[]? inData, byte[]? keyBytes)
    {
        if (inData == null)
        {
            return default;
        }
        byte[] data;
        try
        {
            // A null key is replaced by DefaultKeyBytes, so for a null key the fallback in the
            // catch block makes the identical call a second time.
            data = Encryptor.Decrypt(inData, keyBytes ?? DefaultKeyBytes);
        }
        catch
        {
            data = Encryptor.Decrypt(inData, DefaultKeyBytes);
        }
        return JsonSerializer.Deserialize<T>(await BrotliDecompressAsync(data), JsonHelper.OptionsDefault);
    }

    /// <summary>
    /// 解密并解压缩
    /// </summary>
    /// <param name="inStream">待解压的流</param>
    /// <param name="keyBytes">秘钥(为空使用默认秘钥)</param>
    public static async Task<T?> BrotliDecompressDecryptAsync<T>(Stream? inStream, byte[]? keyBytes)
    {
        // The whole stream is read into an array first because Encryptor.Decrypt takes a byte
        // array. The byte-array overload then does the decryption, decompression and
        // deserialization.
        var bytes = await Helper.ToFullByteArrayAsync(inStream);
        return await BrotliDecompressDecryptAsync<T>(bytes, keyBytes);
    }

    /// <summary>
    /// 将数组解压缩为字符串
    /// </summary>
    /// <param name="inData">待解压的数组</param>
    [return: NotNullIfNotNull("inData")]
    public static string? BrotliDecompress(byte[]? inData)
    {
        // The MemoryStream wraps inData without copying it. The stream overload disposes it along
        // with its BrotliStream.
        return inData == null ? null : BrotliDecompress(new MemoryStream(inData));
    }

    /// <summary>
    /// 将数组解压缩为字符串
    /// </summary>
    /// <param name="inData">待解压的数组</param>
    public static Task<string?> BrotliDecompressAsync(byte[]? inData)
    {
        return inData == null ? ((string?)null).ToTask() : BrotliDecompressAsync(new MemoryStream(inData));
    }

    /// <summary>
    /// 将数组解压缩为对象
    /// </summary>
    /// <param name="inData">待解压的数组</param>
    public static async Task<T?> BrotliDecompressAsync<T>(byte[]? inData)
    {
        // Decompresses to a JSON string and deserializes it with the shared options. A null array
        // returns default(T) without calling the serializer.
        return inData == null ? default : JsonSerializer.Deserialize<T>(await BrotliDecompressAsync(new MemoryStream(inData)),JsonHelper.OptionsDefault);
    }

    /// <summary>
    /// 将流解压缩为字符串
    /// </summary>
    /// <param name="inStream">待解压的流</param>
    [return: NotNullIfNotNull("inStream")]
    public static string? BrotliDecompress(Stream? inStream)
    {
        if (inStream == null)
        {
            return null;
        }
        // Created without leaveOpen, so disposing brotliStream when the method returns also
        // disposes the caller's inStream. Data is read from the stream's current position to its
        // end.
        using var brotliStream = new BrotliStream(inStream, CompressionMode.Decompress);
        using var memoryStream = new MemoryStream();
        brotliStream.CopyTo(memoryStream);
        brotliStream.Flush();
        // The entire decompressed output is buffered in memory before it is decoded as UTF-8.
        return Encoding.UTF8.GetString(memoryStream.ToArray());
    }

    /// <summary>
    /// 将流解压缩为字符串
    /// </summary>
    /// <param name="inStream">待解压的流</param>
    public static async Task<string?> BrotliDecompressAsync(Stream? inStream)
    {
        if (inStream == null)
        {
            return null;
        }
        // Like the synchronous version, this disposes inStream when the method finishes, so
        // callers cannot reuse the stream afterwards.
        await using var brotliStream = new BrotliStream(inStream, CompressionMode.Decompress);
        await using var memoryStream = new MemoryStream();
        await brotliStream.CopyToAsync(memoryStream);
        await brotliStream.FlushAsync();
        return Encoding.UTF8.GetString(memoryStream.ToArray());
    }

    /// <summary>
    /// 将文件解压缩为字符串
    /// </summary>
    /// <param name="filePath">待解压的文件路径</param>
    public static async Task<string?> BrotliDecompressFileAsync(string filePath)
    {
        // A missing file, or a path for which File.Exists returns false, such as null or empty,
        // yields null rather than an exception. Errors raised while opening or decompressing still
        // throw.
        if (!File.Exists(filePath))
        {
            return null;
        }
        // The file is opened read-only and stays open until the decompressed text has been built.
        await using var zipFile = File.OpenRead(filePath);
        await using var brotliStream = new BrotliStream(zipFile, CompressionMode.Decompress);
        await using var memoryStream = new MemoryStream();
        await brotliStream.CopyToAsync(memoryStream);
        return Encoding.UTF8.GetString(memoryStream.ToArray());
    }

    /// <summary>
    /// 将文件解压缩为字符串
    /// </summary>
    /// <param name="filePath">待解压的文件路径</param>
    public static string? BrotliDecompressFile(string filePath)
    {
        // Works like BrotliDecompressFileAsync but blocks, and it also returns null when the file
        // does not exist.
        if (!File.Exists(filePath))
        {
            return null;
        }
        using var zipFile = File.OpenRead(filePath);
        using var brotliStream = new BrotliStream(zipFile, CompressionMode.Decompress);
        using var memoryStream = new MemoryStream();
        brotliStream.CopyTo(memoryStream);
        return Encoding.UTF8.GetString(memoryStream.ToArray());
    }

    #endregion 解压缩
}
