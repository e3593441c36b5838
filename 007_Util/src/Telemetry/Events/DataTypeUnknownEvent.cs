/*
 * Reports a data type that could not be mapped, tagged with the engine type it came from.
 */
using Util.Extensions;

namespace Util.Telemetry.Events;

public record DataTypeUnknownEvent : TelemetryEvent
{
    public DataTypeUnknownEvent(string engineType, string dataType, string info = null) : base(TelemetryEventType.DataTypeUnknown)
    {
        Data.Add("EngineType", engineType);
        // A null dataType is recorded as "N/A" rather than left null.
        Data.Add("DataType", dataType ?? "N/A");

        if (!info.HasContent())
            return;

        Data.Add("Info", info);
    }
}
