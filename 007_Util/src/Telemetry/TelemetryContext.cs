/*
 * Holds the licence, edition, version and project details stamped on telemetry events as an
 * immutable record. TelemetrySvc keeps one global instance and replaces it through
 * with-expressions, so each change makes a new copy and events already holding the old one keep
 * it. Only the JSON-named properties are serialized; the numeric project and run ids stay local.
 */
using System.Text.Json.Serialization;

namespace Util.Telemetry;

/// <summary>
/// https://opentelemetry.io/docs/reference/specification/overview/#baggage-signal
/// https://docs.newrelic.com/docs/distributed-tracing/concepts/new-relic-distributed-tracing-drinking-observability-universe/
/// </summary>
public record TelemetryContext
{
    readonly string _sku = null!;
    /// <summary>
    /// Read once when an instance is built, falling back to a fixed string when the assembly
    /// version is null; with-expressions copy this field, so every derived copy reports the same
    /// version.
    /// </summary>
    readonly string _version = Helper.AssemblyFullVersion ?? ha.bkk(-1262965042);
    /// <summary>
    /// Stays null until a constructor or initializer sets it, as does _sku.
    /// </summary>
    readonly string _licenseCode = null!;
    readonly bool _isTrial;
    readonly Guid? _projectUuid;
    readonly Guid? _runUuid;
    readonly int? _projectId;
    readonly int? _runId;

    public TelemetryContext() { }

    /// <summary>
    /// ctor
    /// </summary>
    public TelemetryContext(string licenseCode, string sku, bool isTrial) : this()
    {
        Sku = sku;
        LicenseCode = licenseCode;
        IsTrial = isTrial;
    }

    [JsonPropertyName("app_sku")]
    public string Sku { get => _sku; init => _sku = value; }

    [JsonPropertyName("app_ver")]
    public string Version => _version; // never null

    [JsonPropertyName("app_lic")]
    public string LicenseCode { get => _licenseCode; init => _licenseCode = value; }

    [JsonPropertyName("is_trial")]
    public bool IsTrial { get => _isTrial; init => _isTrial = value; }

    [JsonPropertyName("proj_uuid")]
    public Guid? ProjectUuid { get => _projectUuid; init => _projectUuid = value; }

    [JsonPropertyName("run_uuid")]
    public Guid? RunUuid { get => _runUuid; init => _runUuid = value; }

    [JsonIgnore]
    public int? ProjectId { get => _projectId; init => _projectId = value; }

    [JsonIgnore]
    public int? RunId { get => _runId; init => _runId = value; }
}
