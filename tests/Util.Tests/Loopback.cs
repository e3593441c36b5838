// Listeners on 127.0.0.1 that the tests start: an HTTP server that records the requests it gets
// and answers with a given body, and a plain SMTP server that records the message it is sent.
using System.Collections.Concurrent;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Xunit;

namespace Util.Tests;

/// <summary>
/// One request as the listener saw it; Query is the raw query part of the URL, including its
/// leading question mark when present.
/// </summary>
public sealed record RecordedRequest(string Method, string Path, string Query, NameValueCollectionCopy Headers, string Body);

/// <summary>
/// A read-only lookup over the copied header dictionary; an unknown name gives null rather than
/// throwing.
/// </summary>
public sealed class NameValueCollectionCopy(Dictionary<string, string> values)
{
    public string this[string name] => values.TryGetValue(name, out var v) ? v : null;
}

public sealed class LoopbackHttp : IDisposable
{
    private readonly HttpListener _listener = new();
    private readonly Func<RecordedRequest, string> _answer;
    /// <summary>
    /// The background loop adds to it and Next takes from it, so a test can wait for each request
    /// in arrival order.
    /// </summary>
    public BlockingCollection<RecordedRequest> Requests { get; } = new();
    public string Prefix { get; }

    public LoopbackHttp(Func<RecordedRequest, string> answer = null)
    {
        // Without an answer function, every request gets an empty JSON object.
        _answer = answer ?? (_ => "{}");
        Prefix = $"http://127.0.0.1:{Helper.FreeTcpPort()}/";
        _listener.Prefixes.Add(Prefix);
        _listener.Start();
        // The loop runs detached; the constructor returns as soon as the listener is started, so
        // requests can be sent right away.
        _ = Task.Run(Loop);
    }

    private async Task Loop()
    {
        while (_listener.IsListening)
        {
            HttpListenerContext ctx;
            // Close in Dispose makes GetContextAsync throw, which ends the loop.
            try { ctx = await _listener.GetContextAsync(); } catch { return; }
            using var reader = new StreamReader(ctx.Request.InputStream, Encoding.UTF8);
            // Headers are copied into a case-insensitive dictionary, so tests can look a name up
            // in any case after the request is gone.
            var headers = ctx.Request.Headers.AllKeys.ToDictionary(k => k!, k => ctx.Request.Headers[k], StringComparer.OrdinalIgnoreCase);
            var req = new RecordedRequest(ctx.Request.HttpMethod, ctx.Request.Url!.AbsolutePath, ctx.Request.Url.Query,
                new NameValueCollectionCopy(headers), await reader.ReadToEndAsync());
            // Recorded before the answer is sent, so Next may return before the client has its
            // response.
            Requests.Add(req);
            var bytes = Encoding.UTF8.GetBytes(_answer(req));
            ctx.Response.ContentType = "application/json";
            await ctx.Response.OutputStream.WriteAsync(bytes);
            // Closing the response sends it and ends this request before the next one is awaited.
            ctx.Response.Close();
        }
    }

    /// <summary>
    /// Waits up to the given number of seconds for a recorded request and throws TimeoutException
    /// if none comes.
    /// </summary>
    public RecordedRequest Next(int seconds = 10)
        => Requests.TryTake(out var r, TimeSpan.FromSeconds(seconds)) ? r : throw new TimeoutException("no request arrived");

    public void Dispose() => _listener.Close();
}

public sealed class LoopbackSmtp : IDisposable
{
    /// <summary>
    /// Port 0 lets the system pick a free port, which the constructor reads back after Start.
    /// </summary>
    private readonly TcpListener _listener = new(IPAddress.Loopback, 0);
    public int Port { get; }
    /// <summary>
    /// Completes with the lines between DATA and the lone dot, or faults if the session fails.
    /// </summary>
    public TaskCompletionSource<string> Message { get; } = new();
    public List<string> Commands { get; } = [];

    public LoopbackSmtp()
    {
        _listener.Start();
        Port = ((IPEndPoint)_listener.LocalEndpoint).Port;
        // Serves a single connection; once it ends, no other client is accepted.
        _ = Task.Run(Serve);
    }

    private async Task Serve()
    {
        try
        {
            using var client = await _listener.AcceptTcpClientAsync();
            using var stream = client.GetStream();
            using var reader = new StreamReader(stream, Encoding.ASCII);
            // SMTP lines end in CRLF and each reply must reach the client at once, hence the
            // newline setting and AutoFlush.
            using var writer = new StreamWriter(stream, Encoding.ASCII) { NewLine = "\r\n", AutoFlush = true };
            await writer.WriteLineAsync("220 127.0.0.1 ESMTP test");
            string line;
            while ((line = await reader.ReadLineAsync()) != null)
            {
                Commands.Add(line);
                // The verb is the text before the first space, upper-cased so that lowercase
                // commands match too.
                var verb = line.Split(' ')[0].ToUpperInvariant();
                switch (verb)
                {
                    case "EHLO":
                        await writer.WriteLineAsync("250-127.0.0.1");
                        // A multi-line EHLO reply: "250-" marks a continuation line and "250 " the
                        // last one.
                        await writer.WriteLineAsync("250 8BITMIME");
                        break;
                    case "DATA":
                        await writer.WriteLineAsync("354 go ahead");
                        var sb = new StringBuilder();
                        while ((line = await reader.ReadLineAsync()) != null && line != ".") sb.AppendLine(line);
                        Message.TrySetResult(sb.ToString());
                        await writer.WriteLineAsync("250 queued");
                        break;
                    case "QUIT":
                        await writer.WriteLineAsync("221 bye");
                        return;
                    default:
                        await writer.WriteLineAsync("250 ok");
                        break;
                }
            }
        }
        catch (Exception ex)
        {
            // Any failure, including the listener being stopped while waiting for a client, faults
            // Message, so a test waiting on it fails with that exception.
            Message.TrySetException(ex);
        }
    }

    /// <summary>
    /// Stopping the listener ends a pending accept.
    /// </summary>
    public void Dispose() => _listener.Stop();
}

/// <summary>Tests that change process-wide network settings (the default proxy) or use the loopback listeners run one at a time.</summary>
[CollectionDefinition("network", DisableParallelization = true)]
public class NetworkCollection;
