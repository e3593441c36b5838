/*
 * Adds transfer details to ExportProgress: a result tuple, a flag for whether data is being sent,
 * an optional load mode and two millisecond timings stored as decimals. All of these are plain
 * get/set fields with no checks.
 */
using Meta;
using MetaAdapter;
using ReplicationEngine;
using Util;

public sealed class TransferStatistics : ExportProgress
{
    private bool _isSendingData;
    private LoadMode? _loadMode;
    private decimal _timeCopyToRemoteMs;
    private decimal _timeInsertFromRemoteMs;
    /// <summary>
    /// Starts as a new ResultTuple, so readers see an object until a setter replaces it, possibly
    /// with null.
    /// </summary>
    private ResultTuple _result = new ResultTuple();
    public TransferStatistics()
    {
    }
    public ResultTuple Result
    {
        get
        {
            return _result;
        }
        set
        {
            _result = value;
        }
    }
    public bool IsSendingData
    {
        get
        {
            return _isSendingData;
        }
        set
        {
            _isSendingData = value;
        }
    }
    /// <summary>
    /// Null means that no load mode has been set.
    /// </summary>
    public LoadMode? LoadMode
    {
        get
        {
            return _loadMode;
        }
        set
        {
            _loadMode = value;
        }
    }
    public decimal TimeCopyToRemoteMs
    {
        get
        {
            return _timeCopyToRemoteMs;
        }
        set
        {
            _timeCopyToRemoteMs = value;
        }
    }
    public decimal TimeInsertFromRemoteMs
    {
        get
        {
            return _timeInsertFromRemoteMs;
        }
        set
        {
            _timeInsertFromRemoteMs = value;
        }
    }
}
