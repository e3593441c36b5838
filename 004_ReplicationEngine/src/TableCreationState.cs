/// <summary>
/// Tracks a table's creation status together with its transfer statistics. IsTableReady is true
/// only when the status's underlying value is 1 or 2, tested by an unsigned subtract-and-compare.
/// IsSuccessful also needs the result's Ok flag, and Reset restores Invalid with fresh statistics.
/// </summary>
public sealed class TableCreationState
{
	private ReplicationEngine.TableCreationStatus status;

	private TransferStatistics result = new TransferStatistics();

	public ReplicationEngine.TableCreationStatus GetStatus()
	{
		return status;
	}

	public void SetStatus(ReplicationEngine.TableCreationStatus value)
	{
		status = value;
	}

	public TransferStatistics GetResult()
	{
		return result;
	}

	public void SetResult(TransferStatistics value)
	{
		result = value;
	}

	public bool IsTableReady()
	{
		ReplicationEngine.TableCreationStatus tableCreationStatus = GetStatus();
		return (uint)(tableCreationStatus - 1) <= 1u;
	}

	public bool IsSuccessful()
	{
		return IsTableReady() && GetResult().Result.Ok;
	}

	public void Reset()
	{
		SetStatus(ReplicationEngine.TableCreationStatus.Invalid);
		SetResult(new TransferStatistics());
	}
}
