/*
 * Downloads a URL into a file or reads it as a string, and offers small URL and base64url string
 * helpers. DownloadFile streams the body into a ".download" file under FileHelper.AppDirTemp, then
 * moves it to the destination, or deletes it if the token was cancelled. The shorter overloads
 * pass nulls through to the full one. Each call makes its own HttpClient, disposed on return, and
 * reports cancellation with a null result.
 */
using System.Net;
using System.Text;
using Util.Extensions;

namespace Util.Helpers;

public static class WebHelper
{
    public static Task<string> DownloadFile(string url, CancellationToken cancellationToken = default, Action<long, long> progressCallback = null)
    {
        return DownloadFile(url, null, null, cancellationToken, progressCallback);
    }

    public static Task<string> DownloadFile(string url, string fileName, CancellationToken cancellationToken = default, Action<long, long> progressCallback = null)
    {
        return DownloadFile(url, fileName, null, cancellationToken, progressCallback);
    }

    /// <summary>
    /// An empty name becomes Path.GetRandomFileName() and an empty folder becomes
    /// FileHelper.AppDirTemp; the result is decided by the token's state at the end: null if
    /// cancelled, else the destination path.
    /// </summary>
    public static async Task<string> DownloadFile(string url, string fileName, string folderPath, CancellationToken cancellationToken = default, Action<long, long> progressCallback = null)
    {

        if (fileName.IsNullOrEmpty())
        {
            fileName = Path.GetRandomFileName();
        }

        if (folderPath.IsNullOrEmpty())
        {
            folderPath = FileHelper.AppDirTemp;
        }

        Directory.CreateDirectory(folderPath);

        var filePath = Path.Combine(folderPath, fileName);
        var tempFilePath = "";

        using var httpClient = new HttpClient();

        try
        {
            // ResponseHeadersRead returns once headers arrive, so the body is streamed to disk
            // rather than buffered first.
            using var httpResponseMessage = await httpClient.GetAsync(url, HttpCompletionOption.ResponseHeadersRead, cancellationToken);

            if (!httpResponseMessage.IsSuccessStatusCode)
            {
                // Raised before any file exists; the catch below rethrows it since its status is
                // not RequestCanceled.
                throw new WebException(httpResponseMessage.ReasonPhrase);
            }

            Directory.CreateDirectory(FileHelper.AppDirTemp);

            // Only the base name is kept, so "report.pdf" is staged as "report.download" in the
            // temp folder whatever the destination folder is.
            tempFilePath = Path.Combine(FileHelper.AppDirTemp, Path.GetFileNameWithoutExtension(filePath) + ".download");

            await using (var fileStream = File.Create(tempFilePath))
            {
                if (progressCallback == null)
                {
                    // CopyToAsync gets no token, so this endless delay bound to the token is what
                    // lets the wait end on cancellation.
                    using var delayCts = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken);
                    var cancellationTask = Task.Delay(Timeout.Infinite, delayCts.Token);

                    var task = await Task.WhenAny(httpResponseMessage.Content.CopyToAsync(fileStream), cancellationTask);

                    if (task.IsFaulted)
                    {
                        throw task.Exception ?? new Exception("下载文件报错");
                    }

                    if (cancellationTask.IsCompleted)
                    {
                        fileStream.Close();
                    }
                }
                else
                {
                    // -1 means no Content-Length was sent, and is passed to the callback as the
                    // total.
                    var totalBytes = httpResponseMessage.Content.Headers.ContentLength ?? -1;

                    await using var contentStream = await httpResponseMessage.Content.ReadAsStreamAsync(cancellationToken).ConfigureAwait(false);

                    var totalRead = 0L;
                    var buffer = new byte[4096];
                    var isMoreToRead = true;
                    var i = 0;
                    do
                    {
                        var read = await contentStream.ReadAsync(buffer, 0, buffer.Length, cancellationToken).ConfigureAwait(false);
                        if (read == 0)
                        {
                            isMoreToRead = false;
                        }
                        else
                        {
                            await fileStream.WriteAsync(buffer, 0, read).ConfigureAwait(false);

                            totalRead += read;

                            // Reports on the first chunk and every 125th after; with full
                            // 4096-byte reads that is about every 512,000 bytes, and the final
                            // total appears only if the last chunk lands on that schedule.
                            if (i++ % 125 == 0)
                            {
                                progressCallback(totalRead, totalBytes);
                            }
                        }
                    }
                    while (isMoreToRead);
                }
            }

            if (cancellationToken.IsCancellationRequested)
            {
                if (File.Exists(tempFilePath))
                {
                    File.Delete(tempFilePath);
                }
            }
            else
            {
                // File.Move without overwrite fails on an existing target, hence the delete first.
                if (File.Exists(filePath))
                {
                    File.Delete(filePath);
                }

                File.Move(tempFilePath, filePath);
            }
        }
        catch (TaskCanceledException)
        {
            if (File.Exists(tempFilePath))
            {
                File.Delete(tempFilePath);
            }
        }
        catch (WebException ex)
        {
            // Only a cancelled request surfacing as RequestCanceled is swallowed; every other
            // WebException propagates.
            if (!cancellationToken.IsCancellationRequested || (ex.Status != WebExceptionStatus.RequestCanceled))
            {
                throw;
            }
        }

        return cancellationToken.IsCancellationRequested ? null : filePath;
    }

    /// <summary>
    /// The status code is not checked, so an error response's body is returned as text; null comes
    /// back when a TaskCanceledException is swallowed.
    /// </summary>
    public static async Task<string> GetString(string url, CancellationToken cancellationToken = default)
    {
        using var client = new HttpClient();
        string result = null;

        try
        {
            using var response = await client.GetAsync(url, HttpCompletionOption.ResponseContentRead, cancellationToken);
            result = await response.Content.ReadAsStringAsync(cancellationToken);
        }
        catch (TaskCanceledException)
        {
        }
        catch (WebException ex)
        {
            if (!cancellationToken.IsCancellationRequested || (ex.Status != WebExceptionStatus.RequestCanceled))
            {
                throw;
            }
        }

        return result;
    }

    public static string UrlWithoutProtocol(string url)
    {
        var i = url.IndexOfSimple("://");

        if (i != -1)
        {
            return url.Substring(i + 3);
        }

        return url;
    }

    public static string UrlProtocol(string url)
    {
        var i = url.IndexOfSimple("://");

        if (i != -1)
        {
            return url.Substring(0, i + 3);
        }

        return null;
    }

    public static string Base64UrlEncode(string item)
    {
        byte[] bytes = Encoding.UTF8.GetBytes(item);
        var base64 = Convert.ToBase64String(bytes);
        // Splitting at '=' drops the padding: "a" encodes to "YQ==" and is returned as "YQ".
        return base64.Split('=')[0].Replace('+', '-').Replace('/', '_');
    }

    public static string Base64UrlDecode(string item)
    {
        item = item.Replace('-', '+'); // 62nd char of encoding
        item = item.Replace('_', '/'); // 63rd char of encoding
        // A length of 1 mod 4 cannot come from the encoder above; "YQ" has length 2, becomes
        // "YQ==" and decodes to "a".
        switch (item.Length % 4) // Pad with trailing '='s
        {
            case 0: break; // No pad chars in this case
            case 2: item += "=="; break; // Two pad chars
            case 3: item += "="; break; // One pad char
            default: throw new Exception(
                        "Illegal base64url string!");
        }
        var bytes = Convert.FromBase64String(item); // Standard base64 decoder
        return Encoding.UTF8.GetString(bytes);
    }
}
