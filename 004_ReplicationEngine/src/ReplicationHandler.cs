/*
 * Implements ChangeWriter purely by forwarding. Progress, snapshot, size, start, summary and event
 * calls go to the ReplicationEvents listener. Table status, reset, reference, key range and
 * existence calls go to the MetadataSource. It keeps no state beyond these two references.
 */
using Meta;
using System;
using System.Threading.Tasks;
using FullConvertConsole;

/// <summary>
///     レプリケーションの進行状況をリスナーへ、テーブル情報をメタデータストアへ転送します。
/// </summary>
public sealed class ReplicationHandler(ReplicationEvents listener, MetadataSource process) : ChangeWriter
{
    private readonly ReplicationEvents events = listener;
    private readonly MetadataSource metadata = process;

    public Task NotifyItemCompleted(ItemKey a) => events.NotifyItemCompleted(a);
    public Task NotifyItemResultAsync(WorkItemRecord a) => events.NotifyItemResultAsync(a);

    /// <summary>
    /// Session updates are accepted and ignored.
    /// </summary>
    public Task UpdateSessionAsync(Guid a, bool b) => Task.CompletedTask;
    /// <summary>
    /// ForwardSnapshot runs synchronously before the completed task is returned.
    /// </summary>
    public Task WriteSnapshotAsync(DatabaseSnapshot a)
    {
        events.ForwardSnapshot(a);
        return Task.CompletedTask;
    }
    /// <summary>
    /// Only the record's source name and status are passed on.
    /// </summary>
    public Task WriteTableStatusAsync(TableStatusRecord a) => metadata.SetTableCreationStatus(a.SourceName, a.Status);
    public Task ResetTableAsync(QualifiedName a) => metadata.DropTable(a);
    public Task WriteTableSizesAsync(TableSizeList a) => events.ForwardExport(a);
    public Task WriteTableReferenceAsync(TableReference3 a) => metadata.ApplyWhereClauses(a);
    public Task WriteKeyRangeAsync(KeyRange a) => metadata.ApplyKeyRange(a);
    public Task<bool> ContainsTableAsync(QualifiedName a) => metadata.IsTableDroppedAsync(a);

    public Task WriteStartingAsync(TransferStatistics a) => events.NotifyStarting(a);
    public Task WriteSummaryAsync(RecordStatistics a) => events.NotifySummary(a);
    /// <summary>
    /// Completion does no work here.
    /// </summary>
    public Task CompleteAsync() => Task.CompletedTask;

    public void ForwardGkEvent(ReplicationRecord a) => events.ForwardGkEvent(a);
    public void ForwardVyEvent(ExtendedStringRecord a) => events.ForwardVyEvent(a);
    public void ForwardGfEvent(StatusRecord a) => events.ForwardGfEvent(a);
    public void DispatchAsync(TableDescriptor a) => events.DispatchAsync(a);
    public void LogDiagnostic(CompletionEvent a) => events.LogDiagnostic(a);
    public Task WriteDdlScriptAsync(DdlScript a) => metadata.ApplyDdl(a);
    public Task WriteValidationAsync(ValidationTask a) => metadata.StoreValidation(a);
    public Task<ValidationTask> RunValidationAsync(ValidationTask a) => metadata.FindValidation(a);
    public Task WriteValidationResultAsync(ValidationTask a) => metadata.ApplyValidation(a);
    public Task<ulong> ReserveFileSequenceAsync(ulong count) => Task.FromResult(metadata.ProgressTaskIdAdd(count));
}
