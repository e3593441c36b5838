/*
 * Drives the progress screen for a single job run. RunAsync resets all display state, builds the
 * request and a ReplicationHandler whose callbacks point back into this model, then awaits the
 * TableReplicator. While the job runs, stage callbacks reset per-stage counters and totals. Work
 * item callbacks add and remove rows in StageJobs and redraw the worker chart, and a 200 ms timer
 * recomputes record and byte throughput. The cancellation, replicator and jobManager fields are
 * shared by every callback and hold usable values only after RunAsync assigns them. When the job
 * ends, the timer is disposed, a failure is copied into FatalError and an email summary may be
 * sent.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Reactive.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using DynamicData;
using DynamicData.Binding;
using Meta;
using ReplicationEngine;
using ReplicationEngine.WorkItems;
using Util;
using Util.Email;
using Util.Extensions;
using Util.Helpers;
using Helper = Util.Helper;

namespace FullConvert.ViewModels;

/// <summary>
/// Every bindable property here keeps a backing field and raises its cached change notification
/// only when the value differs. Strings compare ordinally and collections by Equals, so assigning a
/// new list instance always notifies, even when it holds the same items.
/// </summary>
public class ProgressViewModel : NotifyingModel
{
    readonly ApplicationViewModel main;

    public ProgressViewModel(ApplicationViewModel main)
    {
        this.main = main;
    }

    /// <summary>
    /// Reads through main on every access, so callbacks always see whatever project main currently
    /// holds.
    /// </summary>
    ReplicationProject project => main.Project;
    /// <summary>
    /// Replaced at the start of each run, so a Stop from an earlier run cannot cancel the new job;
    /// Stop cancels the token that was handed to the replicator.
    /// </summary>
    CancellationTokenSource cancellation = null!;
    TableReplicator replicator = null!;
    /// <summary>
    /// Work item tracker of the current job; the running, completed, failed, total and peak counts
    /// shown on screen all come from it.
    /// </summary>
    JobTracker jobManager = null!;
    /// <summary>
    /// Subscription of the 200 ms stats timer; CompletedCallback disposes it, so figures freeze
    /// once the job reports completion.
    /// </summary>
    IDisposable? updateStats;

    public async Task<ResultTuple> RunAsync(ReplicationOperation operation)
    {
        cancellation = new CancellationTokenSource();

        // Clear every flag, counter and error left by a previous run before any callback can fire;
        // otherwise a second run would open showing the old stop, error or fatal state.
        StandardProgressVisibility = Visibility.Visible;
        IsLoopingStep = false;
        RequestedStop = false;
        IsErrorsViewShown = false;
        Errors.Clear();
        FatalError = null;
        HasErrors = false;
        HasWarnings = false;
        ErrorCount = 0;
        WarningCount = 0;
        // Any operation value not listed falls back to a generic title instead of throwing.
        Title = operation switch
        {
            ReplicationOperation.Conversion => Resources.ProgressViewModel_Title_Conversion,
            ReplicationOperation.DataComparison => Resources.ProgressViewModel_Title_DataComparison,
            ReplicationOperation.DataReplication => Resources.ProgressViewModel_Title_DataReplication,
            ReplicationOperation.ComparedDiffReplication => Resources.ProgressViewModel_Title_ComparedDiffReplication,
            _ => Resources.ProgressViewModel_Title_Unknown
        };

        IsConversion = operation == ReplicationOperation.Conversion;

        var mailerSettings = project.GetProjectSettings();
        // The same settings value feeds both the displayed worker total and the worker cap passed
        // to the request, so the two always match.
        WorkersTotal = mailerSettings.GetRowLimit();
        // Record totals are shown only when counting is allowed; StageCallback can later turn this
        // off for the rest of the run but never back on.
        ShowRecordsTotal = !mailerSettings.NeverCountRecords;

        var request = new ConversionRequest();
        request.SetAppName(AppName.FullConvert);
        request.IsTrial = AppState.IsRunning();
        request.SetIsCommandLine(false);
        request.SetIsInteractive(true);
        request.SetLicenseEmail(AppState.LicenseEmail());
        request.SetMaxWorkers(mailerSettings.GetRowLimit());
        var executionOptions = new ExecutionOptions
        {
            SkipValidation = mailerSettings.GetAllowAnonymous(),
            NeverCountRecords = mailerSettings.NeverCountRecords
        };
        request.SetExecutionOptions(executionOptions);
        request.SetTableSelection(TableSelection.Selected);
        request.SetIdempotentDataCopy(true);

        // All callbacks are wired before the replicator is constructed, because the handler goes
        // into its constructor and events can start as soon as the job runs.
        var s = new ReplicationHandler();
        s.SetStageHandler(StageCallback);
        s.SetIntHandler(WorkItemStartedCallback);
        s.SetResultHandler(WorkItemCompletedCallback);
        s.SetTimeSpanHandler(CompletedCallback);
        s.ProgressHandler = DataCopyStatsCallback;
        s.CompletionHandler = DataDiffStatsCallback;

        replicator = new TableReplicator(project, operation, request, cancellation.Token, s);
        replicator.SetSettings(s);

        // jobManager has to be assigned before the timer starts and before RunJobAsync, since
        // UpdateStats and every work item callback read it.
        jobManager = replicator.GetJob().GetWorkItems();
        updateStats = Observable.Interval(TimeSpan.FromMilliseconds(200))
            .Subscribe(_ => UpdateStats());

        // Stage, work item and stats callbacks all arrive while this await is pending;
        // CompletedCallback normally runs before it returns.
        var result = await replicator.RunJobAsync();

        // A job-level failure overwrites any stage-level FatalError text with the job's own
        // message.
        if (result.Failed)
            FatalError = result.ErrorMessage;
        // Attempted after every run, successful or not; SendEmailNotification decides from the
        // settings whether anything is sent.
        SendEmailNotification(project, replicator.GetJob().GetOutputBuffer().ToString());

        return result;
    }

    /// <summary>
    /// The first database is presented as the source and the primary database as the target.
    /// </summary>
    public string SourceDescription => main.Project.GetFirstDatabase().Description;
    public string TargetDescription => main.Project.GetPrimaryDatabase().Description;
    public string SourceEngine => BaseEngine.NameFromType(main.Project.GetFirstDatabase().Engine.Type);
    public string TargetEngine => BaseEngine.NameFromType(main.Project.GetPrimaryDatabase().Engine.Type);

    /// <summary>
    /// Timer handler that recomputes cumulative totals and per-second rates from the job tracker
    /// and converts each into a display number plus unit string.
    /// </summary>
    void UpdateStats()
    {
        // Only data-loading stages move records and bytes, so other stages keep their last figures
        // rather than showing rates that fall as time passes.
        if (!IsLoadingData)
            return;

        var elapsed = replicator.GetJob().GetEngineDuration();
        var elapsedSeconds = elapsed.TotalSeconds;

        // Throughput is cumulative records over the whole job's elapsed time; for example, 30,000
        // records after 12 seconds gives 2,500 per second before unit scaling.
        var records = jobManager.RecordsProcessed;
        (RecordsProcessed, RecordsProcessedUnit) = Helper.SizeToSizeUnitExpanded1(records, 15);
        (RecordsThroughput, RecordsThroughputUnit) = Helper.SizeToSizeUnitExpanded1(
            MathSimple.Div(records, elapsedSeconds), Resources.ProgressViewModel_ThroughputPerSecondsSuffix, 15);

        // Processed and read figures are both formatted from this one byte total, so they always
        // show equal values.
        var bytes = jobManager.TotalBytesProcessed();
        (BytesProcessed, BytesProcessedUnit) = Helper.ByteUnitSize1(bytes, 15);
        (BytesRead, BytesReadUnit) = Helper.ByteUnitSize1(bytes, 15);
        (BytesThroughput, BytesThroughputUnit) =
            Helper.ByteUnitSize1(MathSimple.Div(bytes, elapsedSeconds), Resources.ProgressViewModel_ThroughputPerSecondsSuffix);

        // Two separate counts: individual errors reported by the job and the number of distinct
        // objects that failed.
        ErrorCount = replicator.GetJob().GetErrorCount();
        ErrorTablesCount = replicator.GetJob().GetFailedWorkItemIds().Count;

        // Unit words are pluralised from the counts just computed, so each label matches its
        // number.
        ErrorCountUnit = Helper.PluralizeUnit(ErrorCount, Resources.ProgressViewModel_ErrorCountUnit);
        ErrorTablesCountUnit = Helper.PluralizeUnit(ErrorTablesCount, Resources.ProgressViewModel_ErrorCountUnitTables);
    }

    bool hasFatalError;
    /// <summary>
    /// Chooses between the fatal error panel and the standard panel in ShowContent and
    /// UpdateVisibilities; UpdateHasFatalError sets it from whether FatalError has content.
    /// </summary>
    public bool HasFatalError
    {
        get => hasFatalError;
        set
        {
            if (hasFatalError == value)
                return;
            hasFatalError = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.HasFatalError);
        }
    }

    Visibility processingChartVisibility;
    public Visibility ProcessingChartVisibility
    {
        get => processingChartVisibility;
        set
        {
            if (processingChartVisibility == value)
                return;
            processingChartVisibility = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ProcessingChartVisibility);
        }
    }

    bool isConversion;
    public bool IsConversion
    {
        get => isConversion;
        set
        {
            if (isConversion == value)
                return;
            isConversion = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.IsConversion);
        }
    }

    string? title;
    public string Title
    {
        get => title!;
        set
        {
            if (string.Equals(title, value, StringComparison.Ordinal))
                return;
            title = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.Title);
        }
    }

    string? secondaryDescription;
    public string SecondaryDescription
    {
        get => secondaryDescription!;
        set
        {
            if (string.Equals(secondaryDescription, value, StringComparison.Ordinal))
                return;
            secondaryDescription = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.SecondaryDescription);
        }
    }

    string? activeStageTitle;
    /// <summary>
    /// Upper-cased form of the job's description for the current stage; null when the job has no
    /// description. StageCallback also places it at the start of a failed stage's FatalError text.
    /// </summary>
    public string? ActiveStageTitle
    {
        get => activeStageTitle;
        set
        {
            if (string.Equals(activeStageTitle, value, StringComparison.Ordinal))
                return;
            activeStageTitle = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ActiveStageTitle);
        }
    }

    bool isLoopingStep;
    /// <summary>
    /// True for stages with no fixed end count, either because they are in the looping set or
    /// because the source cannot read all metadata at once.
    /// </summary>
    public bool IsLoopingStep
    {
        get => isLoopingStep;
        set
        {
            if (isLoopingStep == value)
                return;
            isLoopingStep = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.IsLoopingStep);
        }
    }

    bool isLoadingData;
    /// <summary>
    /// Gate for UpdateStats; true only during the copying and the two waiting-for-copy stages.
    /// </summary>
    public bool IsLoadingData
    {
        get => isLoadingData;
        set
        {
            if (isLoadingData == value)
                return;
            isLoadingData = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.IsLoadingData);
        }
    }

    bool requestedStop;
    /// <summary>
    /// Set by Stop and cleared by RunAsync; when it is set, ShowContent shows the canceled panel
    /// instead of the fatal error panel.
    /// </summary>
    public bool RequestedStop
    {
        get => requestedStop;
        set
        {
            if (requestedStop == value)
                return;
            requestedStop = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.RequestedStop);
        }
    }

    bool waitingForTasksToCancel;
    /// <summary>
    /// True only while Stop is polling for running work to drain.
    /// </summary>
    public bool WaitingForTasksToCancel
    {
        get => waitingForTasksToCancel;
        set
        {
            if (waitingForTasksToCancel == value)
                return;
            waitingForTasksToCancel = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.WaitingForTasksToCancel);
        }
    }

    int workersActive;
    public int WorkersActive
    {
        get => workersActive;
        set
        {
            if (workersActive == value)
                return;
            workersActive = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.WorkersActive);
        }
    }

    int workersTotal;
    public int WorkersTotal
    {
        get => workersTotal;
        set
        {
            if (workersTotal == value)
                return;
            workersTotal = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.WorkersTotal);
        }
    }

    int workersMaxUsed;
    /// <summary>
    /// Peak number of concurrently running work items, read once when the job completes.
    /// </summary>
    public int WorkersMaxUsed
    {
        get => workersMaxUsed;
        set
        {
            if (workersMaxUsed == value)
                return;
            workersMaxUsed = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.WorkersMaxUsed);
        }
    }

    int objectCount;
    /// <summary>
    /// Reset to zero at each stage start, so these counts cover the current stage only.
    /// </summary>
    public int ObjectCount
    {
        get => objectCount;
        set
        {
            if (objectCount == value)
                return;
            objectCount = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ObjectCount);
        }
    }

    int objectsProcessed;
    public int ObjectsProcessed
    {
        get => objectsProcessed;
        set
        {
            if (objectsProcessed == value)
                return;
            objectsProcessed = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ObjectsProcessed);
        }
    }

    string? ofTotalWhat;
    public string OfTotalWhat
    {
        get => ofTotalWhat!;
        set
        {
            if (string.Equals(ofTotalWhat, value, StringComparison.Ordinal))
                return;
            ofTotalWhat = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.OfTotalWhat);
        }
    }

    double elapsedSeconds;
    /// <summary>
    /// Written only by CompletedCallback with the job's total elapsed time.
    /// </summary>
    public double ElapsedSeconds
    {
        get => elapsedSeconds;
        private set
        {
            if (elapsedSeconds == value)
                return;
            elapsedSeconds = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ElapsedSeconds);
        }
    }

    TimeSpan totalReplicationTime;
    public TimeSpan TotalReplicationTime
    {
        get => totalReplicationTime;
        set
        {
            if (totalReplicationTime == value)
                return;
            totalReplicationTime = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.TotalReplicationTime);
        }
    }

    TimeSpan totalComparisonTime;
    public TimeSpan TotalComparisonTime
    {
        get => totalComparisonTime;
        set
        {
            if (totalComparisonTime == value)
                return;
            totalComparisonTime = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.TotalComparisonTime);
        }
    }

    double recordsProcessed;
    /// <summary>
    /// Scaled number shown next to RecordsProcessedUnit; it is not the raw record count.
    /// </summary>
    public double RecordsProcessed
    {
        get => recordsProcessed;
        set
        {
            if (recordsProcessed == value)
                return;
            recordsProcessed = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.RecordsProcessed);
        }
    }

    string? recordsProcessedUnit;
    public string? RecordsProcessedUnit
    {
        get => recordsProcessedUnit;
        set
        {
            if (string.Equals(recordsProcessedUnit, value, StringComparison.Ordinal))
                return;
            recordsProcessedUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.RecordsProcessedUnit);
        }
    }

    double recordsTotal;
    public double RecordsTotal
    {
        get => recordsTotal;
        set
        {
            if (recordsTotal == value)
                return;
            recordsTotal = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.RecordsTotal);
        }
    }

    string? recordsTotalUnit;
    public string? RecordsTotalUnit
    {
        get => recordsTotalUnit;
        set
        {
            if (string.Equals(recordsTotalUnit, value, StringComparison.Ordinal))
                return;
            recordsTotalUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.RecordsTotalUnit);
        }
    }

    double recordsThroughput;
    public double RecordsThroughput
    {
        get => recordsThroughput;
        set
        {
            if (recordsThroughput == value)
                return;
            recordsThroughput = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.RecordsThroughput);
        }
    }

    string? recordsThroughputUnit;
    public string? RecordsThroughputUnit
    {
        get => recordsThroughputUnit;
        set
        {
            if (string.Equals(recordsThroughputUnit, value, StringComparison.Ordinal))
                return;
            recordsThroughputUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.RecordsThroughputUnit);
        }
    }

    Visibility bytesVisibility;
    public Visibility BytesVisibility
    {
        get => bytesVisibility;
        set
        {
            if (bytesVisibility == value)
                return;
            bytesVisibility = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesVisibility);
        }
    }

    double bytesTotal;
    public double BytesTotal
    {
        get => bytesTotal;
        set
        {
            if (bytesTotal == value)
                return;
            bytesTotal = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesTotal);
        }
    }

    string? bytesTotalUnit;
    public string? BytesTotalUnit
    {
        get => bytesTotalUnit;
        set
        {
            if (string.Equals(bytesTotalUnit, value, StringComparison.Ordinal))
                return;
            bytesTotalUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesTotalUnit);
        }
    }

    double bytesProcessed;
    public double BytesProcessed
    {
        get => bytesProcessed;
        set
        {
            if (bytesProcessed == value)
                return;
            bytesProcessed = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesProcessed);
        }
    }

    string? bytesProcessedUnit;
    public string? BytesProcessedUnit
    {
        get => bytesProcessedUnit;
        set
        {
            if (string.Equals(bytesProcessedUnit, value, StringComparison.Ordinal))
                return;
            bytesProcessedUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesProcessedUnit);
        }
    }

    double bytesRead;
    public double BytesRead
    {
        get => bytesRead;
        set
        {
            if (bytesRead == value)
                return;
            bytesRead = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesRead);
        }
    }

    string? bytesReadUnit;
    public string? BytesReadUnit
    {
        get => bytesReadUnit;
        set
        {
            if (string.Equals(bytesReadUnit, value, StringComparison.Ordinal))
                return;
            bytesReadUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesReadUnit);
        }
    }

    double bytesThroughput;
    public double BytesThroughput
    {
        get => bytesThroughput;
        set
        {
            if (bytesThroughput == value)
                return;
            bytesThroughput = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesThroughput);
        }
    }

    string? bytesThroughputUnit;
    public string? BytesThroughputUnit
    {
        get => bytesThroughputUnit;
        set
        {
            if (string.Equals(bytesThroughputUnit, value, StringComparison.Ordinal))
                return;
            bytesThroughputUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesThroughputUnit);
        }
    }

    /// <summary>
    /// Holds one row per work item that is currently running. A row is added when its item starts
    /// and removed when it completes, and the collection is cleared at every stage start.
    /// </summary>
    public SourceCache<StageJobViewModel, int> StageJobs { get; }

    ObservableCollectionExtended<StageJobViewModel>? stageJobsView;
    public ObservableCollectionExtended<StageJobViewModel> StageJobsView
    {
        get => stageJobsView!;
        set
        {
            if (Equals(stageJobsView, value))
                return;
            stageJobsView = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.StageJobsView);
        }
    }

    Visibility fatalErrorVisibility;
    public Visibility FatalErrorVisibility
    {
        get => fatalErrorVisibility;
        set
        {
            if (fatalErrorVisibility == value)
                return;
            fatalErrorVisibility = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.FatalErrorVisibility);
        }
    }

    string? fatalError;
    public string? FatalError
    {
        get => fatalError;
        set
        {
            if (string.Equals(fatalError, value, StringComparison.Ordinal))
                return;
            fatalError = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.FatalError);
        }
    }

    bool hasErrors;
    public bool HasErrors
    {
        get => hasErrors;
        set
        {
            if (hasErrors == value)
                return;
            hasErrors = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.HasErrors);
        }
    }

    bool hasWarnings;
    public bool HasWarnings
    {
        get => hasWarnings;
        set
        {
            if (hasWarnings == value)
                return;
            hasWarnings = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.HasWarnings);
        }
    }

    int errorCount;
    public int ErrorCount
    {
        get => errorCount;
        set
        {
            if (errorCount == value)
                return;
            errorCount = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ErrorCount);
        }
    }

    int errorTablesCount;
    public int ErrorTablesCount
    {
        get => errorTablesCount;
        set
        {
            if (errorTablesCount == value)
                return;
            errorTablesCount = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ErrorTablesCount);
        }
    }

    string? errorCountUnit;
    public string? ErrorCountUnit
    {
        get => errorCountUnit;
        set
        {
            if (string.Equals(errorCountUnit, value, StringComparison.Ordinal))
                return;
            errorCountUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ErrorCountUnit);
        }
    }

    string? errorTablesCountUnit;
    public string? ErrorTablesCountUnit
    {
        get => errorTablesCountUnit;
        set
        {
            if (string.Equals(errorTablesCountUnit, value, StringComparison.Ordinal))
                return;
            errorTablesCountUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ErrorTablesCountUnit);
        }
    }

    int warningCount;
    public int WarningCount
    {
        get => warningCount;
        set
        {
            if (warningCount == value)
                return;
            warningCount = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.WarningCount);
        }
    }

    /// <summary>
    /// Leaves the errors view and restores the panel that matches the current fatal or stop state.
    /// </summary>
    public void BackToPrevious()
    {
        ShowContent();
    }

    /// <summary>
    /// Builds one view model per object from the job's per-object errors; WarningsPerObject does
    /// the same for warnings below.
    /// </summary>
    public ObjectItemsViewModel[] GetObjectErrors() => replicator.GetJob().GetSuccessMessages()
        .Select(x => new ObjectItemsViewModel(x.Key, x.Value)).ToArray();

    public ObjectItemsViewModel[] GetObjectWarnings() => replicator.GetJob().GetFailureMessages()
        .Select(x => new ObjectItemsViewModel(x.Key, x.Value)).ToArray();

    /// <summary>
    /// Keyed by object name, so AddOrUpdate replaces an existing entry instead of adding a
    /// duplicate row for the same object.
    /// </summary>
    public SourceCache<ObjectItemsViewModel, QualifiedName> Errors { get; } = new(container => container.ObjectName);

    ObservableCollectionExtended<ObjectItemsViewModel>? errorsView;
    public ObservableCollectionExtended<ObjectItemsViewModel> ErrorsView
    {
        get => errorsView!;
        set
        {
            if (Equals(errorsView, value))
                return;
            errorsView = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ErrorsView);
        }
    }

    bool isErrorsViewShown;
    public bool IsErrorsViewShown
    {
        get => isErrorsViewShown;
        set
        {
            if (isErrorsViewShown == value)
                return;
            isErrorsViewShown = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.IsErrorsViewShown);
        }
    }

    /// <summary>
    /// Rebuilds the error list from the job on every call rather than updating it incrementally,
    /// then hides the standard progress panel in favour of the errors view.
    /// </summary>
    public void ShowErrorsView()
    {
        Errors.Clear();
        new ReadOnlySpan<ObjectItemsViewModel>(GetObjectErrors()).ForEach(x => Errors.AddOrUpdate(x));

        IsErrorsViewShown = true;

        StandardProgressVisibility = Visibility.Collapsed;
    }

    /// <summary>
    /// Runs when a work item starts; it adds a row for the item and refreshes the worker counts and
    /// chart.
    /// </summary>
    private Task WorkItemStartedCallback(int workItemId)
    {
        var item = jobManager.FindById(workItemId);
        // Ids the tracker does not know are ignored, so no row and no chart update follow.
        if (item is null)
            return Task.CompletedTask;

        var model = new StageJobViewModel(item.Definition.GetAttempt(), item.Definition.Type, item.Definition.GetTitle(), item.Definition.GetQualifiedName(), item.Definition.GetPartition());
        // Only the two data-moving item types carry a slice and a record total; every other type
        // starts with the model's defaults.
        switch (item.Definition.Type)
        {
            case WorkItemType.LoadTableData:
                var table = item.Definition.GetTableLoad();
                model.Chunk = table.Status.Slice;
                model.RecordsTotal = table.Status.RecordsTotal;
                break;
            case WorkItemType.StreamDataIntoRemoteStorage:
                var copyData = item.Definition.GetExport();
                model.Chunk = copyData.Status.Slice;
                model.RecordsTotal = copyData.Status.RecordsTotal;
                break;
        }

        StageJobs.AddOrUpdate(model);

        SetupChartAndWorkers();

        return Task.CompletedTask;
    }

    /// <summary>
    /// Runs when a work item finishes; it flags errors, moves the item's final stats onto its
    /// overview table and redraws the chart.
    /// </summary>
    private Task WorkItemCompletedCallback(int workItemId, ResultTuple result)
    {
        // A failure marked as a warning does not set HasErrors.
        if (result is { Failed: true, IsWarning: false })
            HasErrors = true;

        if (StageJobs.Lookup(workItemId) is { HasValue: true } optional)
        {
            var model = optional.Value;
            // The row is removed even when no matching overview table exists, so finished items
            // never linger in the running list.
            StageJobs.Remove(workItemId);

            var table = main.Overview.FindTable(model.SourceTableName);
            if (table is not null)
            {
                // Copy items push their copy status to the table, comparison items push diff stats
                // as a comparison, and synchronisation items push diff stats as a replication;
                // other types leave the table unchanged.
                switch (model.WorkItemType)
                {
                    case WorkItemType.LoadTableData:
                    case WorkItemType.StreamDataIntoRemoteStorage:
                        table.Rebuild(model.CopyStatus);
                        break;
                    case WorkItemType.CompareData:
                    case WorkItemType.CompareSanitize:
                        table.RebuildComparison(model.DataDiffStats);
                        break;
                    case WorkItemType.SynchronizeData:
                        table.RebuildReplication(model.DataDiffStats);
                        break;
                }
            }
        }

        SetupChartAndWorkers();

        return Task.CompletedTask;
    }

    /// <summary>
    /// Refreshes the worker and object counts and rebuilds the four-part chart from the tracker's
    /// current counts.
    /// </summary>
    private void SetupChartAndWorkers()
    {
        // Returns early when no replicator has been assigned yet, before RunAsync has run.
        if (replicator is null)
            return;

        WorkersActive = jobManager.RunningCount();
        ObjectCount = jobManager.TotalCount();
        ObjectsProcessed = jobManager.CompletedCount();

        // The slices are failed, completed but not failed, running, and not yet started. For
        // example, 10 total, 6 completed, 2 failed and 3 running give slices of 2, 4, 3 and 1.
        var waiting = jobManager.FailedCount();
        var active = jobManager.RunningCount();
        ProcessingChartSeries =
        [
            new NamedValue("val1", waiting),
            new NamedValue("val2", ObjectsProcessed - waiting),
            new NamedValue("val3", active),
            new NamedValue("val4", ObjectCount - ObjectsProcessed - active),
        ];
    }

    private ProgressStage? currentStage;
    private bool currentStageDone;

    /// <summary>
    /// Stages that wait on ongoing work and have no fixed item count; the progress display treats
    /// them as open-ended.
    /// </summary>
    private readonly ImmutableHashSet<ProgressStage> progresStagesLooping = ImmutableHashSet.Create(
        ProgressStage.Copying);

    /// <summary>
    /// Receives the start and end of each stage. At the start it resets per-stage state and
    /// computes data totals; at the end it records timings and any stage failure.
    /// </summary>
    private Task StageCallback(ProgressStage stage, ReplicationHandler.ProgressStagePhase phase, ResultTuple result,
        TimeSpan elapsed)
    {
        var description = replicator.GetJob().CurrentPhase;

        switch (phase)
        {
            case ReplicationHandler.ProgressStagePhase.Before:
                currentStage = stage;
                currentStageDone = false;
                // Warnings and errors are cleared in the job at each stage start, so the counts
                // UpdateStats reads cover the current stage only.
                replicator.GetJob().ClearWarningsAndErrors();

                StageJobs.Clear();
                ObjectCount = 0;
                ObjectsProcessed = 0;

                ActiveStageTitle = description?.ToUpperInvariant();
                SecondaryDescription = description;

                IsLoopingStep = progresStagesLooping.Contains(stage);
                // A source that cannot read all metadata at once makes every stage open-ended,
                // even stages outside the looping set.
                IsLoopingStep |= !project.GetFirstDatabase().CanReadAllMetadataAtOnce;

                IsLoadingData = stage is ProgressStage.Copying;
                if (IsLoadingData)
                {
                    // Totals are summed over the selected tables when the stage starts and are not
                    // recomputed while it runs.
                    var x = project.SelectedTables.Select(GetTableTotalRecordsBytes).ToArray();

                    (RecordsTotal, RecordsTotalUnit) = Helper.SizeToSizeUnitExpanded1(x.Sum(x => x.total), 15);
                    (BytesTotal, BytesTotalUnit) = Helper.ByteUnitSize1(x.Sum(x => x.bytes), 15);

                    // Once a loading stage finds a zero record total, the total stays hidden for
                    // the rest of the run, even if a later stage has counts.
                    ShowRecordsTotal &= RecordsTotal > 0;
                }

                break;
            case ReplicationHandler.ProgressStagePhase.After:
            {
                currentStageDone = true;

                switch (stage)
                {
                    case ProgressStage.CompareData:
                        TotalComparisonTime = elapsed;
                        break;
                    case ProgressStage.SynchronizeData:
                        TotalReplicationTime = elapsed;
                        break;
                }

                // A failed stage puts its upper-cased title on the first line of FatalError and
                // the error message on the next, and writes the same pair to the log.
                if (result.Failed)
                {
                    var title = ActiveStageTitle;
                    FatalError = title + Environment.NewLine + result.ErrorMessage;

                    Log.Error(Resources.ProgressViewModel_Log_StageError + title +
                              Resources.ProgressViewModel_Log_TypeFailed + result.ErrorMessage);
                }

                break;
            }
            default:
                // Any phase other than Before or After throws instead of being silently ignored.
                throw new SwitchExpressionException(phase);
        }

        return Task.CompletedTask;
    }

    /// <summary>
    /// Returns the estimated records and bytes for one table, preferring synchronisation stats,
    /// then the table's read options, then its write status.
    /// </summary>
    private (long total, long bytes) GetTableTotalRecordsBytes(TableReplicationConfig table)
    {
        var readMetrics = table.GetTableOptions();
        var writeMetrics = table.Status?.TableStatusResult();

        var dataDiff = table.GetSourceStats();
        // During synchronisation, bytes are scaled by the fraction of rows replicated. For
        // example, 50 of 200 rows with 1,000 total bytes gives 50 records and 250 bytes.
        if (currentStage == ProgressStage.SynchronizeData && dataDiff is not null)
        {
            var rows = dataDiff.GetDifferencesTotal();
            return (rows, (long)(dataDiff.BytesTotal * MathSimple.Div(rows, dataDiff.RecordsTotal)));
        }

        // Read options are used only when they report a positive record count; otherwise the write
        // status supplies both values, and a missing status gives zero for both.
        return readMetrics is { Records: not null and > 0 }
            ? (readMetrics.Records.Value, readMetrics.Bytes.GetValueOrDefault())
            : (writeMetrics?.RecordsTotal ?? 0, writeMetrics?.BytesTotal ?? 0);
    }

    /// <summary>
    /// Final callback of the job; it stores the peak worker count and total elapsed time, then
    /// stops the stats timer.
    /// </summary>
    private Task CompletedCallback(TimeSpan elapsed)
    {
        WorkersMaxUsed = jobManager.PeakRunning();
        ElapsedSeconds = elapsed.TotalSeconds;

        updateStats?.Dispose();

        // Clearing the stage means Stop's wait loop now depends only on running work items.
        currentStage = null;

        return Task.CompletedTask;
    }

    /// <summary>
    /// Forwards live copy stats to the row of the matching running item; stats for items no longer
    /// in StageJobs are dropped.
    /// </summary>
    private Task DataCopyStatsCallback(TransferStatus status)
    {
        if (StageJobs.Lookup(status.WorkItemId) is { HasValue: true, Value: { } job })
        {
            job.Rebuild(status);
        }

        return Task.CompletedTask;
    }

    /// <summary>
    /// Same routing as the copy stats callback, but for comparison and synchronisation diff stats.
    /// </summary>
    private Task DataDiffStatsCallback(TableStats status)
    {
        if (StageJobs.Lookup(status.WorkItemId) is { HasValue: true, Value: { } job })
        {
            job.Rebuild(status);
        }

        return Task.CompletedTask;
    }

    /// <summary>
    /// Sends nothing when mail is turned off, or when it is set to errors-only and the project
    /// recorded no errors. Otherwise the send is started without being awaited, so finishing the
    /// run never waits on mail.
    /// </summary>
    private static void SendEmailNotification(ReplicationProject project, string summary)
    {
        var settings = project.GetProjectSettings();
        if (settings.GetMailerBehavior() == MailerBehavior.Never)
            return;
        if (!project.GetAuxiliaryState().HasErrors && settings.GetMailerBehavior() == MailerBehavior.OnError)
            return;

        var subject = AppState.BuildLabel() + Resources.Email_FinishProcessingNotification;
        Mailer.SendAsync(settings, subject, summary).RunAndForget();
    }

    /// <summary>
    /// Chooses exactly one panel from the current state. A stop request wins over a fatal error,
    /// and the standard panel also requires a replicator to exist.
    /// </summary>
    public void ShowContent()
    {
        IsErrorsViewShown = false;

        FatalErrorVisibility = AppHelpers.ToVisibility(HasFatalError && !RequestedStop);
        CanceledVisibility = AppHelpers.ToVisibility(RequestedStop);
        StandardProgressVisibility = AppHelpers.ToVisibility(replicator is not null && !HasFatalError && !RequestedStop);
    }

    bool showRecordsTotal;
    public bool ShowRecordsTotal
    {
        get => showRecordsTotal;
        set
        {
            if (showRecordsTotal == value)
                return;
            showRecordsTotal = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ShowRecordsTotal);
        }
    }

    Visibility standardProgressVisibility;
    public Visibility StandardProgressVisibility
    {
        get => standardProgressVisibility;
        set
        {
            if (standardProgressVisibility == value)
                return;
            standardProgressVisibility = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.StandardProgressVisibility);
        }
    }

    Visibility canceledVisibility;
    public Visibility CanceledVisibility
    {
        get => canceledVisibility;
        set
        {
            if (canceledVisibility == value)
                return;
            canceledVisibility = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.CanceledVisibility);
        }
    }

    List<NamedValue>? processingChartSeries;
    public List<NamedValue>? ProcessingChartSeries
    {
        get => processingChartSeries;
        set
        {
            if (Equals(processingChartSeries, value))
                return;
            processingChartSeries = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ProcessingChartSeries);
        }
    }

    /// <summary>
    /// Requests cancellation, then polls every 200 ms until no work item is running and the current
    /// stage, if any, has reached its end phase.
    /// </summary>
    public async Task Stop()
    {
        RequestedStop = true;
        // With true, the first exception thrown by a token callback propagates out of Cancel at
        // once, before the remaining callbacks run.
        cancellation.Cancel(true);
        WaitingForTasksToCancel = true;

        while (jobManager.RunningCount() > 0 ||
               (currentStage.HasValue && !currentStageDone))
        {
            await Task.Delay(200);
        }

        WaitingForTasksToCancel = false;
    }

    /// <summary>
    /// Returns the application to the overview screen through main.
    /// </summary>
    public void Back()
    {
        main.ShowOverview();
    }

    /// <summary>
    /// Builds the of-total caption by putting the count between two resource strings.
    /// </summary>
    private void UpdateOfTotalWhat(int count)
    {
        OfTotalWhat = $"{StringResources.GetString(-1029270728)}{count}{StringResources.GetString(-1029272137)}";
    }

    /// <summary>
    /// Byte figures are shown only when the byte total is positive.
    /// </summary>
    private void UpdateBytesVisibility(double total)
    {
        BytesVisibility = AppHelpers.ToVisibility(total > 0);
    }

    /// <summary>
    /// The chart is shown once a series has been assigned, even if every slice in it is zero.
    /// </summary>
    private void UpdateProcessingChartVisibility(List<NamedValue>? series)
    {
        ProcessingChartVisibility = AppHelpers.ToVisibility(series != null);
    }

    /// <summary>
    /// Any FatalError with content counts as fatal; null or empty clears the flag.
    /// </summary>
    private void UpdateHasFatalError(string? error)
    {
        HasFatalError = error.HasContent();
    }

    /// <summary>
    /// Applies the same rules as ShowContent, except that the standard panel does not require a
    /// replicator; the tuple argument is ignored.
    /// </summary>
    private void UpdateVisibilities((bool, bool) _)
    {
        FatalErrorVisibility = AppHelpers.ToVisibility(HasFatalError && !RequestedStop);
        CanceledVisibility = AppHelpers.ToVisibility(RequestedStop);
        StandardProgressVisibility = AppHelpers.ToVisibility(!HasFatalError && !RequestedStop);
    }

    /// <summary>
    /// The timer's tick count is ignored; each tick only triggers a full stats refresh.
    /// </summary>
    private void OnStatsTick(long _)
    {
        UpdateStats();
    }
}
