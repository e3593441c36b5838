/*
 * Records a wizard connection; isSource true picks WizSourceConn, false picks WizTargetConn, and
 * OdbcDriver is added only when it has content.
 */
using Util.Extensions;

namespace Util.Telemetry.Events;

public record WizConnEvent : TelemetryEvent
{
    public WizConnEvent(bool isSource, string engineType, string version, string odbcDriver) 
        : base(isSource ? TelemetryEventType.WizSourceConn : TelemetryEventType.WizTargetConn)
    {
        Data.AddRange(("EngineType", engineType), ("Version", version));

        if (!odbcDriver.HasContent())
            return;

        Data.Add("OdbcDriver", odbcDriver);
    }

}
