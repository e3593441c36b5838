/*
 * Holds one table's creation status and the transfer result of that creation. The two success
 * checks combine both values. Reset returns the state to Invalid with a new TransferStatus, so a
 * reused instance starts clean.
 */
using Meta;
using Splat;
using Util;

public sealed class CreationState
{
    private ReplicationEngine.TableCreationStatus _tableStatus;
    private TransferStatus _tableStatusResult = new TransferStatus();

    public ReplicationEngine.TableCreationStatus TableStatus()
    {
        return _tableStatus;
    }

    public void SetTableStatus(ReplicationEngine.TableCreationStatus value)
    {
        _tableStatus = value;
    }

    public TransferStatus TableStatusResult()
    {
        return _tableStatusResult;
    }

    public void SetTableStatusResult(TransferStatus value)
    {
        _tableStatusResult = value;
    }

    /// <summary>
    /// True only for Created or UsedExisting; Invalid and every other status give false.
    /// </summary>
    public bool OriginalOrReservedDesign()
    {
        ReplicationEngine.TableCreationStatus tableStatus = TableStatus();
        return tableStatus == ReplicationEngine.TableCreationStatus.Created ||
               tableStatus == ReplicationEngine.TableCreationStatus.UsedExisting;
    }

    /// <summary>
    /// Needs both a design status and an Ok result, so a failed transfer on an original design
    /// still gives false.
    /// </summary>
    public bool OriginalOrReservedDesignSuccess()
    {
        return OriginalOrReservedDesign() && TableStatusResult().Result.Ok;
    }

    public void Reset()
    {
        SetTableStatus(ReplicationEngine.TableCreationStatus.Invalid);
        SetTableStatusResult(new TransferStatus());
    }
}
