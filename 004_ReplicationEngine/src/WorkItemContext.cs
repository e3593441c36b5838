/*
 * Wraps one WorkItemState with what a worker needs while running it: ids copied at construction,
 * the current result and table statistics, slice flags, a stopwatch and the creation time. The
 * slice flags are fixed by the constructors. Only the result, the table, the completion flag and
 * the slicing-disabled flag change later.
 */
using System;
using System.Diagnostics;
using Meta;

public sealed class WorkItemContext
{
	private TransferStatistics currentResult;

	private RecordStatistics currentTable;

	private readonly int workerId;

	private readonly int? runTableId;

	private readonly int? jobGroupId;

	private readonly WorkItemState workItem;

	private readonly bool singleSliceMode;

	private readonly bool multipleSlices;

	private bool slicingDisabled;

	/// <summary>
	/// Created stopped, and this class never starts it.
	/// </summary>
	private readonly Stopwatch timer = new Stopwatch();

	private readonly QualifiedName qualifiedName;

	private readonly DateTime createdAt = DateTime.Now;

	private bool isCompleted;

	/// <summary>
	/// A null work item throws ArgumentNullException, and the worker id is taken from the item's
	/// retry count.
	/// </summary>
	public WorkItemContext(WorkItemState work)
	{
		workItem = work ?? throw new ArgumentNullException("work");
		workerId = work.GetRetryCount();
		runTableId = work.GetSourceSlice();
		jobGroupId = work.GetTargetPartition();
		qualifiedName = WorkItem.GetQualifiedName();
		StoreCurrentResult(WorkItem.GetPartitionSliceInfo());
		StoreCurrentTable(WorkItem.GetCompareOperationInfo());
		// Only a slice number above 0 counts as multiple slices; a null slice counts as single.
		multipleSlices = GetSlice()?.Slice > 0;
		singleSliceMode = !HasMultipleSlices();
	}

	/// <summary>
	/// Forces single-slice handling, takes its own copies of the work item's result and table, and
	/// writes Slice 0 onto the object that GetSlice returns.
	/// </summary>
	public WorkItemContext(WorkItemState work, bool slicingDisabled)
		: this(work)
	{
		SetSlicingDisabled(slicingDisabled);
		singleSliceMode = true;
		multipleSlices = false;
		StoreCurrentResult(Util.Extensions.ObjectExtensions.Clone(GetCurrentResult()));
		StoreCurrentTable(Util.Extensions.ObjectExtensions.Clone(GetCurrentTable()));
		if (GetSlice() != null) GetSlice().Slice = 0;
	}

	/// <summary>
	/// Prefers the current result and falls back to the current table only when the result is null.
	/// </summary>
	public ExportProgress GetSlice()
	{
		return GetCurrentResult() ?? ((ExportProgress)GetCurrentTable());
	}

	public TransferStatistics GetCurrentResult()
	{
		return currentResult;
	}

	private void StoreCurrentResult(TransferStatistics value)
	{
		currentResult = value;
	}

	public void SetCurrentResult(TransferStatistics value)
	{
		StoreCurrentResult(value);
	}

	public RecordStatistics GetCurrentTable()
	{
		return currentTable;
	}

	private void StoreCurrentTable(RecordStatistics value)
	{
		currentTable = value;
	}

	public void SetCurrentTable(RecordStatistics value)
	{
		StoreCurrentTable(value);
	}

	public int GetWorkerId()
	{
		return workerId;
	}

	public int? GetRunTableId()
	{
		return runTableId;
	}

	public int? GetJobGroupId()
	{
		return jobGroupId;
	}

	public WorkItemState WorkItem => workItem;

	public bool IsSingleSliceMode()
	{
		return singleSliceMode;
	}

	public bool HasMultipleSlices()
	{
		return multipleSlices;
	}

	public bool IsSlicingDisabled()
	{
		return slicingDisabled;
	}

	public void SetSlicingDisabled(bool value)
	{
		slicingDisabled = value;
	}

	public Stopwatch Timer => timer;

	public QualifiedName GetQualifiedName()
	{
		return qualifiedName;
	}

	public bool GetIsCompleted()
	{
		return isCompleted;
	}

	public void SetIsCompleted(bool value)
	{
		isCompleted = value;
	}

	public override string ToString()
	{
		return WorkItem.ToString();
	}

	public DateTime GetCreatedAt()
	{
		return createdAt;
	}
}
