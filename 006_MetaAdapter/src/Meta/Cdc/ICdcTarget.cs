/*
 * The target of change-data-capture events that IDatabase.GetCdcTarget hands back.
 */
using Util;

namespace Meta.Cdc;

public interface ICdcTarget
{
    Task<Result> ProcessEvents(Meta.Cdc.Event.CdcChangedEvent[] changes, bool isStartResume);
}
