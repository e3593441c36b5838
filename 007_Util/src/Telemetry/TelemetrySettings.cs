/*
 * Where the HTTP telemetry sinks send to, and the names of the signed request's headers. The
 * gateways and the signing key are settings the host (or a test) gives before the HTTP sinks are set
 * up; while a gateway is unset its sink is not made, so nothing is sent anywhere.
 */
namespace Util.Telemetry;

public static class TelemetrySettings
{
    /// <summary>Base address of the legacy gateway; the license code is appended as the path.</summary>
    public static string? TEL_API_GATEWAY { get; set; }

    /// <summary>Endpoint of the signed gateway (ending in '/'); the escaped license code is appended.</summary>
    public static string? TEL_API2_GATEWAY { get; set; }

    /// <summary>HMAC-SHA256 key the signed gateway shares with the program.</summary>
    public static string? TEL_API2_SIGNINGKEY { get; set; }

    public const string HEADER_LIC = "X-Telemetry-License";
    public const string HEADER_TS = "X-Telemetry-Timestamp";
    public const string HEADER_NONCE = "X-Telemetry-Nonce";
    public const string HEADER_SIG = "X-Telemetry-Signature";
    public const string HEADER_SKU = "X-Telemetry-Sku";
}
