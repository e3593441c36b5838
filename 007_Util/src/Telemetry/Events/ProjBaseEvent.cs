/*
 * Shares one data layout (project type plus source and target engine type and description) among
 * project events; ProjCreateEvent supplies only the ProjectCreate event type.
 */
using Util.Extensions;

namespace Util.Telemetry.Events;

/// <summary>
/// Derived events choose the event type; the five values are stored unchanged in a fixed order.
/// </summary>
public abstract record ProjBaseEvent : TelemetryEvent
{
    protected ProjBaseEvent(TelemetryEventType eventType, string projectType, string sourceEngineType, string sourceDescription, 
        string targetEngineType, string targetDescription) : base(eventType)
    {
        Data.AddRange(("ProjectType", projectType), 
                      ("SourceEngineType", sourceEngineType), ("SourceDescription", sourceDescription),
                      ("TargetEngineType", targetEngineType), ("TargetDescription", targetDescription));
    }
}


public record ProjCreateEvent : ProjBaseEvent
{
    public ProjCreateEvent(string projectType, string sourceEngineType, string sourceDescription, 
                           string targetEngineType, string targetDescription) 
        : base(TelemetryEventType.ProjectCreate, projectType, sourceEngineType, sourceDescription, 
               targetEngineType, targetDescription)
    {
    }
}
