/*
 * Exports one source table to cloud storage as a series of files, one file per batch of rows.
 * ExportAsync opens a source reader wrapped in a TransformingReader, then calls ReadBatchAsync
 * once per file. Each batch links two sides through an in-memory pipe: CopyRowsAsync writes rows
 * into the pipe while the storage upload reads from it. A batch stops at the file row limit, and
 * the loop keeps going until a batch drains the reader. The shared progress object is updated by
 * the copy step and reported by a timer and by the final block.
 */
using Meta;
using Meta.Extensions;
using Meta.FileStorage;
using Meta.Interfaces;
using MetaAdapter;
using MetaAdapter.Base;
using MetaAdapter.Base.BaseDatabases;
using MetaAdapter.Base.Readers;
using ReplicationEngine;
using System.Diagnostics;
using System.Globalization;
using System.IO.Pipelines;
using System.Net.Http;
using System.Text;
using Util;
using Util.Extensions;
using Helper = Util.Helper;
#pragma warning disable S105


public static class TableExporter {
    
	
	/// <summary>
	/// The local functions share result, progress and retryCount. retryCount is never reset between
	/// files, so the three retries cover the whole export, not each file.
	/// </summary>
	public static async Task<ResultTuple> ExportAsync(WorkItemExecutor connectionFactory, LoadRequest2 job, NameOptions options, ChangeWriter reporter) {

		var result = ResultTuple.Success;
		var clock = System.Diagnostics.Stopwatch.StartNew();
		var retryCount = 0;
		var db = connectionFactory.GetDatabaseFor(job.SourceName);
		var targetConnInfo = job.Connection;
		var targetDb = MetaAdapter.Creator.NewDatabase(targetConnInfo);
		var progress = job.Options.Clone();

		void ReportProgress() {
			progress.TimeTotalMs = clock.ElapsedMilliseconds;
			// ReportProgress runs from the timer callback and from the finally block. The task
			// returned by AddWorkItem is not awaited here.
			reporter.WriteStartingAsync(progress).RunAndForget(false);
		}

		async Task<bool> ReadBatchAsync(TransformingReader input, int index) {
			// The writer pauses once 2,097,152 bytes are unread and resumes below 1,048,576, so a
			// slow upload bounds the memory held by the copy.
			var pipe = new Pipe(new PipeOptions(pauseWriterThreshold: 2_097_152, resumeWriterThreshold: 1_048_576));
			var writeStream = pipe.Writer.AsStream(false); // the rows are written into the pipe
			var recordsBefore = progress.RecordsProcessed;
			await using var fileBuffer = pipe.Reader.AsStream(false); // the storage uploads what is read from the pipe

			try {
				var dataHandling = targetConnInfo.StorageConnInfo.DataHandling;
				// A table name is passed only for FolderPerTable; other handling modes pass null.
				var tableName = dataHandling == StorageDataHandling.FolderPerTable ? job.TargetName : null;
				var remoteDir = targetConnInfo.StorageConnInfo.ImportPathStructure
					? Storage.GetTableDirectory(null, job.GetLastRunTime(), job.TargetName, job.GetStorageTemperature(), dataHandling, job.Options.Partition)
					: Storage.GetTableDirectory(null, job.GetLastRunTime(), tableName, null, targetConnInfo.StorageConnInfo.DataHandling, 0);

				using var storage = MetaAdapter.Creator.NewStorage(targetConnInfo, remoteDir, false);

				var filePath = CsvFile(job, (BaseFileDatabase)targetDb, index);
				if (job.IsVerified()) {
					job.OutputLabel += filePath + ResourceStrings.GetString(-1948802764);
				}

				// The upload task reads fileBuffer while CopyRowsAsync fills the pipe, so both
				// sides run concurrently.
				var (storageTask, fileStore, sharePointFolderPath) = storage.SetWriteStream(filePath, fileBuffer, (int)Helper.MbitToBytes(job.GetSampleRate()));

				var fillComplete = true;
				bool complete;
				long count;
				// Disposing writeStream completes the pipe writer. Without that, the reader never
				// sees the end of the data and awaiting storageTask would not return.
				await using (writeStream) {
					(complete, count) = await CopyRowsAsync(input, writeStream);
					fillComplete &= complete;
				}

				progress.BytesProcessed = input.BytesRead;

				await storageTask;

				// The store returned by SetWriteStream is flushed and disposed only after the
				// upload has finished.
				if (fileStore != null) {
					await fileStore.FlushAsync();
					await fileStore.DisposeAsync();
				}

				if (complete && fillComplete && count == 0 && sharePointFolderPath.HasContent()) {
					try {
						await storage.FileDelete(sharePointFolderPath);
					} catch (Exception e) {
						e.DebugLog(null, ResourceStrings.GetString(-1948840926));
					}
				}

				// True means the reader is exhausted or cancelled. False means the row limit was
				// hit and another file is needed.
				return complete;

			} catch (HttpRequestException e) {
				// retry a limited number of times on a known transient failure, while no row of this file has been read
				if (retryCount >= 3 || progress.RecordsProcessed != recordsBefore || !e.Message.ContainsSimple(ResourceStrings.GetString(-1948843061))) throw;

				// The retry uses the same index, so the file keeps its name.
				retryCount++;
				e.DebugLog(null, ResourceStrings.GetString(-1948840926));
				// The wait grows as 100 × n^n ms: 100 ms, then 400 ms, then 2,700 ms.
				await Task.Delay(100 * (int)Math.Pow(retryCount, retryCount)); // wait for some time before retrying
				return await ReadBatchAsync(input, index);
			}
		}

		async Task<(bool complete, long count)> CopyRowsAsync(TransformingReader input, Stream destination) {
			var columns = job.ColumnMappings.GetTargetColumns();
			var row = new LoaderRow(targetDb, columns);
			// UTF-16 is chosen when any database reports a non-empty charset different from that
			// resource value; otherwise UTF-8 is used.
			var encoding = connectionFactory.GetDatabases().Any(d => d.Info.Charset.HasContent() && d.Info.Charset != ResourceStrings.GetString(-1948799177))
				? Encoding.Unicode
				: Encoding.UTF8;
			var writer = targetDb.GetDirectTableWriter(targetConnInfo, destination, encoding, columns, targetDb.EngineTypeIntermediate);

			var complete = true;
			var count = 0L;

			await using (writer) {
				var fileRowLimit = job.WriterInfo.FileRowLimit;

				while (input.Read()) {

					// Cancellation reports the batch as complete, which also ends the file loop in
					// ExportAsync.
					if (connectionFactory.GetCancellationToken().IsCancellationRequested) return (true, count);

					row.Fill(input);
					await writer.WriteRow(row.Values, input.BytesRead);

					progress.RecordsProcessed++;
					progress.BytesProcessed = input.BytesRead;

					count++;

					// check if the count is within the limit 
					if (count >= fileRowLimit) {
						complete = false;
						break;
					}
				}
			}

			// The flush runs after the writer is disposed, so its buffered bytes reach the pipe
			// before writeStream completes it.
			await destination.FlushAsync();

			return (complete, count);
		}

		try {
			// The timer is disposed when the try block exits, so it has stopped before the final
			// report in finally.
			await using var progressTimer = MetadataLoader.CreateProgressTimer(_ => ReportProgress());

			await GetWorkItem(connectionFactory.GetWorkItemNumber(), job, options, progress, db);
			// The engine type must be set before connecting and before the reader and writers are
			// built, since both read it.
			targetDb.EngineTypeIntermediate = job.GetEngineType();
			await targetDb.ConnectAsync();

			using var reader = await db.GetTableReaderAsync(job.SourceName,
				job.ColumnMappings.GetSourceColumnNames(),
				job.ColumnNames, job.Notes, options.GetMaxLength(),
				default);

			using var transformReader = new TransformingReader(reader, job.ColumnMappings, db, targetDb, connectionFactory.LogMessage, targetDb.EngineTypeIntermediate);
			transformReader.IsStreaming = true;
			transformReader.IsIntermediateDb = job.IsParallel();
			transformReader.ShouldTruncate = connectionFactory.CurrentDatabase?.ShouldTruncate ?? false;
			transformReader.IsTrial = job.IsIncremental;
			transformReader.WhitelistedOffsets = job.GetPartitionIds();

			// Unset, 006's default, means no external storage was chosen (it has no storage factory).
			if (targetDb.Info.StorageExternalConnInfo.StorageType is not (StorageType.Unset or StorageType.LocalStorage)) {
				var bin = new ExternalFileWriter(targetDb.Info, job.TargetName, reporter.ReserveFileSequenceAsync);
				transformReader.ExtractBlob = bin.WriteObject;
			}

			// Cleared so that verified jobs accumulate only this run's file names in OutputLabel.
			job.OutputLabel = null;
			// File indexes continue from progress.Slice. The loop ends only after a batch that did
			// not hit the row limit.
			for (var i = progress.Slice;; i++) {
				var isComplete = await ReadBatchAsync(transformReader, i);

				connectionFactory.LogTrace($"{job.SourceName}{ResourceStrings.GetString(-1948843087)}{progress.Partition}{ResourceStrings.GetString(-1948843172)}{i}{ResourceStrings.GetString(-1948843181)}{(isComplete ? string.Empty : ResourceStrings.GetString(-1948843115))}", null);

				if (isComplete) break;
			}


		} catch (Exception e) {
			result = ResultTuple.Failure(e, ResourceStrings.GetString(-1948840926));
			// Both connections get the exception, and the failure result is still reported by
			// finally.
			db.FixConnection(e, null);
			targetDb.FixConnection(e, null);
		} finally {
			
			// This runs on both success and failure: the total becomes the processed count, the
			// final status is sent and the target is disconnected.
			progress.RecordsTotal = progress.RecordsProcessed;
			progress.Result = result;
			ReportProgress(); // Final flush

			targetDb.Disconnect();

		}

		return result;

	}

	static async Task GetWorkItem(int workItemNumber, LoadRequest2 job, NameOptions options, TransferStatistics progress, IDatabase database) {
		progress.WorkItemId = workItemNumber;
		progress.BytesProcessed = 0;
		progress.RecordsProcessed = 0;

		// The source is counted only when options are not required and the slice is past zero.
		// Otherwise the job's own total is used.
		if (!options.IsRequired && progress.Slice > 0) {
			progress.RecordsTotal = await database.GetTableRecordCountAsync(job.SourceName, job.Notes, options.GetMaxLength());
		} else {
			progress.RecordsTotal = job.Options.RecordsTotal;
		}
	}

	/// <summary>
	/// The file name is the target name plus optional retry, partition and index parts, then the
	/// extension and compression extension. Index 0 gets no index part.
	/// </summary>
	static string CsvFile(LoadRequest2 job, MetaAdapter.Base.BaseDatabases.BaseFileDatabase db, int index) {
		var info = ((Meta.Database)db).Info;
		var compType = info.StorageConnInfo.StorageCompression;
		var engType = info.Type;

		// Cold Synapse output with no compression is forced to Gzip.
		if (engType.IsSynapseEngine() && job.GetStorageTemperature() == StorageTemperature.Cold && ((Meta.Database)db).Engine.Type == EngineType.Synapse && compType == StorageCompressionType.None ) {
			compType = StorageCompressionType.Gzip;
		}

		var workItem = job.Options; 

		string compExt = compType != StorageCompressionType.None ? ResourceStrings.GetString(-1948809089) + Storage.GetCompressionExtension(compType) : null;
		var slice = job.GetRetryCount() > 0 ? $"{ResourceStrings.GetString(-1948843146)}{job.GetRetryCount()}" : null;
		var partition = workItem.Partition > 0 ? $"{ResourceStrings.GetString(-1948843160)}{workItem.Partition}" : null;
		var sliceIndex = index > 0 ? ResourceStrings.GetString(-1948843165) + index.ToString(CultureInfo.InvariantCulture).PadLeft(workItem.Slices.NoOfDigits(), '0') : null;

		string fileName = Storage.GetFileName(job.TargetName, info.StorageConnInfo.SchemaInFileName) + slice + partition + sliceIndex;
		
		string ext = ResourceStrings.GetString(-1948809089) + db.Extension;

		// For Synapse the compression extension comes before the file extension; for other engines
		// it comes after.
		return fileName + (((Meta.Database)db).Engine.Type == EngineType.Synapse ? compExt + ext : ext + compExt);

	}


}
