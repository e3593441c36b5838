/*
 * Starts numThreads threads that share one blocking queue, each awaiting one task at a time and
 * pausing 10 ms between jobs. After Stop, Enqueue ignores new jobs and the threads exit once the
 * queue drains.
 */
using System.Collections.Concurrent;

namespace Util;

public class MultiThreadQueue {
	private readonly BlockingCollection<Task> _jobQueue = new();

	public MultiThreadQueue(int numThreads, bool background) {
		for (var i = 0; i < numThreads; i++) {
			new Thread(ThreadProcess) {
				IsBackground = background,
			}.Start();
		}
	}

	public void Enqueue(Task job) {
		if (_jobQueue.IsAddingCompleted) {
			return;
		}

		try {
			_jobQueue.Add(job);
		} catch (InvalidOperationException) {
			// Adding was completed by Stop after the check above; ignore the job.
		}
	}

	public void Stop() => _jobQueue.CompleteAdding();

	private void ThreadProcess() {
		foreach (var job in _jobQueue.GetConsumingEnumerable(
			CancellationToken.None)) {
			try {
				Task.Run(async () => await job).Wait();
			} catch (AggregateException) {
				// A faulted or cancelled job must not stop the remaining queued jobs.
			}
			Thread.Sleep(10);
		}
	}
}
