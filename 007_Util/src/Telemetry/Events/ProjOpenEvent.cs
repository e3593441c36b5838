/*
 * Records a project being opened, with project type, source engine types and target engine type,
 * but no descriptions.
 */
using Util.Extensions;

namespace Util.Telemetry.Events;

public record ProjOpenEvent : TelemetryEvent
{
    public ProjOpenEvent(string projectType, string sourceEngineTypes, string targetEngineType) : base(TelemetryEventType.ProjectOpen)
    {
        Data.AddRange(("ProjectType", projectType), ("SourceEngineType", sourceEngineTypes), ("TargetEngineType", targetEngineType));
    }
}
