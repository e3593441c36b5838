/*
 * Records wizard completion with the project type, the source engine type, version and ODBC
 * driver, and the target engine type and version.
 */
using Util.Extensions;

namespace Util.Telemetry.Events;

public record WizFinishEvent : TelemetryEvent
{
    public WizFinishEvent(string projectType, string sourceEngineType, string sourceVersion, string sourceOdbcDriver,
                          string targetEngineType, string targetVersion, string targetOdbcDriver) 
        : base(TelemetryEventType.WizFinish)
    {
        Data.AddRange(("ProjectType", projectType),
                      ("SourceEngineType", sourceEngineType), ("SourceVersion", sourceVersion), ("SourceOdbcDriver", sourceOdbcDriver),
                      ("TargetEngineType", targetEngineType), ("TargetVersion", targetVersion));
    }
}
