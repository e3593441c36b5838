/*
 * Records a licence activation with its code and, as TelemetryHelper.ToJsonValue results, whether
 * the activation was offline and valid to run.
 */
using Util.Extensions;

namespace Util.Telemetry.Events;

public record LicenseActivateEvent : TelemetryEvent
{
    public LicenseActivateEvent(string licenseCode, bool isOffline, bool isValidToRun) : base(TelemetryEventType.LicenseActivate)
    {
        Data.AddRange(("LicenseCode", licenseCode), ("OfflineActivation", TelemetryHelper.ToJsonValue(isOffline)), ("ValidToRun", TelemetryHelper.ToJsonValue(isValidToRun)));
    }
}
