/*
 * Reports a licence failure from either an exception or a plain message, both handed to ErrorEvent
 * under LicenseError, then appends the licence code and offline flag.
 */
using Util.Extensions;

namespace Util.Telemetry.Events;

public record LicenseErrorEvent : ErrorEvent
{
    public LicenseErrorEvent(string licenseCode, bool isOffline, Exception ex = null) : base(TelemetryEventType.LicenseError, ex)
    {
        Initialize(licenseCode, isOffline);
    }

    public LicenseErrorEvent(string licenseCode, bool isOffline, string errorMessage) : base(TelemetryEventType.LicenseError, errorMessage)
    {
        Initialize(licenseCode, isOffline);
    }

    /// <summary>
    /// Runs after the base constructor, so these keys follow the error keys.
    /// </summary>
    private void Initialize(string licenseCode, bool isOffline)
    {
        Data.AddRange(("LicenseCode", licenseCode), ("OfflineActivation", TelemetryHelper.ToJsonValue(isOffline)));
    }
}
