/*
 * Sends telemetry events over HTTP through two sinks derived from TelemetrySink, each overriding
 * ProcessEvent to turn one event into a JSON POST. The legacy sink posts the body unsigned. The
 * second sink signs each request with HMAC-SHA256 over method, path, time, nonce, license code,
 * body hash and SKU, then reports the outcome back through the event. Every instance of a sink
 * type equals every other and shares one hash code, so a hash set of sinks holds at most one of
 * each kind.
 */
using System.Net.Http;
using System.Security.Cryptography;
using System.Text;
using System.Text.Json;

using Flurl.Http.Content;

using Util.Extensions;
using Util.Json;

namespace Util.Telemetry;

internal sealed partial class LegacyTelemetrySink : TelemetrySink
{
    static LegacyTelemetrySink()
    {
        // The hash is computed once from the gateway setting, so every instance returns the same
        // value, as Equals below requires.
        _staticHashCode = HashCode.Combine(
            TelemetrySettings.TEL_API_GATEWAY);
    }

    internal LegacyTelemetrySink()
    {
        _httpClient = new()
        {
            BaseAddress = new(TelemetrySettings.TEL_API_GATEWAY, UriKind.Absolute),
        };

        IsInitialized = true;
    }


    protected override async Task<bool> ProcessEvent(TelemetryEvent item)
    {
        // Events without a license code are dropped, since the code becomes the request path.
        if (item.Context.LicenseCode.IsNullOrWhiteSpace())
            return false;

        // Data is embedded as a JSON string, or as null when it has no entries.
        string? data = item.Data.Count > 0 ? item.Data.ToJson(IToReport.JsonOptions) : null;
        string contentJson = JsonSerializer.Serialize(new
        {
            type = item.EventName,
            timestamp = item.Timestamp,
            context = item.Context.ToJson(IToReport.JsonOptions),
            data
        },
        IToReport.JsonOptions);

        using CapturedJsonContent content = new(contentJson);
        using HttpRequestMessage request = new(HttpMethod.Post, item.Context.LicenseCode)
        {
            Content = content
        };

        // The license code is resolved as a relative URI against the base address, and the
        // response is not examined.
        await _httpClient.SendAsync(request);
        return true;
    }


    internal static int GetStaticHashCode() => _staticHashCode;

    public override int GetHashCode() => GetStaticHashCode();

    public override bool Equals(object? obj)
        => obj is LegacyTelemetrySink;

    protected override async ValueTask DisposeAsync(bool disposing)
    {
        // The flag makes a second dispose call return at once, so the client is disposed only
        // once.
        if (_disposed)
            return;

        _disposed = true;
        await base.DisposeAsync(disposing);

        if (disposing)
            _httpClient.Dispose();
    }
}

/// <summary>
/// The "new" telemetry implementation.
/// </summary>
internal sealed partial class ApiGeteway2TelemetrySink : TelemetrySink
{
    static ApiGeteway2TelemetrySink()
    {
        _staticHashCode = HashCode.Combine(
            TelemetrySettings.TEL_API2_GATEWAY);
    }

    internal ApiGeteway2TelemetrySink()
    {
        _endpoint = new Uri(TelemetrySettings.TEL_API2_GATEWAY);
        _httpClient = new();
        _failedCodes = [];
        IsInitialized = true;
    }


    protected override async Task<bool> ProcessEvent(TelemetryEvent item)
    {
        if (item.Context.LicenseCode.IsNullOrEmpty() || item.Context.Sku.IsNullOrEmpty())
            return false;

        // Relative resolution keeps the endpoint path only up to its last slash. With a base path
        // ending in /events/ and code "A B", the path becomes /events/A%20B, but without the
        // trailing slash the last segment would be replaced.
        Uri uri = new Uri(_endpoint, Uri.EscapeDataString(item.Context.LicenseCode));
        using HttpRequestMessage request = new(HttpMethod.Post, uri);

        string? data = item.Data.Count > 0 ? item.Data.ToJson(IToReport.JsonOptions) : null;
        string contentJson = JsonSerializer.Serialize(new
        {
            type = item.EventName,
            timestamp = item.Timestamp,
            context = item.Context.ToJson(IToReport.JsonOptions),
            data
        },
        IToReport.JsonOptions);

        request.Content = new CapturedJsonContent(contentJson);

        long timestampUnixSeconds = DateTimeOffset.UtcNow.ToUnixTimeSeconds();
        string nonce = Guid.NewGuid().ToString("N");

        // The hash covers the exact string placed in the body, so re-serializing or re-encoding
        // the content after this point would make the hash describe a different body from the one
        // sent.
        string bodyHash = Convert.ToHexString(SHA256.HashData(Encoding.UTF8.GetBytes(contentJson))).ToLowerInvariant();

        string route = uri.AbsolutePath;
        // AbsolutePath is the escaped path, so the signed route holds /events/A%20B rather than
        // the raw code.
        string stringToSign = $"POST|{route}|{timestampUnixSeconds}|{nonce}|{item.Context.LicenseCode}|{bodyHash}|{item.Context.Sku}";

        string signatureBase64 = Convert.ToBase64String(
            HMACSHA256.HashData(Encoding.UTF8.GetBytes(TelemetrySettings.TEL_API2_SIGNINGKEY),
                Encoding.UTF8.GetBytes(stringToSign)));


        // These headers carry the timestamp, nonce, license code, SKU and signature, so the signed
        // string can be rebuilt from the request alone.
        request.Headers.Add(TelemetrySettings.HEADER_LIC, item.Context.LicenseCode);
        request.Headers.Add(TelemetrySettings.HEADER_TS, timestampUnixSeconds.ToString());
        request.Headers.Add(TelemetrySettings.HEADER_NONCE, nonce);
        request.Headers.Add(TelemetrySettings.HEADER_SIG, signatureBase64);
        request.Headers.Add(TelemetrySettings.HEADER_SKU, item.Context.Sku);

        using HttpResponseMessage response = await _httpClient.SendAsync(request);

        // Each failing status code is logged once per sink instance, and later failures with the
        // same code are silent.
        if (!response.IsSuccessStatusCode && !_failedCodes.Contains(response.StatusCode))
        {
            _failedCodes.Add(response.StatusCode);
            Helper.DebugLog($"Telemetry not sent: {response}");
        }

        if (item.OnResult is not null)
        {
            // The callback runs once and is then cleared, so processing the same event again does
            // not call it a second time. If SendAsync throws, the callback is never called.
            await item.OnResult.Invoke(item, response.IsSuccessStatusCode);
            item.OnResult = null;
        }

        return response.IsSuccessStatusCode;
    }

    internal static int GetStaticHashCode() => _staticHashCode;

    public override int GetHashCode() => GetStaticHashCode();

    public override bool Equals(object? obj)
        => obj is ApiGeteway2TelemetrySink;


    protected override async ValueTask DisposeAsync(bool disposing)
    {
        if (_disposed)
            return;

        _disposed = true;
        await base.DisposeAsync(disposing);

        if (disposing)
            _httpClient.Dispose();
    }
}
