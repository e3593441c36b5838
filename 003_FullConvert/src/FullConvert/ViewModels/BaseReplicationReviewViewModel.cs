/*
 * Fills the review screen after a replication comparison: table and record counts, their unit
 * labels, chart series and timing, and, for the active table, three paged grids of deleted, added
 * and changed rows. Rebuild takes the run results and counts tables and records, while
 * RebuildDataDiff turns the record counts into labels and the record chart. ShowActiveTableDiff
 * runs RefreshDiffGrid on a worker thread. RefreshDiffGrid opens one DiffDataReader per mode on the
 * project's temp file, builds grid columns through the UI dispatcher, and hands each reader to a
 * PagedList. The changed-row reader is shared with SetupColumnVisibility, which scans it for
 * columns that differ and then rewinds it. UnloadData empties the bound lists and disposes all
 * three readers.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Threading;
using ActiproSoftware.Windows.Controls.DataGrid;
using DynamicData;
using Util;
using Util.Extensions;
using FullConvert.Views.RviewDiff;
using ReplicationEngine.Diff;

namespace FullConvert.ViewModels;

public abstract class BaseReplicationReviewViewModel : BaseReviewViewModel
{
    /// <summary>
    /// One reader per diff mode. RefreshDiffGrid disposes and reopens them, UnloadData disposes
    /// them, and the paged lists read rows through them, so they must stay open while a grid is
    /// bound.
    /// </summary>
    private DiffDataReader diffReaderDeleted;
    private DiffDataReader diffReaderAdded;
    private DiffDataReader diffReaderChanged;
    /// <summary>
    /// Changed-grid column indexes not yet seen to differ. SetupColumnVisibility removes an index
    /// as soon as a row differs there, then empties the list, so a later toggle does not rescan.
    /// </summary>
    private List<int> changeColumnsToCheck = [];
    /// <summary>
    /// Column indexes found to differ in at least one changed row. The list is kept across toggles,
    /// so hiding columns again reuses the earlier scan.
    /// </summary>
    private List<int> changeColumnsVisible = [];
    /// <summary>
    /// Last queued reader work. Refreshes and unloads run one after another on this chain, so only
    /// one worker opens or disposes the readers at a time.
    /// </summary>
    private Task diffGridTask = Task.CompletedTask;

    #region Update View Binding Properties

    public string TotalComparisonTime
    {
        get;
        set => Set(ref field, value);
    }

    #endregion

    public List<ChartDatum> TableStateChartSeries
    {
        get;
        set => Set(ref field, value);
    } = [];

    public int EqualTableAmount
    {
        get;
        set => Set(ref field, value);
    }

    public int InequalTableAmount
    {
        get;
        set => Set(ref field, value);
    }

    public string EqualTableAmountUnit
    {
        get;
        set => Set(ref field, value);
    }

    public string InequalTableAmountUnit
    {
        get;
        set => Set(ref field, value);
    }

    public List<ChartDatum> RecordStateChartSeries
    {
        get;
        set => Set(ref field, value);
    } = [];

    public long EqualRecordsAmount { get; set => Set(ref field, value); }

    public long AddedRecordsAmount
    {
        get;
        set => Set(ref field, value);
    }

    public long ChangedRecordsAmount
    {
        get;
        set => Set(ref field, value);
    }

    public long DeletedRecordsAmount
    {
        get;
        set => Set(ref field, value);
    }

    public string EqualRecordsAmountUnit
    {
        get;
        set => Set(ref field, value);
    }

    public string AddedRecordsAmountUnit
    {
        get;
        set => Set(ref field, value);
    }

    public string ChangedRecordsAmountUnit
    {
        get;
        set => Set(ref field, value);
    }

    public string DeletedRecordsAmountUnit
    {
        get;
        set => Set(ref field, value);
    }

    public string TrialAddedPrefix
    {
        get;
        set => Set(ref field, value);
    }

    public string TrialChangedPrefix
    {
        get;
        set => Set(ref field, value);
    }

    public string TrialDeletedPrefix
    {
        get;
        set => Set(ref field, value);
    }

    public bool IsShowingAllTables { get; set => Set(ref field, value); }

    /// <summary>
    /// A null ComparisonStatus makes the lifted comparison false, so such tables are shown only
    /// when all tables are requested.
    /// </summary>
    protected override bool CreatePredicate(ProjectTableViewModel table) =>
        IsShowingAllTables || table.ComparisonStatus?.GetDifferencesTotal() > 0;
    
    /// <summary>
    /// Refreshing Tables reapplies CreatePredicate to every row after the flag flips.
    /// </summary>
    public void ShowAllTablesToggle()
    {
        IsShowingAllTables = !IsShowingAllTables;
        Tables.Refresh();
    }

    protected BaseReplicationReviewViewModel(ApplicationViewModel main) : base(main)
    {
    }

    public override void Rebuild(ReplicationProject projectIn, double elapsedSeconds, int maxWorkerCount, bool canceled,
        bool hasFatalError, ObjectItemsViewModel[] errors, ObjectItemsViewModel[] warnings)
    {
        // Both toggles are reset before the base rebuild, so each new run starts with filtered
        // tables and only the changed columns shown.
        IsShowingAllTables = false;
        IsShowingAllColumns = false;
        
        base.Rebuild(projectIn, elapsedSeconds, maxWorkerCount, canceled, hasFatalError, errors, warnings);

        var phaseResult = _project.GetAuxiliaryState();
        // Selected tables count as attempted; those with a comparison status and no run errors
        // count as compared. Example: 10 selected, 8 compared and 3 of those with zero affected
        // records gives 3 equal, 5 unequal and 2 incomplete.
        var compareAbleTables = Tables.Items.Where(x => x.Selected).ToArray();
        var compareTables = Tables.Items.Where(x => x is not null && !x.HasRunErrors && x.ComparisonStatus != null).ToArray();
        
        EqualTableAmount = compareTables.Count(x => x.ComparisonStatus.GetDifferencesTotal() == 0);
        InequalTableAmount = compareTables.Length - EqualTableAmount;
        ErroredTableAmount = compareAbleTables.Length - compareTables.Length;

        EqualTableAmountUnit = Helper.PluralizeUnit(EqualTableAmount, "unit__table");
        InequalTableAmountUnit = Helper.PluralizeUnit(InequalTableAmount, "unit__table");
        ErroredTableAmountUnit = Helper.PluralizeUnit(ErroredTableAmount, "unit__table");

        EqualRecordsAmount = phaseResult.GetEqualRecords();
        AddedRecordsAmount = phaseResult.GetAddedRecords();
        ChangedRecordsAmount = phaseResult.GetChangedRecords();
        DeletedRecordsAmount = phaseResult.GetDeletedRecords();

        // The prefixes are cleared on every rebuild so none carries over from an earlier run.
        TrialAddedPrefix = null;
        TrialChangedPrefix = null;
        TrialDeletedPrefix = null;

        ShouldShowStats(phaseResult);

        // Total time comes from the whole run's elapsedSeconds, while comparison time is the load
        // time reported by the phase result.
        TotalTime = TimeSpan.FromSeconds(elapsedSeconds).Humanize(true);
        TotalComparisonTime = phaseResult.GetLoadTime().Humanize(true);

        TableStateChartSeries = [
            new ChartDatum("msg__same", EqualTableAmount),
            new ChartDatum("msg__different", InequalTableAmount),
            new ChartDatum("msg__incomplete", ErroredTableAmount)
            ];
    }

    /// <summary>
    /// Depends on the four record counts already being set, as Rebuild sets them; equal records get
    /// a unit label but no chart slice.
    /// </summary>
    protected void RebuildDataDiff()
    {
        EqualRecordsAmountUnit = Helper.PluralizeUnit(EqualRecordsAmount, "unit__record");
        AddedRecordsAmountUnit = Helper.PluralizeUnit(AddedRecordsAmount, "unit__record");
        ChangedRecordsAmountUnit = Helper.PluralizeUnit(ChangedRecordsAmount, "unit__record");
        DeletedRecordsAmountUnit = Helper.PluralizeUnit(DeletedRecordsAmount, "unit__record");

        RecordStateChartSeries = [
            new ChartDatum("msg__changed",  ChangedRecordsAmount),
            new ChartDatum("msg__added", AddedRecordsAmount),
            new ChartDatum("msg__deleted", DeletedRecordsAmount)
            ];
    }

    #region Commands

    /// <summary>
    /// Disposes the readers opened on the previous results before a new comparison is started.
    /// </summary>
    public void RunCompare()
    {
        UnloadData();
        _main.Overview.CompareData();
    }

    #endregion

    #region Update View Binding Properties

    /// <summary>
    /// Holds the three grids and their cell templates. RefreshDiffGrid does nothing while this is
    /// null, and UnloadData sets it to null.
    /// </summary>
    public DiffTableControl DiffTableControl
    {
        get;
        set => Set(ref field, value);
    }

    public IEnumerable<DiffRowViewModel> DataDeleted
    {
        get;
        set => Set(ref field, value);
    } = [];

    public IEnumerable<DiffRowViewModel> DataAdded
    {
        get;
        set => Set(ref field, value);
    } = [];

    public IEnumerable<DiffRowViewModel> DataChanged
    {
        get;
        set => Set(ref field, value);
    } = [];

    #endregion

    #region HeaderDeleted : string - Backing: HeaderDeleted

    public string HeaderDeleted
    {
        get;
        set => Set(ref field, value);
    } = "msg__deleted";

    #endregion

    #region HeaderAdded : string - Backing: HeaderAdded

    public string HeaderAdded
    {
        get;
        set => Set(ref field, value);
    } = "msg__added";

    #endregion

    #region HeaderChanged : string - Backing: HeaderChanged

    public string HeaderChanged
    {
        get;
        set => Set(ref field, value);
    } = "msg__changed";

    #endregion

    #region LoadingGridData : bool - Backing: LoadingGridData

    public bool LoadingGridData
    {
        get;
        set => Set(ref field, value);
    }

    #endregion

    #region IsShowingAllColumns : bool - Backing: isShowingAllColumns

    public bool IsShowingAllColumns { get; set => Set(ref field, value); }

    #endregion

    /// <summary>
    /// Sets the loading flag before switching content, then runs RefreshDiffGrid off the UI thread;
    /// RefreshDiffGrid marshals its grid work back through the dispatcher.
    /// </summary>
    public void ShowActiveTableDiff()
    {
        LoadingGridData = true;
        SetupContent(ContentType.Diff);
        diffGridTask = diffGridTask.ContinueWith(_ =>
        {
            try
            {
                RefreshDiffGrid();
            }
            catch (Exception ex)
            {
                LoadingGridData = false;
                Application.Current.Dispatcher.Invoke(() => MessageBox.Show(ex.Message));
            }
        }, TaskScheduler.Default);
    }

    public void RefreshDiffGrid()
    {
        if (DiffTableControl == null) return;

        if (ActiveTable == null) return;

        // The lists are emptied before the old readers are disposed, so the grids stop paging
        // through readers that are about to close.
        DataDeleted = [];
        DataAdded = [];
        DataChanged = [];

        diffReaderDeleted?.Dispose();
        diffReaderAdded?.Dispose();
        diffReaderChanged?.Dispose();

        var table = ActiveTable.Table;
        // Tables whose source stats report more than one slice are read from slice 1; all others
        // use slice 0.
        var slice = table.GetSourceStats().Slices > 1 ? 1 : 0;

        var connStr = _project.GetProjectTempFile();
        diffReaderDeleted = new DiffDataReader(connStr, table.Name, slice, DiffMode.Deleted);
        diffReaderAdded = new DiffDataReader(connStr, table.Name, slice, DiffMode.Added);
        diffReaderChanged = new DiffDataReader(connStr, table.Name, slice, DiffMode.Changed);

        // Column names come only from the deleted reader's metadata, and all three grids get those
        // columns by position.
        var metadata = diffReaderDeleted.GetMetadata();

        // The counts use N0 formatting, so 12345 shows as 12,345 under an en-US culture.
        HeaderDeleted = @$"msg__deleted_rows ({diffReaderDeleted.GetTotalRows():N0} $)";
        HeaderAdded = @$"msg__added_rows ({diffReaderAdded.GetTotalRows():N0} $)";
        HeaderChanged = @$"msg__changed_rows ({diffReaderChanged.GetTotalRows():N0} $)";

        SetupGrid(DiffTableControl.TableGridDeleted, DiffMode.Deleted, diffReaderDeleted.GetTotalRows());
        SetupGrid(DiffTableControl.TableGridAdded, DiffMode.Added, diffReaderAdded.GetTotalRows());
        SetupGrid(DiffTableControl.TableGridChanged, DiffMode.Changed, diffReaderChanged.GetTotalRows());

        // Every column of the changed reader starts as a candidate, and the visible list starts
        // empty, so the scan decides visibility again for each table.
        changeColumnsToCheck = Enumerable.Range(0, diffReaderChanged.FieldCount).ToList();
        changeColumnsVisible = new List<int>();

        SetupColumnVisibility();

        // The grids reach rows only through these lists, which read from the readers opened above.
        DataDeleted = new PagedList<DiffRowViewModel>(new DiffRowViewModelProvider(diffReaderDeleted, DiffMode.Deleted), 50);
        DataAdded = new PagedList<DiffRowViewModel>(new DiffRowViewModelProvider(diffReaderAdded, DiffMode.Added), 50);
        DataChanged = new PagedList<DiffRowViewModel>(new DiffRowViewModelProvider(diffReaderChanged, DiffMode.Changed), 30);

        LoadingGridData = false;

        return;

        // Runs on the UI thread because grid columns belong to the dispatcher. Columns are always
        // cleared first, so an empty result leaves an empty grid rather than the previous table's
        // columns. Column i binds to Values[i], the row model's cell i, which the cell template shows.
        void SetupGrid(ThemedDataGrid grid, DiffMode diffMode, long recordCount) =>
            Application.Current.Dispatcher.Invoke(() =>
            {
                grid.Columns.Clear();

                if (recordCount <= 0) return;

                var dataTemplate = diffMode is DiffMode.Deleted or DiffMode.Added
                    ? DiffTableControl.CellTemplate
                    : DiffTableControl.CellTemplateChanged;

                for (var i = 0; i < metadata.ColumnNames.Length; i++)
                {
                    var column = new TemplateBoundColumn()
                    {
                        Header = metadata.ColumnNames[i],
                        Binding = new Binding($"Values[{i}]")
                    };
                    column.SetCellTemplate(dataTemplate);
                    // Every column starts visible; SetupColumnVisibility later collapses unchanged
                    // ones in the changed grid.
                    column.Visibility = Visibility.Visible;
                    grid.Columns.Add(column);
                }
            });
    }

    public override void UnloadData()
    {
        // The bound lists are cleared before the readers they page through are disposed.
        base.UnloadData();

        DiffTableControl = null;
        DataDeleted = [];
        DataAdded = [];
        DataChanged = [];
        changeColumnsToCheck = [];

        diffGridTask = diffGridTask.ContinueWith(_ =>
        {
            DataDeleted = [];
            DataAdded = [];
            DataChanged = [];
            diffReaderDeleted?.Dispose();
            diffReaderAdded?.Dispose();
            diffReaderChanged?.Dispose();
        }, TaskScheduler.Default);
    }

    public void ColumnVisibilityToggle()
    {
        IsShowingAllColumns = !IsShowingAllColumns;
        SetupColumnVisibility();
    }

    /// <summary>
    /// Reads the changed rows from the start and compares each candidate column's original and
    /// modified values with the table's comparison options. A column becomes visible after its
    /// first differing row, and the loop stops early once no candidates remain. Example: with
    /// columns 0 to 3 and only column 2 ever differing, every row is read, column 2 becomes visible
    /// and columns 0, 1 and 3 stay collapsed.
    /// </summary>
    private void SetupColumnVisibility()
    {
        var columns = DiffTableControl.TableGridChanged.Columns;

        if (IsShowingAllColumns)
        {
            Application.Current.Dispatcher.Invoke(() => columns.ForEach(x => x.Visibility = Visibility.Visible));
            return;
        }

        var diffTableReader = diffReaderChanged.GetBuffer();
        var comparer = diffReaderChanged.GetMetadata().ComparisonOptions;

        diffReaderChanged.SkipTo(0);
        while (diffReaderChanged.Read() && changeColumnsToCheck.Count > 0)
            for (var i = changeColumnsToCheck.Count - 1; i >= 0; i--)
            {
                var index = changeColumnsToCheck[i];
                var columnType = diffTableReader.GetColumnTypes()[index];
                var userType = columnType;

                if (!ReplicationEngine.EqComparer.CompareValue(
                        diffTableReader.OtherValues[index],
                        diffTableReader.CurrentValues[index],
                        columnType, userType, comparer))
                {
                    changeColumnsVisible.Add(index);
                    changeColumnsToCheck.RemoveAt(i);
                }
            }

        // Columns never seen to differ are dropped, so a later toggle goes straight to the stored
        // visible list.
        changeColumnsToCheck.Clear();

        // Rewinds the shared reader after the scan has moved it forward.
        diffReaderChanged.SkipTo(0);

        // Hides every column and then shows only the differing ones, all through the dispatcher
        // because the grid belongs to the UI thread.
        Application.Current.Dispatcher.Invoke(() =>
        {
            columns.ForEach(x => x.Visibility = Visibility.Collapsed);
            foreach (var index in changeColumnsVisible)
                columns[index].Visibility = Visibility.Visible;
        });
    }
}
