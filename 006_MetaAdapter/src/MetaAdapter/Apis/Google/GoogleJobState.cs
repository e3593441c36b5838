/*
 * Dataflow job states whose EnumMember values match the member names for serialization. Helpers
 * below classify a state as finished and as successful.
 */
using System.Runtime.Serialization;

namespace MetaAdapter.Apis.Google;

public enum GoogleJobState
{
    [EnumMember(Value = "JOB_STATE_UNKNOWN")]
    JOB_STATE_UNKNOWN,

    [EnumMember(Value = "JOB_STATE_STOPPED")]
    JOB_STATE_STOPPED,

    [EnumMember(Value = "JOB_STATE_RUNNING")]
    JOB_STATE_RUNNING,

    [EnumMember(Value = "JOB_STATE_DONE")]
    JOB_STATE_DONE,

    [EnumMember(Value = "JOB_STATE_FAILED")]
    JOB_STATE_FAILED,

    [EnumMember(Value = "JOB_STATE_CANCELLED")]
    JOB_STATE_CANCELLED,

    [EnumMember(Value = "JOB_STATE_UPDATED")]
    JOB_STATE_UPDATED,

    [EnumMember(Value = "JOB_STATE_DRAINING")]
    JOB_STATE_DRAINING,

    [EnumMember(Value = "JOB_STATE_DRAINED")]
    JOB_STATE_DRAINED,
}

public static class GoogleJobStateExtensions
{
    /// <summary>
    /// Returns true for DONE, FAILED, CANCELLED, UPDATED and DRAINED. UNKNOWN, STOPPED, RUNNING and
    /// DRAINING count as not finished.
    /// </summary>
    public static bool IsEndState(this GoogleJobState item) =>
        item
            is GoogleJobState.JOB_STATE_DONE
                or GoogleJobState.JOB_STATE_FAILED
                or GoogleJobState.JOB_STATE_CANCELLED
                or GoogleJobState.JOB_STATE_UPDATED
                or GoogleJobState.JOB_STATE_DRAINED;

    /// <summary>
    /// Only DONE counts as success, so FAILED is an end state that is not a success.
    /// </summary>
    public static bool IsSucesss(this GoogleJobState item) => item == GoogleJobState.JOB_STATE_DONE;
}
