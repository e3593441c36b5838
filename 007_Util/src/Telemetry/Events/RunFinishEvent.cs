/*
 * Marks a finished run by reusing the ProjBaseEvent data layout under the RunFinish event type.
 */
namespace Util.Telemetry.Events;

public record RunFinishEvent : ProjBaseEvent
{
    public RunFinishEvent(string projectType, string sourceEngineType, string sourceDescription, string targetEngineType, 
                          string targetDescription) 
        : base(TelemetryEventType.RunFinish, projectType, sourceEngineType, sourceDescription, 
               targetEngineType, targetDescription)
    {
    }
}
