/*
 * Tracks one table in a comparison: its qualified name and DataValidation, fixed at construction,
 * plus an enabled flag and record, pending and failed counts. Callers overwrite these counts
 * through plain setters, with no locking and no change notification.
 */
using Meta;
using ReplicationEngine.Options;

public sealed class TableComparison
{
	private readonly Meta.QualifiedName _name;

	private readonly DataValidation _source;

	private bool _isEnabled;

	private long _recordCount;

	private long _pendingCount;

	private long _failedCount;

	public TableComparison(Meta.QualifiedName name, bool isEnabled, DataValidation source)
	{
		_source = source;
		_name = name;
		_isEnabled = isEnabled;
	}

	public DataValidation GetDataValidation() => _source;

	public Meta.QualifiedName GetQualifiedName() => _name;
	public bool GetEnabled() => _isEnabled;
	public void SetEnabled(bool value) => _isEnabled = value;

	public long RecordCount {
		get => _recordCount;
		set => _recordCount = value;
	}

	public long GetPendingCount() => _pendingCount;
	public void SetPendingCount(long value) => _pendingCount = value;

	public long GetFailedCount() => _failedCount;
	public void SetFailedCount(long value) => _failedCount = value;
}
