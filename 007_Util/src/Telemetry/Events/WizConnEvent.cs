/*
 * Records a wizard connection; isSource true picks WizSource, false picks WizTarget, and
 * OdbcDriver is added only when it has content.
 */
using Util.Extensions;

namespace Util.Telemetry.Events;

public record WizConnEvent : TelemetryEvent
{
    public WizConnEvent(bool isSource, string engineType, string version, string odbcDriver) 
        : base(isSource ? TelemetryEventType.WizSource : TelemetryEventType.WizTarget)
    {
        Data.AddRange(("EngineType", engineType), ("Version", version));

        if (!odbcDriver.HasContent())
            return;

        Data.Add("OdbcDriver", odbcDriver);
    }

}
