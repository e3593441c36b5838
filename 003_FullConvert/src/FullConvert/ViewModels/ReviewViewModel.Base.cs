/*
 * Backs the review screen shown after a conversion run. Rebuild takes the run's elapsed time,
 * worker count, cancel and fatal flags and the error and warning lists, fills the bindable totals,
 * throughput figures, success chart and log availability, and ends on the general view. Three
 * DynamicData source caches (Tables, Errors, Warnings) are wired once in the constructor to
 * observable collections the view binds to, so later code only clears and refills the caches. The
 * run's full error and warning lists are kept in sorted arrays, and ShowErrors or ShowWarnings
 * copy all of them, or one table's share, into the caches. SetupContent is the single place that
 * turns the current ContentType into the view flags and remembers the previous one for
 * BackToPrevious.
 */
#region

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using DynamicData;
using DynamicData.Binding;
using Meta;
using ReplicationEngine;
using static Util.Extensions.ReadOnlySpanExtensions;
using static Util.Extensions.StringExtensions;
using static Util.Extensions.TimeSpanExtensions;
using static Util.Helper;
using static Util.Helpers.MathSimple;

#endregion

// ReSharper disable InconsistentNaming


// ReSharper disable once CheckNamespace
namespace FullConvert.ViewModels;

/// <summary>
/// Abstract base that derived review screens extend through the virtual Rebuild, UnloadData and
/// CreatePredicate members. Every bindable property raises a change notice only when its value
/// really changes, using the cached event args.
/// </summary>
public abstract class BaseReviewViewModel : NotifyingModel
{
    /// <summary>
    /// Application-level view model; it supplies the overview (table lookup, target browsing),
    /// navigation back to the overview and the busy indicator.
    /// </summary>
    protected ApplicationViewModel _main;

    /// <summary>
    /// Project of the last run; it stays null until Rebuild assigns it, and every log opener and
    /// Rebuild's statistics read it, so those openers need Rebuild to have run first.
    /// </summary>
    protected ReplicationProject _project;

    protected BaseReviewViewModel(ApplicationViewModel main)
    {
        _main = main;

        // Tables selected for the run flow from the Tables cache through the overridable
        // CreatePredicate filter into TablesView, kept sorted by lower-cased name. The returned
        // subscription is discarded, so the pipeline lives as long as this object.
        Tables.Connect()
              .Filter(CreatePredicate)
              .SortAndBind(TablesView, SortExpressionComparer<ProjectTableViewModel>.Ascending(x => x.NameLowercased))
              .DisposeMany()
              .Subscribe();

        // Errors are bound without sorting; the order the view sees comes from errorsAll, which
        // Rebuild sorts by object name before ShowErrors copies it in.
        Errors.Connect()
              .Bind(ErrorsView)
              .DisposeMany()
              .Subscribe();

        // Same pipeline as the Errors one, feeding WarningsView from the Warnings cache.
        Warnings.Connect()
                .Bind(WarningsView)
                .DisposeMany()
                .Subscribe();
    }

    #region Active

    /// <summary>
    /// Table whose details are shown; the view sets it through SelectActiveTable and UnloadData
    /// clears it.
    /// </summary>
    private ProjectTableViewModel? _activeTable;

    public ProjectTableViewModel? ActiveTable
    {
        get => _activeTable;
        set
        {
            if (Equals(_activeTable, value)) {
                return;
            }

            _activeTable = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ActiveTable);
        }
    }

    /// <summary>
    /// Rebuild sets this from AppState.IsRunning() on every run.
    /// </summary>
    private bool _isTrial;

    public bool IsTrial
    {
        get => _isTrial;
        set
        {
            if (_isTrial == value) {
                return;
            }

            _isTrial = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.IsTrial);
        }
    }

    /// <summary>
    /// False when the run was canceled or hit a fatal error; only Rebuild sets it.
    /// </summary>
    private bool _canShowContent;

    public bool CanShowContent
    {
        get => _canShowContent;
        private set
        {
            if (_canShowContent == value) {
                return;
            }

            _canShowContent = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.CanShowContent);
        }
    }

    /// <summary>
    /// The five IsContent flags have private setters and are only written by SetupContent, which
    /// makes at most one of them true (none for ContentType.None).
    /// </summary>
    private bool _isContentGeneral;

    public bool IsContentGeneral
    {
        get => _isContentGeneral;
        private set
        {
            if (_isContentGeneral == value) {
                return;
            }

            _isContentGeneral = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.IsContentGeneral);
        }
    }

    private bool _isContentDetails;

    public bool IsContentDetails
    {
        get => _isContentDetails;
        private set
        {
            if (_isContentDetails == value) {
                return;
            }

            _isContentDetails = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.IsContentDetails);
        }
    }

    private bool _isContentDiff;

    public bool IsContentDiff
    {
        get => _isContentDiff;
        private set
        {
            if (_isContentDiff == value) {
                return;
            }

            _isContentDiff = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.IsContentDiff);
        }
    }

    private bool _isContentErrors;

    public bool IsContentErrors
    {
        get => _isContentErrors;
        private set
        {
            if (_isContentErrors == value) {
                return;
            }

            _isContentErrors = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.IsContentErrors);
        }
    }

    private bool _isContentWarnings;

    public bool IsContentWarnings
    {
        get => _isContentWarnings;
        private set
        {
            if (_isContentWarnings == value) {
                return;
            }

            _isContentWarnings = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.IsContentWarnings);
        }
    }

    /// <summary>
    /// True for the Diff, Errors and Warnings views, which offer a step back to where they were
    /// opened from; false for General and Details.
    /// </summary>
    private bool _showBackPrevious;

    public bool ShowBackPrevious
    {
        get => _showBackPrevious;
        private set
        {
            if (_showBackPrevious == value) {
                return;
            }

            _showBackPrevious = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ShowBackPrevious);
        }
    }

    #endregion

    #region Content

    /// <summary>
    /// None is the starting value of both contentType and previousContentType until SetupContent
    /// first runs.
    /// </summary>
    protected enum ContentType
    {
        None,
        General,
        Details,
        Diff,
        Errors,
        Warnings
    }

    private ContentType contentType;

    private ContentType previousContentType;

    /// <summary>
    /// Records the outgoing type before switching, so exactly one step of history is kept. Example:
    /// from General, ShowErrors leaves previous as General and current as Errors. Calling it twice
    /// with the same type makes previous equal to current.
    /// </summary>
    protected void SetupContent(ContentType type)
    {
        previousContentType = contentType;
        contentType         = type;

        IsContentGeneral  = contentType is ContentType.General;
        IsContentDetails  = contentType is ContentType.Details;
        IsContentDiff     = contentType is ContentType.Diff;
        IsContentErrors   = contentType is ContentType.Errors;
        IsContentWarnings = contentType is ContentType.Warnings;

        // Derived from the flags just set, so it must stay after them.
        ShowBackPrevious = !IsContentGeneral && !IsContentDetails;
    }

    /// <summary>
    /// Navigates to the overview first, then clears the active table and resets to the general view
    /// so the screen reopens on the summary.
    /// </summary>
    public void Back()
    {
        _main.ShowOverview();

        UnloadData();
        ShowContent(true);
    }

    /// <summary>
    /// Only General or Details can be restored: any other previous type (Diff, Errors, Warnings,
    /// None) lands on Details. Example: Details, then Errors, then BackToPrevious gives Details;
    /// General, then Errors, then Warnings has Errors as previous, so it also gives Details.
    /// </summary>
    public void BackToPrevious()
    {
        ShowContent(previousContentType is ContentType.General);
    }

    /// <summary>
    /// Entry point for the view's summary and detail tabs; it always routes through SetupContent so
    /// history and flags stay in step.
    /// </summary>
    public void ShowContent(bool isGeneral)
    {
        SetupContent(isGeneral ? ContentType.General : ContentType.Details);
    }

    /// <summary>
    /// Drops the active table before handing control to the overview's target browser; the returned
    /// task is that browse's own task.
    /// </summary>
    public Task ShowBrowseTargetDb()
    {
        UnloadData();

        return _main.Overview.BrowseTargetAsync();
    }

    /// <summary>
    /// Suspending ErrorsView batches the clear and refill into one update for the view instead of
    /// one notice per item. Because the cache is keyed by object name, entries that share a name
    /// overwrite each other and the last one stays.
    /// </summary>
    public void ShowErrors()
    {
        using ( ErrorsView.SuspendNotifications() ) {
            Errors.Clear();
            Errors.AddOrUpdate(errorsAll);

            SetupContent(ContentType.Errors);
        }
    }

    /// <summary>
    /// Keeps entries whose ObjectName equals the table's Name; if none match, the Errors view still
    /// opens, showing an empty list.
    /// </summary>
    public void ShowErrors(ProjectTableViewModel table)
    {
        using ( ErrorsView.SuspendNotifications() ) {
            Errors.Clear();
            Errors.AddOrUpdate(errorsAll.Where(x => x.ObjectName.Equals(table.Name)));

            SetupContent(ContentType.Errors);
        }
    }

    /// <summary>
    /// Mirror of ShowErrors for the warnings list, with the same batching and per-name keying.
    /// </summary>
    public void ShowWarnings()
    {
        using ( WarningsView.SuspendNotifications() ) {
            Warnings.Clear();
            Warnings.AddOrUpdate(warningsAll);

            SetupContent(ContentType.Warnings);
        }
    }

    /// <summary>
    /// Same per-table filter as ShowErrors(table), applied to warningsAll.
    /// </summary>
    public void ShowWarnings(ProjectTableViewModel table)
    {
        using ( WarningsView.SuspendNotifications() ) {
            Warnings.Clear();
            Warnings.AddOrUpdate(warningsAll.Where(x => x.ObjectName.Equals(table.Name)));

            SetupContent(ContentType.Warnings);
        }
    }

    /// <summary>
    /// The base version only clears ActiveTable; Back, ShowBrowseTargetDb and Rebuild call it
    /// before changing what the screen shows.
    /// </summary>
    public virtual void UnloadData()
    {
        ActiveTable = null;
    }

    #endregion

    #region Contents -> When status is ok

    #region General

    private int _maxWorkers;

    public int MaxWorkers
    {
        get => _maxWorkers;
        set
        {
            if (_maxWorkers == value) {
                return;
            }

            _maxWorkers = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.MaxWorkers);
        }
    }

    /// <summary>
    /// Humanized elapsed time of the run; declared null! because Rebuild fills it, and string
    /// properties compare ordinally so only a real text change notifies.
    /// </summary>
    private string _totalTime = null!;

    public string TotalTime
    {
        get => _totalTime;
        set
        {
            if (string.Equals(_totalTime, value, StringComparison.Ordinal)) {
                return;
            }

            _totalTime = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.TotalTime);
        }
    }

    /// <summary>
    /// Total table count from the project's auxiliary state, not the number of items in the Tables
    /// cache.
    /// </summary>
    private int _selectedTables;

    public int SelectedTables
    {
        get => _selectedTables;
        set
        {
            if (_selectedTables == value) {
                return;
            }

            _selectedTables = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.SelectedTables);
        }
    }

    private string _selectedTablesUnit = null!;

    public string SelectedTablesUnit
    {
        get => _selectedTablesUnit;
        set
        {
            if (string.Equals(_selectedTablesUnit, value, StringComparison.Ordinal)) {
                return;
            }

            _selectedTablesUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.SelectedTablesUnit);
        }
    }

    /// <summary>
    /// Two slices, failed then successful tables; Rebuild assigns a new list each time, so the
    /// reference check lets every rebuild notify.
    /// </summary>
    private List<NamedValue>? _successChartSeries;

    public List<NamedValue>? SuccessChartSeries
    {
        get => _successChartSeries;
        set
        {
            if (Equals(_successChartSeries, value)) {
                return;
            }

            _successChartSeries = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.SuccessChartSeries);
        }
    }

    /// <summary>
    /// Whole percent of tables that succeeded, set at the end of Rebuild.
    /// </summary>
    private int _successPercentage;

    public int SuccessPercentage
    {
        get => _successPercentage;
        set
        {
            if (_successPercentage == value) {
                return;
            }

            _successPercentage = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.SuccessPercentage);
        }
    }

    /// <summary>
    /// Raw record count; RecordCountAmount and RecordCountAmountUnit hold the scaled display pair
    /// produced by SizeToSizeUnitExpanded1.
    /// </summary>
    private long _recordCount;

    public long RecordCount
    {
        get => _recordCount;
        set
        {
            if (_recordCount == value) {
                return;
            }

            _recordCount = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.RecordCount);
        }
    }

    private double _recordCountAmount;

    public double RecordCountAmount
    {
        get => _recordCountAmount;
        set
        {
            if (_recordCountAmount == value) {
                return;
            }

            _recordCountAmount = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.RecordCountAmount);
        }
    }

    private string _recordCountAmountUnit = null!;

    public string RecordCountAmountUnit
    {
        get => _recordCountAmountUnit;
        set
        {
            if (string.Equals(_recordCountAmountUnit, value, StringComparison.Ordinal)) {
                return;
            }

            _recordCountAmountUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.RecordCountAmountUnit);
        }
    }

    /// <summary>
    /// Records per second of data-copy time, rounded before it is scaled into this value and its
    /// unit.
    /// </summary>
    private double _recordsThroughput;

    public double RecordsThroughput
    {
        get => _recordsThroughput;
        set
        {
            if (_recordsThroughput == value) {
                return;
            }

            _recordsThroughput = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.RecordsThroughput);
        }
    }

    private string _recordsThroughputUnit = null!;

    public string RecordsThroughputUnit
    {
        get => _recordsThroughputUnit;
        set
        {
            if (string.Equals(_recordsThroughputUnit, value, StringComparison.Ordinal)) {
                return;
            }

            _recordsThroughputUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.RecordsThroughputUnit);
        }
    }

    /// <summary>
    /// Raw byte statistic; the Amount and Unit pair below is its scaled form from ByteUnitSize1.
    /// </summary>
    private long _bytesProcessed;

    public long BytesProcessed
    {
        get => _bytesProcessed;
        set
        {
            if (_bytesProcessed == value) {
                return;
            }

            _bytesProcessed = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesProcessed);
        }
    }

    private double _bytesProcessedAmount;

    public double BytesProcessedAmount
    {
        get => _bytesProcessedAmount;
        set
        {
            if (_bytesProcessedAmount == value) {
                return;
            }

            _bytesProcessedAmount = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesProcessedAmount);
        }
    }

    private string _bytesProcessedAmountUnit = null!;

    public string BytesProcessedAmountUnit
    {
        get => _bytesProcessedAmountUnit;
        set
        {
            if (string.Equals(_bytesProcessedAmountUnit, value, StringComparison.Ordinal)) {
                return;
            }

            _bytesProcessedAmountUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesProcessedAmountUnit);
        }
    }

    /// <summary>
    /// Rebuild fills this from the same bytes-processed statistic as BytesProcessed.
    /// </summary>
    private long _bytesRead;

    public long BytesRead
    {
        get => _bytesRead;
        set
        {
            if (_bytesRead == value) {
                return;
            }

            _bytesRead = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesRead);
        }
    }

    /// <summary>
    /// Bytes per second of data-copy time, rounded before scaling, paired with BytesThroughputUnit.
    /// </summary>
    private double _bytesThroughput;

    public double BytesThroughput
    {
        get => _bytesThroughput;
        set
        {
            if (_bytesThroughput == value) {
                return;
            }

            _bytesThroughput = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesThroughput);
        }
    }

    private string _bytesThroughputUnit = null!;

    public string BytesThroughputUnit
    {
        get => _bytesThroughputUnit;
        set
        {
            if (string.Equals(_bytesThroughputUnit, value, StringComparison.Ordinal)) {
                return;
            }

            _bytesThroughputUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.BytesThroughputUnit);
        }
    }

    #endregion

    #region Details

    /// <summary>
    /// Target of the constructor's Tables pipeline; assigning a new collection here would leave
    /// that binding feeding the old instance.
    /// </summary>
    private ObservableCollectionExtended<ProjectTableViewModel> _tablesView = new();

    public ObservableCollectionExtended<ProjectTableViewModel> TablesView
    {
        get => _tablesView;
        set
        {
            if (Equals(_tablesView, value)) {
                return;
            }

            _tablesView = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.TablesView);
        }
    }

    /// <summary>
    /// Called from the view with a row's data context; the hard cast throws InvalidCastException
    /// for any other type.
    /// </summary>
    public void SelectActiveTable(object dataContext)
    {
        ActiveTable = (ProjectTableViewModel)dataContext;
    }

    /// <summary>
    /// Filter applied to tables entering the Tables pipeline; the base version accepts every table.
    /// </summary>
    protected virtual bool CreatePredicate(ProjectTableViewModel table)
    {
        return true;
    }

    /// <summary>
    /// Keyed by QualifiedName, so each table name appears at most once.
    /// </summary>
    public SourceCache<ProjectTableViewModel, QualifiedName> Tables { get; } = new(x => x.Name);

    #endregion

    #region Errors

    /// <summary>
    /// Full error list from the last Rebuild, sorted by object name; the Errors cache holds only
    /// the slice currently shown.
    /// </summary>
    private ObjectItemsViewModel[] errorsAll = Array.Empty<ObjectItemsViewModel>();

    private ObservableCollectionExtended<ObjectItemsViewModel> _errorsView = new();

    public ObservableCollectionExtended<ObjectItemsViewModel> ErrorsView
    {
        get => _errorsView;
        set
        {
            if (Equals(_errorsView, value)) {
                return;
            }

            _errorsView = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ErrorsView);
        }
    }

    /// <summary>
    /// Keyed by ObjectName, which is what collapses same-named entries when ShowErrors refills it.
    /// </summary>
    public SourceCache<ObjectItemsViewModel, QualifiedName> Errors { get; } = new(x => x.ObjectName);

    #endregion

    #region Warnings

    /// <summary>
    /// Full warning list from the last Rebuild, sorted by object name, from which ShowWarnings
    /// takes its slice.
    /// </summary>
    private ObjectItemsViewModel[] warningsAll = Array.Empty<ObjectItemsViewModel>();

    private ObservableCollectionExtended<ObjectItemsViewModel> _warningsView = new();

    public ObservableCollectionExtended<ObjectItemsViewModel> WarningsView
    {
        get => _warningsView;
        set
        {
            if (Equals(_warningsView, value)) {
                return;
            }

            _warningsView = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.WarningsView);
        }
    }

    public SourceCache<ObjectItemsViewModel, QualifiedName> Warnings { get; } = new(x => x.ObjectName);

    #endregion

    #endregion

    #region Contents -> When status is has errors or has warnings

    #region General

    /// <summary>
    /// Count of distinct Items arrays across the error entries; arrays use default equality, so
    /// distinct here means distinct references.
    /// </summary>
    protected int uniqueErrors;

    private bool _hasFatalError;

    public bool HasFatalError
    {
        get => _hasFatalError;
        set
        {
            if (_hasFatalError == value) {
                return;
            }

            _hasFatalError = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.HasFatalError);
        }
    }

    private int _warningCount;

    /// <summary>
    /// Its setter also notifies HasWarnings, HasErrorsOrWarnings, HasErrorsAndWarnings and
    /// WarningCountText, since those are computed from this count and have no setters of their own.
    /// </summary>
    public int WarningCount
    {
        get => _warningCount;
        set
        {
            if (_warningCount == value) {
                return;
            }

            _warningCount = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.HasWarnings);
            NotifyPropertyChanged(PropertyChangedArgsCache.HasErrorsOrWarnings);
            NotifyPropertyChanged(PropertyChangedArgsCache.HasErrorsAndWarnings);
            NotifyPropertyChanged(PropertyChangedArgsCache.WarningCountText);
            NotifyPropertyChanged(PropertyChangedArgsCache.WarningCount);
        }
    }

    private int _errorCount;

    /// <summary>
    /// Like WarningCount, it raises notices for every computed property that reads it.
    /// </summary>
    public int ErrorCount
    {
        get => _errorCount;
        set
        {
            if (_errorCount == value) {
                return;
            }

            _errorCount = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.HasErrors);
            NotifyPropertyChanged(PropertyChangedArgsCache.HasErrorsOrWarnings);
            NotifyPropertyChanged(PropertyChangedArgsCache.HasErrorsAndWarnings);
            NotifyPropertyChanged(PropertyChangedArgsCache.ErrorCountText);
            NotifyPropertyChanged(PropertyChangedArgsCache.ErrorCount);
        }
    }

    public bool HasWarnings => WarningCount > 0;

    public bool HasErrors => ErrorCount > 0;

    public bool HasErrorsOrWarnings => HasErrors || HasWarnings;

    public bool HasErrorsAndWarnings => HasErrors && HasWarnings;

    /// <summary>
    /// Pluralize combines the count with a resource string; the text changes whenever WarningCount
    /// does.
    /// </summary>
    public string WarningCountText => Pluralize(WarningCount, StringResources.GetString(-1029267755));

    public string ErrorCountText => Pluralize(ErrorCount, StringResources.GetString(-1029258437));

    /// <summary>
    /// Tables counted as fine: total tables minus tables named in the error list.
    /// </summary>
    private int _okTableAmount;

    public int OkTableAmount
    {
        get => _okTableAmount;
        set
        {
            if (_okTableAmount == value) {
                return;
            }

            _okTableAmount = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.OkTableAmount);
        }
    }

    private string _okTableAmountUnit = null!;

    public string OkTableAmountUnit
    {
        get => _okTableAmountUnit;
        set
        {
            if (string.Equals(_okTableAmountUnit, value, StringComparison.Ordinal)) {
                return;
            }

            _okTableAmountUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.OkTableAmountUnit);
        }
    }

    /// <summary>
    /// Number of distinct non-empty table names found in the error list.
    /// </summary>
    private int _erroredTableAmount;

    public int ErroredTableAmount
    {
        get => _erroredTableAmount;
        set
        {
            if (_erroredTableAmount == value) {
                return;
            }

            _erroredTableAmount = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ErroredTableAmount);
        }
    }

    private string _erroredTableAmountUnit = null!;

    public string ErroredTableAmountUnit
    {
        get => _erroredTableAmountUnit;
        set
        {
            if (string.Equals(_erroredTableAmountUnit, value, StringComparison.Ordinal)) {
                return;
            }

            _erroredTableAmountUnit = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ErroredTableAmountUnit);
        }
    }

    #endregion

    #region Logs

    /// <summary>
    /// True if any log file exists; Rebuild derives it from the individual Using flags.
    /// </summary>
    private bool _usingLogs;

    public bool UsingLogs
    {
        get => _usingLogs;
        set
        {
            if (_usingLogs == value) {
                return;
            }

            _usingLogs = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.UsingLogs);
        }
    }

    private bool _logsExpanded;

    public bool LogsExpanded
    {
        get => _logsExpanded;
        set
        {
            if (_logsExpanded == value) {
                return;
            }

            _logsExpanded = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.LogsExpanded);
        }
    }

    private bool _usingSummaryLog;

    public bool UsingSummaryLog
    {
        get => _usingSummaryLog;
        set
        {
            if (_usingSummaryLog == value) {
                return;
            }

            _usingSummaryLog = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.UsingSummaryLog);
        }
    }

    private bool _usingErrorLog;

    public bool UsingErrorLog
    {
        get => _usingErrorLog;
        set
        {
            if (_usingErrorLog == value) {
                return;
            }

            _usingErrorLog = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.UsingErrorLog);
        }
    }

    private bool _usingSqlLog;

    public bool UsingSqlLog
    {
        get => _usingSqlLog;
        set
        {
            if (_usingSqlLog == value) {
                return;
            }

            _usingSqlLog = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.UsingSqlLog);
        }
    }

    private bool _usingErrorSqlLog;

    public bool UsingErrorSqlLog
    {
        get => _usingErrorSqlLog;
        set
        {
            if (_usingErrorSqlLog == value) {
                return;
            }

            _usingErrorSqlLog = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.UsingErrorSqlLog);
        }
    }

    private bool _usingJsonLog;

    public bool UsingJsonLog
    {
        get => _usingJsonLog;
        set
        {
            if (_usingJsonLog == value) {
                return;
            }

            _usingJsonLog = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.UsingJsonLog);
        }
    }

    private bool _usingWarningLog;

    public bool UsingWarningLog
    {
        get => _usingWarningLog;
        set
        {
            if (_usingWarningLog == value) {
                return;
            }

            _usingWarningLog = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.UsingWarningLog);
        }
    }

    private bool _usingDiffLog;

    public bool UsingDiffLog
    {
        get => _usingDiffLog;
        set
        {
            if (_usingDiffLog == value) {
                return;
            }

            _usingDiffLog = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.UsingDiffLog);
        }
    }

    private string _warningLogSizeInfo = null!;

    public string WarningLogSizeInfo
    {
        get => _warningLogSizeInfo;
        set
        {
            if (string.Equals(_warningLogSizeInfo, value, StringComparison.Ordinal)) {
                return;
            }

            _warningLogSizeInfo = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.WarningLogSizeInfo);
        }
    }

    private string _jsonLogSizeInfo = null!;

    public string JsonLogSizeInfo
    {
        get => _jsonLogSizeInfo;
        set
        {
            if (string.Equals(_jsonLogSizeInfo, value, StringComparison.Ordinal)) {
                return;
            }

            _jsonLogSizeInfo = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.JsonLogSizeInfo);
        }
    }

    private string _errorSqlLogSizeInfo = null!;

    public string ErrorSqlLogSizeInfo
    {
        get => _errorSqlLogSizeInfo;
        set
        {
            if (string.Equals(_errorSqlLogSizeInfo, value, StringComparison.Ordinal)) {
                return;
            }

            _errorSqlLogSizeInfo = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ErrorSqlLogSizeInfo);
        }
    }

    private string _sqlLogSizeInfo = null!;

    public string SqlLogSizeInfo
    {
        get => _sqlLogSizeInfo;
        set
        {
            if (string.Equals(_sqlLogSizeInfo, value, StringComparison.Ordinal)) {
                return;
            }

            _sqlLogSizeInfo = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.SqlLogSizeInfo);
        }
    }

    private string _errorLogSizeInfo = null!;

    public string ErrorLogSizeInfo
    {
        get => _errorLogSizeInfo;
        set
        {
            if (string.Equals(_errorLogSizeInfo, value, StringComparison.Ordinal)) {
                return;
            }

            _errorLogSizeInfo = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.ErrorLogSizeInfo);
        }
    }

    private string _summaryLogSizeInfo = null!;

    public string SummaryLogSizeInfo
    {
        get => _summaryLogSizeInfo;
        set
        {
            if (string.Equals(_summaryLogSizeInfo, value, StringComparison.Ordinal)) {
                return;
            }

            _summaryLogSizeInfo = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.SummaryLogSizeInfo);
        }
    }

    private string _diffLogSizeInfo = null!;

    public string DiffLogSizeInfo
    {
        get => _diffLogSizeInfo;
        set
        {
            if (string.Equals(_diffLogSizeInfo, value, StringComparison.Ordinal)) {
                return;
            }

            _diffLogSizeInfo = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.DiffLogSizeInfo);
        }
    }

    /// <summary>
    /// Returns one resource string wrapped around the combined byte-size text when the path is
    /// non-empty and the file size is positive; an empty path or a zero-size file gets a different
    /// fixed resource string.
    /// </summary>
    private static string LogSizeInfo(string logPath)
    {
        return logPath.HasContent() && logPath.GetFileSize() > 0
                   ? StringResources.GetString(-1029244031) + ByteUnitSizeCombined(logPath.GetFileSize()) + StringResources.GetString(-1029243975)
                   : StringResources.GetString(-1029267765);
    }

    /// <summary>
    /// Opens the log section; Rebuild collapses it again for each new run.
    /// </summary>
    public void ExpandLogs()
    {
        LogsExpanded = true;
    }

    /// <summary>
    /// Each opener asks the project settings for the path at call time, so it uses the project
    /// stored by the last Rebuild.
    /// </summary>
    public void OpenSummaryLog()
    {
        OpenLogFile(_project.GetProjectSettings().GetConflictTable());
    }

    public void OpenErrorLog()
    {
        OpenLogFile(_project.GetProjectSettings().GetDeltaTable());
    }

    public void OpenSqlLog()
    {
        OpenLogFile(_project.GetProjectSettings().GetStateTable());
    }

    public void OpenErrorSqlLog()
    {
        OpenLogFile(_project.GetProjectSettings().GetHistoryTable());
    }

    public void OpenJsonLog()
    {
        OpenLogFile(_project.GetProjectSettings().GetMetaTable());
    }

    public void OpenWarningLog()
    {
        OpenLogFile(_project.GetProjectSettings().GetErrorTable());
    }

    /// <summary>
    /// Passes the path to the OpenFile string extension.
    /// </summary>
    private static void OpenLogFile(string logPath)
    {
        logPath.OpenFile();
    }

    #endregion

    #endregion

    /// <summary>
    /// Clears the active table and collapses the logs first so nothing from the previous run stays
    /// visible, and stores the project before any statistics are read from it.
    /// </summary>
    public virtual void Rebuild(
        ReplicationProject projectIn, double elapsedSeconds, int maxWorkerCount, bool canceled, bool hasFatalError,
        ObjectItemsViewModel[] errors, ObjectItemsViewModel[] warnings
    )
    {
        UnloadData();
        LogsExpanded = false;
        IsTrial      = AppState.IsRunning();
        _project     = projectIn;

        HasFatalError = hasFatalError;

        // Content is only offered when the run neither was canceled nor failed fatally.
        CanShowContent = !canceled && !HasFatalError;

        TotalTime = TimeSpan.FromSeconds(elapsedSeconds).Humanize();

        // OBJECT ITEMS

        QualifiedName[] tableNamesWithErrors;
        QualifiedName[] tableNamesWithWarnings;

        // Both views are suspended while the error and warning data is reloaded, so each view sees
        // one update.
        using ( ErrorsView.SuspendNotifications() ) {
            using ( WarningsView.SuspendNotifications() ) {
                // The caches are emptied but not refilled here; they only get entries when
                // ShowErrors or ShowWarnings runs.
                Errors.Clear();
                Warnings.Clear();

                // Sorted copies keep the full lists in name order for later ShowErrors and
                // ShowWarnings calls.
                errorsAll   = errors.OrderBy(x => x.ObjectName).ToArray();
                warningsAll = warnings.OrderBy(x => x.ObjectName).ToArray();

                // Counts individual items, not entries: two entries holding 3 and 2 items give an
                // ErrorCount of 5.
                ErrorCount   = errors.Sum(x => x.Items.Length);
                WarningCount = warnings.Sum(x => x.Items.Length);

                // Set 'HasErrors' or 'HasWarnings' to tables

                uniqueErrors = errors.Select(x => x.Items).Distinct().Count();
                
                // Entries with an empty object name still count toward ErrorCount but are tied to
                // no table. Example: entries for A, A and an empty name yield the single name A.
                tableNamesWithErrors = errors.Where(x => !x.ObjectName.IsEmpty()).Select(x => x.ObjectName).Distinct().ToArray();
                tableNamesWithWarnings = warnings.Where(x => !x.ObjectName.IsEmpty()).Select(x => x.ObjectName).Distinct().ToArray();

                // Marks the overview's table view models; names the overview cannot find are
                // skipped. These flags are only ever set to true here.
                tableNamesWithErrors.ForEach(x =>
                {
                    var t = _main.Overview.FindTable(x);
                    if (t is not null) t.HasRunErrors = true;
                });

                tableNamesWithWarnings.ForEach(x =>
                {
                    var t = _main.Overview.FindTable(x);
                    if (t is not null) t.HasRunWarnings = true;
                });
            }
        }

        // OVERVIEW

        using ( TablesView.SuspendNotifications() ) {
            // Refills the cache with the overview's tables whose Selected flag is on, under one
            // suspended TablesView update.
            Tables.Clear();
            Tables.AddOrUpdate(_main.Overview.Tables.Items.Where(table => table.Selected));

            // Auxiliary run statistics supply the table count, copy time and record and byte
            // totals.
            var stats = _project.GetAuxiliaryState();

            MaxWorkers     = maxWorkerCount;
            SelectedTables = stats.GetTotalTableCount();

            SelectedTablesUnit = PluralizeUnit(SelectedTables, StringResources.GetString(-1029261199));

            TotalTime = TimeSpan.FromSeconds(elapsedSeconds).Humanize();

            // PROCESS
            {
                // Copy time, not the whole elapsed time, is the divisor for both record and byte
                // throughput.
                var timeSeconds = stats.DataCopyTime.TotalSeconds;

                RecordCount = stats.RecordsProcessed;

                (double, string) sizeWithUnit = SizeToSizeUnitExpanded1(RecordCount);

                RecordCountAmount     = sizeWithUnit.Item1;
                RecordCountAmountUnit = sizeWithUnit.Item2;

                sizeWithUnit = SizeToSizeUnitExpanded1(Math.Round(Div(RecordCount, timeSeconds)));

                RecordsThroughput     = sizeWithUnit.Item1;
                RecordsThroughputUnit = sizeWithUnit.Item2;

                BytesProcessed = stats.BytesProcessed;
                BytesRead      = stats.BytesProcessed;

                sizeWithUnit = ByteUnitSize(BytesProcessed);

                BytesProcessedAmount     = sizeWithUnit.Item1;
                BytesProcessedAmountUnit = sizeWithUnit.Item2;

                sizeWithUnit = ByteUnitSize(Math.Round(Div(BytesProcessed, timeSeconds)));

                BytesThroughput     = sizeWithUnit.Item1;
                BytesThroughputUnit = sizeWithUnit.Item2;
            }

            // Example: 10 tables in total with errors naming 3 distinct tables gives 3 errored and
            // 7 ok tables.
            ErroredTableAmount     = tableNamesWithErrors.Length;
            ErroredTableAmountUnit = PluralizeUnit(ErroredTableAmount, StringResources.GetString(-1029261199));

            OkTableAmount     = SelectedTables - ErroredTableAmount;
            OkTableAmountUnit = PluralizeUnit(OkTableAmount, StringResources.GetString(-1029261199));
        }

        // LOGS

        UsingSummaryLog   = File.Exists(_project.GetProjectSettings().GetConflictTable());
        // Each log is read twice: existence sets its Using flag, and LogSizeInfo reads its size
        // for the label.
        SummaryLogSizeInfo = LogSizeInfo(_project.GetProjectSettings().GetConflictTable());

        UsingErrorLog   = File.Exists(_project.GetProjectSettings().GetDeltaTable());
        ErrorLogSizeInfo = LogSizeInfo(_project.GetProjectSettings().GetDeltaTable());

        UsingSqlLog   = File.Exists(_project.GetProjectSettings().GetStateTable());
        SqlLogSizeInfo = LogSizeInfo(_project.GetProjectSettings().GetStateTable());

        UsingErrorSqlLog   = File.Exists(_project.GetProjectSettings().GetHistoryTable());
        ErrorSqlLogSizeInfo = LogSizeInfo(_project.GetProjectSettings().GetHistoryTable());

        UsingJsonLog   = File.Exists(_project.GetProjectSettings().GetMetaTable());
        JsonLogSizeInfo = LogSizeInfo(_project.GetProjectSettings().GetMetaTable());

        UsingWarningLog   = File.Exists(_project.GetProjectSettings().GetErrorTable());
        WarningLogSizeInfo = LogSizeInfo(_project.GetProjectSettings().GetErrorTable());

        // A single existing log is enough to make the log section available.
        UsingLogs = UsingSummaryLog || UsingErrorLog || UsingWarningLog || UsingSqlLog || UsingErrorSqlLog || UsingJsonLog || UsingDiffLog;

        // OVERVIEW -> DATA

        var selectedTables = _project.GetAuxiliaryState().GetTotalTableCount();
        // Read again from the auxiliary state for the chart and the percentage.
        var successTables  = _project.GetAuxiliaryState().GetSuccessfulTableCount();

        // The cast drops any fraction, so a Div result of 66.67 shows as 66.
        SuccessPercentage = (int)( Div(successTables * 100, selectedTables) );

        // First slice is failed tables (total minus successful), second is successful ones; 10
        // total and 7 successful give slices of 3 and 7.
        SuccessChartSeries =
        [
            new NamedValue(StringResources.GetString(-1029267847), selectedTables - successTables),
            new NamedValue(StringResources.GetString(-1029267801), successTables)
        ];

        // Ending on the general view also records whatever was shown before Rebuild as the
        // previous content.
        SetupContent(ContentType.General);
    }

    /// <summary>
    /// True unless the run was canceled by the user, failed fatally or could not connect; Perfect,
    /// HasErrors and any other outcome value return true.
    /// </summary>
    protected static bool ShouldShowStats(ReplicationReport runStatus)
    {
        return runStatus.GetRunOutcome() is not (ProjectRunOutcome.UserCanceled
                                                 or ProjectRunOutcome.FatalError
                                                 or ProjectRunOutcome.ConnectionFailed);
    }

    /// <summary>
    /// Maps each of the five listed outcomes to its resource text; any other value throws
    /// SwitchExpressionException.
    /// </summary>
    protected static string StrOutcome(ProjectRunOutcome outcome)
    {
        return outcome switch
        {
            ProjectRunOutcome.Perfect            => StringResources.GetString(-1029267719),
            ProjectRunOutcome.HasErrors          => StringResources.GetString(-1029267729),
            ProjectRunOutcome.UserCanceled       => StringResources.GetString(-1029269229),
            ProjectRunOutcome.FatalError         => StringResources.GetString(-1029269185),
            ProjectRunOutcome.ConnectionFailed   => StringResources.GetString(-1029269207),
            
            _ => throw new SwitchExpressionException(outcome)
        };
    }

    /// <summary>
    /// Exposes the application's busy indicator so views bound to this screen can show it.
    /// </summary>
    public BusyIndicator Waiting => _main.Waiting;
}
