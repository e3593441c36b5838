/*
 * Carries per-table transfer state on top of the progress counters it inherits: the outcome,
 * whether data is being sent right now, the load mode if one was chosen, and two millisecond
 * timing totals. Every property passes straight through to its field, with no checks and no change
 * notifications.
 */
using Meta;
using ReplicationEngine;
using Util;

public sealed class TransferStatus : ProgressStats
{
    /// <summary>
    /// Starts as a fresh ResultTuple, so Result is non-null until a caller assigns null.
    /// </summary>
    private ResultTuple result = new ResultTuple();

    private bool isSendingData;

    /// <summary>
    /// Null means no load mode has been set.
    /// </summary>
    private LoadMode? loadMode;

    private decimal timeCopyToRemoteMs;

    private decimal timeInsertFromRemoteMs;

    public TransferStatus()
    {
    }

    public ResultTuple Result
    {
        get
        {
            return result;
        }

        set
        {
            result = value;
        }
    }

    public bool IsSendingData
    {
        get
        {
            return isSendingData;
        }

        set
        {
            isSendingData = value;
        }
    }

    public LoadMode? LoadMode
    {
        get
        {
            return loadMode;
        }

        set
        {
            loadMode = value;
        }
    }

    public decimal TimeCopyToRemoteMs
    {
        get
        {
            return timeCopyToRemoteMs;
        }

        set
        {
            timeCopyToRemoteMs = value;
        }
    }

    public decimal TimeInsertFromRemoteMs
    {
        get
        {
            return timeInsertFromRemoteMs;
        }

        set
        {
            timeInsertFromRemoteMs = value;
        }
    }
}
