/*
 * Records a licence deactivation, carrying only the licence code in its data.
 */
using Util.Extensions;

namespace Util.Telemetry.Events;

public record LicenseDeactivateEvent : TelemetryEvent
{
    public LicenseDeactivateEvent(string licenseCode) : base(TelemetryEventType.LicenseActivate)
    {
        Data.Add("LicenseCode", licenseCode);
    }
}
