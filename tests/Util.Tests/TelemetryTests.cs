/*
 * Exercises the telemetry pipeline: the order in which one sink handles queued events, the two
 * HTTP sinks posting to a loopback server, and the file sink's JSON-line output. The HTTP tests
 * point the static TelemetrySettings gateways at LoopbackHttp, set context and enable the sinks
 * through TelemetrySvc, and then inspect the recorded requests. The signed request is checked by
 * recomputing its HMAC here. Settings and sinks are static, so the class sits in the "network"
 * collection, which xUnit runs one class at a time.
 */
using System.Security.Cryptography;
using System.Text;
using System.Text.Json;
using Util.Telemetry;
using Xunit;

namespace Util.Tests;

[Collection("network")]
public class TelemetryTests
{
    /// <summary>
    /// The canonical text joins the method, path, timestamp, nonce, license, lowercase hex SHA-256
    /// of the UTF-8 body, and SKU with '|'. HMAC-SHA256 is computed over it with the key and
    /// Base64-encoded, and the field order must match the sender's for equality.
    /// </summary>
    private static string Sign(RecordedRequest r, string key)
    {
        var bodyHash = Convert.ToHexString(SHA256.HashData(Encoding.UTF8.GetBytes(r.Body))).ToLowerInvariant();
        var text = $"POST|{r.Path}|{r.Headers[TelemetrySettings.HEADER_TS]}|{r.Headers[TelemetrySettings.HEADER_NONCE]}|{r.Headers[TelemetrySettings.HEADER_LIC]}|{bodyHash}|{r.Headers[TelemetrySettings.HEADER_SKU]}";
        return Convert.ToBase64String(HMACSHA256.HashData(Encoding.UTF8.GetBytes(key), Encoding.UTF8.GetBytes(text)));
    }

    /// <summary>
    /// The expected count is how many requests are taken from the server before the pause.
    /// </summary>
    private static List<RecordedRequest> SendThroughHttpSinks(LoopbackHttp server, string sku, int expected)
    {
        TelemetrySettings.TEL_API_GATEWAY = server.Prefix + "legacy/";
        TelemetrySettings.TEL_API2_GATEWAY = server.Prefix + "v2/";
        TelemetrySettings.TEL_API2_SIGNINGKEY = "loopback-signing-key";
        TelemetrySvc.SetupContext("LIC-1", sku, false);
        TelemetrySvc.SinksSetupHttpSc(true);
        try
        {
            TelemetrySvc.Send(TelemetryEventType.WizStart, ("step", "source"));
            var got = Enumerable.Range(0, expected).Select(_ => server.Next()).ToList();
            // After the pause, whatever server.Requests holds is appended, so an unexpected extra
            // call makes the Single assertions fail.
            Thread.Sleep(300);
            got.AddRange(server.Requests);
            return got;
        }
        finally
        {
            // Sinks are disabled in finally so later tests don't post to a disposed server.
            TelemetrySvc.SinksSetupHttpSc(false);
        }
    }

    private sealed class RecordingSink : TelemetrySink
    {
        public readonly List<string> Steps = [];

        public RecordingSink() => IsInitialized = true;

        protected override async Task<bool> ProcessEvent(TelemetryEvent item)
        {
            // The lock is taken because ProcessEvent may run off the test thread.
            lock (Steps) Steps.Add("start " + item.EventName);
            // "first" sleeps 300 ms and "second" 10 ms, so if the two ran concurrently, "end
            // second" would precede "end first".
            await Task.Delay(item.EventName == "first" ? 300 : 10);
            lock (Steps) Steps.Add("end " + item.EventName);
            return true;
        }
    }

    [Fact]
    public async Task Sink_HandsQueuedEventsOnOneAfterAnother_InOrder()
    {
        var sink = new RecordingSink();
        sink.Send(new TelemetryEvent("first"));
        sink.Send(new TelemetryEvent("second"));
        // Awaiting disposal before asserting relies on both queued events having been processed by
        // then.
        await sink.DisposeAsync();

        Assert.Equal(["start first", "end first", "start second", "end second"], sink.Steps);
    }

    [Fact]
    public void HttpSinks_PostTheEvent_SignedGatewayGetsAValidSignature()
    {
        using var server = new LoopbackHttp();
        var requests = SendThroughHttpSinks(server, "SKU-9", 2);

        var legacy = Assert.Single(requests, r => r.Path == "/legacy/LIC-1");
        Assert.Equal("wiz-start", JsonDocument.Parse(legacy.Body).RootElement.GetProperty("type").GetString());

        var signed = Assert.Single(requests, r => r.Path == "/v2/LIC-1");
        Assert.Equal("LIC-1", signed.Headers[TelemetrySettings.HEADER_LIC]);
        Assert.Equal("SKU-9", signed.Headers[TelemetrySettings.HEADER_SKU]);
        Assert.Equal(Sign(signed, "loopback-signing-key"), signed.Headers[TelemetrySettings.HEADER_SIG]);
        // A different key must give a different signature, so the match above is not trivially
        // true.
        Assert.NotEqual(Sign(signed, "another-key"), signed.Headers[TelemetrySettings.HEADER_SIG]);
    }

    [Fact]
    public void HttpSinks_WithoutSku_OnlyTheLegacyGatewayIsCalled()
    {
        using var server = new LoopbackHttp();
        // With a null SKU, only one request is expected.
        var requests = SendThroughHttpSinks(server, null, 1);
        Assert.Equal("/legacy/LIC-1", Assert.Single(requests).Path);
    }

    [Fact]
    public void FileSink_WritesTheEventAsAJsonLine()
    {
        var path = Path.Combine(Path.GetTempPath(), "util-tests", Guid.NewGuid().ToString("N"), "telemetry.jsonl");
        TelemetrySvc.SinksAddFile(path);
        TelemetrySvc.Send(TelemetryEventType.WizFinish, ("tables", "3"));
        TelemetrySvc.SinksClear();

        string text = "";
        // The file sink may write after SinksClear, so the test polls up to 100 times at 100 ms,
        // about 10 s, until a full line appears.
        for (var i = 0; i < 100 && !text.Contains('\n'); i++)
        {
            Thread.Sleep(100);
            // FileShare.ReadWrite lets the read proceed while the sink may still hold the file
            // open for writing.
            using var fs = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
            text = new StreamReader(fs).ReadToEnd();
        }
        var json = JsonDocument.Parse(text.Trim()).RootElement;
        Assert.Equal("wiz-finish", json.GetProperty("event").GetString());
        Assert.Equal("3", json.GetProperty("data").GetProperty("tables").GetString());
    }
}
