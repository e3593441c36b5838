/*
 * Bundles the callbacks and worker count that a replication run is given: two handlers that take
 * batches of work items paired with worker connectivity, one per-item handler, and the
 * concurrency.
 */
using System;
using System.Threading.Tasks;
using ReplicationEngine;

public sealed class ReplicationCallbacks
{
	private readonly Func<(WorkItemState Work, WorkerConnectivity Worker)[], Task> connectivityOpened;

	private readonly Func<(WorkItemState Work, WorkerConnectivity Worker)[], Task> connectivityClosed;

	private readonly Func<WorkItemState, Task> itemHandler;

	private readonly int concurrency;

	/// <summary>
	/// Stored as given, without null checks; comparison becomes ConnectivityOpened and migration
	/// becomes ConnectivityClosed.
	/// </summary>
	public ReplicationCallbacks(Func<(WorkItemState Work, WorkerConnectivity Worker)[], Task> comparison, Func<(WorkItemState Work, WorkerConnectivity Worker)[], Task> migration, Func<WorkItemState, Task> completeWork, int workerCount)
	{
		connectivityOpened = comparison;
		connectivityClosed = migration;
		itemHandler = completeWork;
		concurrency = workerCount;
	}

	public Func<(WorkItemState Work, WorkerConnectivity Worker)[], Task> ConnectivityOpened => connectivityOpened;

	public Func<(WorkItemState Work, WorkerConnectivity Worker)[], Task> ConnectivityClosed => connectivityClosed;

	public Func<WorkItemState, Task> GetItemHandler()
	{
		return itemHandler;
	}

	public int GetConcurrency()
	{
		return concurrency;
	}
}
