/*
 * The sink that work-item handlers report to. ReplicationHandler implements it by
 * forwarding progress and events to ReplicationEvents and table facts to the MetadataSource; the
 * members are the ones that class implements and the handlers call.
 */
using System;
using System.Threading.Tasks;
using Meta;
using FullConvertConsole;

public interface ChangeWriter
{
    Task NotifyItemCompleted(ItemKey a);
    Task NotifyItemResultAsync(WorkItemRecord a);
    Task UpdateSessionAsync(Guid a, bool b);
    Task WriteSnapshotAsync(DatabaseSnapshot a);
    Task WriteTableStatusAsync(TableStatusRecord a);
    Task ResetTableAsync(QualifiedName a);
    Task WriteTableSizesAsync(TableSizeList a);
    Task WriteTableReferenceAsync(TableReference3 a);
    Task WriteKeyRangeAsync(KeyRange a);
    Task<bool> ContainsTableAsync(QualifiedName a);
    Task WriteStartingAsync(TransferStatistics a);
    Task WriteSummaryAsync(RecordStatistics a);
    Task CompleteAsync();
    void ForwardGkEvent(ReplicationRecord a);
    void ForwardVyEvent(ExtendedStringRecord a);
    void ForwardGfEvent(StatusRecord a);
    void DispatchAsync(TableDescriptor a);
    void LogDiagnostic(CompletionEvent a);
    Task WriteDdlScriptAsync(DdlScript a);
    Task WriteValidationAsync(ValidationTask a);
    Task<ValidationTask> RunValidationAsync(ValidationTask a);
    Task WriteValidationResultAsync(ValidationTask a);
    /// <summary>
    /// Reserves a block of count consecutive file numbers and returns the first.
    /// </summary>
    Task<ulong> ReserveFileSequenceAsync(ulong count);
}
