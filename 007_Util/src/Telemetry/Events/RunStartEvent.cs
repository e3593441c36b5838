/*
 * Marks a run start with the ProjBaseEvent layout under RunStart; its constructor is protected, so
 * only this record and derived types can construct it.
 */
namespace Util.Telemetry.Events;

public record RunStartEvent : ProjBaseEvent
{
    protected RunStartEvent(string projectType, string sourceEngineType, string sourceDescription, string targetEngineType, 
                            string targetDescription) 
        : base(TelemetryEventType.RunStart, projectType, sourceEngineType, sourceDescription, 
               targetEngineType, targetDescription)
    {
    }
}
