/*
 * What a worker reports through while it carries out a work item (StoreGateway implements it):
 * items started and finished, tables created, counted or filtered, metadata read, progress and
 * messages. Each call is passed on to the ReplicationHandler or the ReplicationRunner of the run.
 */
using System;
using System.Threading.Tasks;
using Meta;

public interface IReportWriter
{
    Task ProcessRequest(CompletionEvent k);

    Task ProcessCommand(WorkItemOutcome k);

    Task NotifyCompletion(Guid k, bool v);

    Task HandleChange(ChangeNotice k);

    Task OnTableCreated(TableCreationInfo k);

    Task ResolveName(QualifiedName k);

    Task LoadTable(TableSizeSet k);

    Task ApplyFilter(ObjectReference k);

    Task ApplyMapping(MappingSpec k);

    Task<bool> CheckExists(QualifiedName tableCollectionMetadata);

    Task StartJob(TransferStatus k);

    Task StopJob(TableStats k);

    Task FlushPending();

    void OnSessionChanged(DerivedRecord envelope);

    void OnConfigChanged(AlertMessage envelope);

    void OnStateChanged(ValueRecord envelope);

    void OnProgress(ProgressInfo envelope);

    void OnError(ErrorInfo envelope);
}
