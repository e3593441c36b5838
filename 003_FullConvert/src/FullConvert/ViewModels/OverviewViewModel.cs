/*
 * Runs the overview screen. It copies the current project's state (connection validity,
 * descriptions, engine names and type flags) into bindable properties, and keeps a DynamicData
 * cache of per-table view models keyed by qualified name. That cache is filtered by three user
 * toggles, sorted by lowercase name and bound into TablesView. RebuildProject is the central
 * refresh: it updates those properties, then either fetches metadata through a TableReplicator or
 * remaps tables locally, then recreates every table view model and ends in ValidateProjectRun.
 * ValidateProjectRun recomputes counts, invalid flags and CanRunProject. Selection commands raise
 * SuspendProjectValidation around each per-table change and validate once at the end. Saving,
 * connection editing and run commands hand off to the ApplicationViewModel.
 */
using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using DynamicData;
using DynamicData.Binding;
using Meta;
using Meta.Interfaces;
using Microsoft.Win32;
using ReactiveUI;
using ReplicationEngine;
using ReplicationEngine.Options;
using Util;
using Util.Extensions;
using Util.Telemetry;
using Helper = Util.Helper;

namespace FullConvert.ViewModels;

public class OverviewViewModel : NotifyingModel, IViewModel
{
    /// <summary>
    /// Replaced with a fresh source on every metadata fetch; its token is the one handed to the
    /// TableReplicator.
    /// </summary>
    private CancellationTokenSource _cancellation;

    public OverviewViewModel(ApplicationViewModel main)
    {
        Main = main;

        // WhenAnyValue emits a new predicate whenever any of the three filter properties changes,
        // and Filter then re-evaluates every cached table against it.
        var predicateUpdateTrigger =
            this.WhenAnyValue(x => x.FilterText, x => x.ShowSelectedOnly, x => x.ShowInvalidOnly, CreatePredicate);
        var connectTableTables = Tables
            .Connect()
            .Filter(predicateUpdateTrigger);

        // Filtered items are written into TablesView in ascending NameLowercased order.
        // DisposeMany disposes view models as they leave the cache, for example on Tables.Clear.
        // The subscription is kept for the life of this view model.
        connectTableTables
            .SortAndBind(TablesView, SortExpressionComparer<ProjectTableViewModel>.Ascending(x => x.NameLowercased))
            .DisposeMany()
            .Subscribe();
    }

    public CancellationTokenSource Cancellation
    {
        get => _cancellation;
        set => Set(ref _cancellation, value);
    }

    public ApplicationViewModel Main { get; }

    public BusyIndicator Waiting => Main.Waiting;

    /// <summary>
    /// Pass validateTables false to skip re-checking each table's setup against the target engine
    /// and rely on the existing MappingValid values. The selection count is taken first because
    /// CanRunProject depends on it.
    /// </summary>
    public void ValidateProjectRun(bool validateTables = true)
    {
        CountSelection();

        if (validateTables) Tables.Items.ForEach(x => x.Table.ValidateTableSetup(TargetDatabase.Engine.Type));

        // Only selected tables count as invalid, so an unselected broken table never blocks a run.
        HasInvalidTables = Tables.Items.Any(x => x.Selected && !x.MappingValid);

        void CountSelection()
        {
            var all = Main.Project.GetTableCount();
            var tablePlural = Helper.Pluralize(all, "table");

            SelectedTablesCount = Main.Project.CountSelectedTables();
            // With 10 tables and 3 selected, the middle branch applies and the text reads "3 of 10
            // … selected". With 10 of 10 selected, the last branch applies.
            if (SelectedTablesCount == 0)
                TotalDescription = "No tables selected";
            else if (SelectedTablesCount != all)
                TotalDescription = $"{SelectedTablesCount} of {all} {tablePlural} selected";
            else
                TotalDescription = $"Full scope – all {all} {tablePlural} selected";
        }

        // This can only switch the invalid-only filter off, once no selected table is invalid. It
        // never switches it on.
        ShowInvalidOnly &= HasInvalidTables;
        ProjectConnectionsValid = SourceConnectionValid && TargetConnectionValid;
        CanRunProject = ProjectConnectionsValid
                        && !HasInvalidTables
                        && SelectedTablesCount > 0;
    }


    public bool IsTrial
    {
        get => field;
        set => Set(ref field, value);
    }

    public ReplicationProject Project => Main.Project;

    public ReplicationOptionsViewModel ProjectOptions => Project?.GetProjectSettings();

    /// <summary>
    /// Falls back to Convert when no project is loaded.
    /// </summary>
    public ReplicationProjectType ProjectType => Project?.Type ?? ReplicationProjectType.Conversion;

    public string ProjectTypeCaption
    {
        get => field;
        set => Set(ref field, value);
    }

    public string ProjectFilename
    {
        get => field;
        set => Set(ref field, value);
    }

    public bool IsConversionProject
    {
        get => field;
        set => Set(ref field, value);
    }

    public bool IsDataSynchronizationProject
    {
        get => field;
        set => Set(ref field, value);
    }

    public bool HasInvalidTables
    {
        get => field;
        set => Set(ref field, value);
    }

    public bool CanRunProject
    {
        get => field;
        set => Set(ref field, value);
    }

    #region project saving and etc.

    public Task OpenProject() => Main.Welcome.OpenProjectFromContextAsync();

    /// <summary>
    /// Leaves everything unchanged if the dialog is cancelled. Otherwise the copy gets a fresh
    /// numeric id and uuid before it is written, so it is reported and titled as a newly created
    /// project.
    /// </summary>
    public async Task SaveProjectAs()
    {
        var dialog = new SaveFileDialog { Filter = "FullConvert project files | *" + Main.ProjectFileExtension };
        if (dialog.ShowDialog() != true) return;

        var fileName = dialog.FileName;

        // Random.Next(int.MaxValue) returns a value from 0 to int.MaxValue − 1, so the id is never
        // negative.
        Project.SetProjectId(new Random().Next(int.MaxValue));
        Project.SetProjectUuid(Guid.NewGuid());
        await SaveProjectFile(fileName);

        Project.ReportProjectCreated(TelemetryHelper.Sanitize(DateTime.UtcNow), null);
        Main.UpdateTitle();
    }

    /// <summary>
    /// ProjectFilename is filled by RebuildProject from the project's fallback name. When it has
    /// content, the file is re-saved with the name passed through ChangeFileExtension using the
    /// project extension; otherwise the user is asked for a path.
    /// </summary>
    public async Task SaveProject()
    {
        if(ProjectFilename.HasContent())
            await SaveProjectFile(Helper.ChangeFileExtension(ProjectFilename, Main.ProjectFileExtension));
        else
            await SaveProjectAs();
    }

    /// <summary>
    /// ProjectFilename is updated before writing, and the recents list is pushed only after both
    /// the save and the auto-save have completed.
    /// </summary>
    private async Task SaveProjectFile(string fileName)
    {
        ProjectFilename = fileName;
        Project.Save(fileName);
        await Project.AutoSaveAsync();
        Main.PushProjectToRecents();
    }

    #endregion project saving and etc.

    public Task Convert() => Main.ConvertAsync();

    public Task CompareData() => Main.CompareDataAsync();

    public Task ApplyComparedDataChanges() => Main.ApplyComparedDataChangesAsync();

    public Task SynchronizeData() => Main.SynchronizeDataAsync();

    /// <summary>
    /// Does nothing when there is no review from a previous run.
    /// </summary>
    public void LastRunReview()
    {
        if (Main.CurrentReview != null)
            Main.MainContent = Main.CurrentReview;
    }

    /// <summary>
    /// Clearing the cache also disposes the table view models through DisposeMany. ShowInvalidOnly
    /// is left as it is.
    /// </summary>
    public void ClearProjectData()
    {
        Tables.Clear();
        FilterText = null;
        ShowSelectedOnly = false;
    }

    #region source/target properties

    /// <summary>
    /// The source side is the project's first database, and the target side is its primary
    /// database.
    /// </summary>
    public IDatabase SourceDatabase => Project?.GetFirstDatabase();
    public IDatabase TargetDatabase => Project?.GetPrimaryDatabase();

    public string SourceEngine
    {
        get => field;
        set => Set(ref field, value);
    }

    public string TargetEngine
    {
        get => field;
        set => Set(ref field, value);
    }

    public string SourceDescription
    {
        get => field;
        set => Set(ref field, value);
    }

    public string TargetDescription
    {
        get => field;
        set => Set(ref field, value);
    }

    public bool SourceConnectionValid
    {
        get => field;
        set => Set(ref field, value);
    }

    public bool TargetConnectionValid
    {
        get => field;
        set => Set(ref field, value);
    }

    public bool ProjectConnectionsValid
    {
        get => field;
        set => Set(ref field, value);
    }

    public bool SourceAndTargetSame
    {
        get => field;
        set => Set(ref field, value);
    }

    public void FixSourceConnection()
    {
        ShowConnectionFix(Project.GetFirstDatabase(), "Source DBs", false);
    }

    public void FixTargetConnection()
    {
        ShowConnectionFix(Project.GetPrimaryDatabase(), "Target DBs", true);
    }

    /// <summary>
    /// The isTarget flag stored in ConnectionEdit is what ApplyConnectionChangeAsync later reads to
    /// decide which side to apply.
    /// </summary>
    private void ShowConnectionFix(IDatabase db, string title, bool isTarget)
    {
        Main.ConnectionEdit.Rebuild(db, title, isTarget);
        Main.MainContent = Main.ConnectionEdit;
    }

    /// <summary>
    /// A target is only assigned and marked valid, while a source is connected first. If
    /// ConnectSourceAsync throws, the flag is not set and no rebuild follows. isConnectionEdit
    /// forces the target test during the metadata fetch.
    /// </summary>
    public async Task ApplyConnectionChangeAsync(IDatabase db)
    {
        if (Main.ConnectionEdit.IsTarget)
        {
            Project.AssignPrimaryDatabase(db);
            Project.TargetConnectionValid = true;
        }
        else
        {
            await Project.ConnectSourceAsync(db);
            Project.SourceConnectionValid = true;
        }

        await RebuildProject(true, isConnectionEdit: true);
        Main.ShowOverview();
    }

    public void Account() => Main.ShowAccount();
    public void Settings() => Main.ShowSettings();

    public void ShowScheduler() => Main.ShowScheduler();

    public Task BrowseSourceAsync()
    {
        return Main.BrowseAsync(SourceDatabase, ConnectionSide.Source);
    }

    public Task BrowseTargetAsync()
    {
        return Main.BrowseAsync(TargetDatabase, ConnectionSide.Target);
    }

    /// <summary>
    /// Re-validates every table's setup after mapping edits before returning to the overview.
    /// </summary>
    public void HideMapping()
    {
        ValidateProjectRun();
        Main.ShowOverview();
    }

    #endregion source target

    public string RefreshMetadataError
    {
        get => field;
        set => Set(ref field, value);
    }

    public Task RefreshMetadataAsync() => RebuildProject(true, isConnectionEdit: false);

    /// <summary>
    /// refreshMetadata wins over rebuildMetadata. With both false, only the properties and the
    /// table view models are rebuilt from the tables the project already has.
    /// </summary>
    public async Task RebuildProject(bool refreshMetadata,
        bool rebuildMetadata = false,
        QualifiedName[] tablesToProcess = null,
        bool isConnectionEdit = false)
    {
        var project = Main.Project;

        //update the overview
        ProjectFilename = Project.GetFallbackName();
        ProjectTypeCaption = $"{Project.Type.DisplayName()} Project";

        IsConversionProject = project.Type == ReplicationProjectType.Conversion;
        IsDataSynchronizationProject = project.Type == ReplicationProjectType.Replication;

        SourceConnectionValid = project.SourceConnectionValid;
        TargetConnectionValid = project.TargetConnectionValid;
        // Must be set before metadata is fetched, because RebuildMetadataAsync returns at once
        // when this is false.
        ProjectConnectionsValid = SourceConnectionValid && TargetConnectionValid;

        SourceDescription = project.GetFirstDatabase().Description;
        TargetDescription = project.GetPrimaryDatabase().Description;

        SourceEngine = BaseEngine.NameFromType(SourceDatabase.Engine.Type);
        TargetEngine = BaseEngine.NameFromType(TargetDatabase.Engine.Type);

        // Cleared up front, so an error from an earlier fetch disappears even when no fetch runs
        // now.
        RefreshMetadataError = null;

        if (refreshMetadata)
        {
            await RebuildMetadataAsync(tablesToProcess, isConnectionEdit);
        }
        else if (rebuildMetadata)
        {
            // Local remap without contacting the databases. Each table is mapped in parallel
            // first. Foreign-key types are applied in a second pass, which starts only after every
            // table is mapped, and each table gets a snapshot array of all tables.
            var settings = new ConversionRequest();
            settings.SetParallelScanner(false);
            settings.IsTrial = AppState.IsRunning();
            Parallel.ForEach(project.GetTables(), x =>
                    x.MapToTarget(project.Type, project.GetProjectSettings(), project.GetFirstDatabase(), project.GetPrimaryDatabase(),
                        settings));
            var tables= project.GetTables().ToArray();
            Parallel.ForEach(project.GetTables(), x => x.ApplyForeignKeyTypes(tables));
        }

        // The bound collection's notifications are held until the block ends, so the grid is
        // refreshed once rather than per added table.
        using (TablesView.SuspendNotifications())
        {
            Tables.Clear();

            // ConcurrentBag because tables are prepared in parallel. Its order does not matter,
            // since the cache is keyed by name and the view sorts by name.
            var tableModels = new ConcurrentBag<ProjectTableViewModel>();
            Parallel.ForEach(project.GetTables(), x =>
            {
                x.PrepareForOperation(ProjectType, ReplicationOperation.MetadataFetch, ProjectOptions);
                tableModels.Add(new ProjectTableViewModel(x, this));
            });
            Tables.AddOrUpdate(tableModels);
        }

        // Runs the full per-table validation on the freshly created models.
        ValidateProjectRun();
    }

    /// <summary>
    /// tableToProcess limits the fetch to the named tables. showWaiting only controls the first
    /// busy message; Done is always called.
    /// </summary>
    public async Task RebuildMetadataAsync(QualifiedName[] tableToProcess = null, bool isConnectionEdit = false, bool showWaiting = true)
    {
        if (!ProjectConnectionsValid) return;

        string error = null;
        try
        {
            if (showWaiting) Waiting.Start("Fetching metadata...");

            // The target is tested unless "fetch only selected" is on and there is no explicit
            // list, no connection edit and no selected table. Example: option on, nothing
            // selected, list null gives false. A null list makes the Length comparison false.
            var testTarget = !ProjectOptions.FetchMetaOnlyForSelectedTables || tableToProcess?.Length > 0
                             || isConnectionEdit || Tables.Items.Any(x => x.Selected);

            var request = new ConversionRequest();
            request.SetAppName(AppName.FullConvert);
            request.IsTrial = AppState.IsRunning();
            request.SetPrintSettings(false);
            request.SetTestTarget(testTarget);
            request.SetLicenseEmail(AppState.LicenseEmail());
            request.SetRowLimit(ProjectOptions.GetRowLimit());
            request.SetExecutionOptions(new ExecutionOptions { NeverCountRecords = ProjectOptions.NeverCountRecords });
            // SetTablesSelected receives null when no explicit list was given.
            request.SetTableSelection(ProjectOptions.FetchMetaOnlyForSelectedTables
                ? ReplicationEngine.TableSelection.Selected
                : ReplicationEngine.TableSelection.All);
            request.SetTablesSelected(tableToProcess);
            request.SetParallelScanner(true);

            Cancellation = new CancellationTokenSource();
            var converter = new TableReplicator(Main.Project, ReplicationOperation.MetadataFetch, request, Cancellation.Token, null);

            Task<ResultTuple> task;

            //optimization for more simple engines that allow reading, say, whole metadata once
            if (tableToProcess != null || SourceDatabase.CanReadAllMetadataAtOnce && TargetDatabase.CanReadAllMetadataAtOnce)
            {
                task = Task.FromResult(await converter.RunJobAsync());
            }
            else
            {
                // The job runs on the thread pool while this method polls progress.
                task = Task.Run(async () => await converter.RunJobAsync());
                // Syncing is true for synchronisation projects or when any table expects an
                // existing target table; then both sides' tables are counted.
                var syncing = ProjectType == ReplicationProjectType.Replication ||
                              Main.Project.GetTables().Any(t => t.TableCreation == TableCreation.ExpectExisting);
                Waiting.Start(syncing ? "Comparing metadata..." : "List and fetch metadata",
                    WaitingScreenMode.Donut);

                // Polls every 500 ms. Example: syncing with 40 source and 40 target tables, 30 of
                // them with columns fetched, gives StepTo(30, 80) and "of 80 tables".
                while (!task.IsCompleted)
                {
                    var totalCount = syncing
                        ? SourceDatabase.TableCount + TargetDatabase.TableCount
                        : SourceDatabase.TableCount;

                    var tables = syncing
                        ? SourceDatabase.Tables.Where(x => x != null).Count(x => x.ColumnsFetched)
                          + TargetDatabase.Tables.Where(x => x != null).Count(x => x.ColumnsFetched)
                        : SourceDatabase.Tables.Where(x => x != null).Count(x => x.ColumnsFetched);
                    Waiting.StepTo(tables, totalCount);
                    // The "of N tables" text is only set once a total is known.
                    if (totalCount > 0)
                           Waiting.OfTotalWhat = $"of {totalCount} tables";
                    await Task.Delay(500);
                }
            }

            // Exceptions thrown by RunJobAsync surface here and are handled by the catch below.
            var result = await task;

            if (result.Failed)
            {
                error = result.ErrorMessage;
            }
            else
            {
                // A job that did not fail can still carry an outcome. Only Perfect leaves no
                // error, and both FatalError and ConnectionFailed report the project's FatalError
                // text.
                var projectResult = converter.GetJob().GetProject().GetAuxiliaryState();
                switch (projectResult.GetRunOutcome())
                {
                    case ProjectRunOutcome.Perfect: error = null; break;
                    case ProjectRunOutcome.HasErrors: error = "The project has incompatibilities that should be resolved manually."; break;
                    case ProjectRunOutcome.UserCanceled: error = "User Canceled by user interaction"; break;
                    case ProjectRunOutcome.FatalError: error = projectResult.FatalError; break;
                    case ProjectRunOutcome.ConnectionFailed: error = projectResult.FatalError; break;
                    default: error = "Unknown project run outcome."; break;
                }
            }

        }
        catch (Exception e)
        {
            // += appends to any message already set; concatenating onto null yields just this
            // text.
            error += "There was fatal problem while fetching metadata, please close the project and open it again.\n" +
                     e.Message;
        }
        finally
        {
            Waiting.Done();
            // Empty or null text is normalised to null, so RefreshMetadataError is non-null only
            // when there is something to show.
            RefreshMetadataError = error.HasContent() ? error : null;
        }
    }

    #region Tables view

    /// <summary>
    /// Keyed by the view model's Name, so AddOrUpdate replaces any existing entry that has the same
    /// qualified name.
    /// </summary>
    public SourceCache<ProjectTableViewModel, QualifiedName> Tables
    {
        get => field;
        set => Set(ref field, value);
    } = new(table => table?.Name);

    public ObservableCollectionExtended<ProjectTableViewModel> TablesView
    {
        get => field;
        set => Set(ref field, value);
    } = new();

    public int SelectedTablesCount
    {
        get => field;
        set => Set(ref field, value);
    }

    public string TotalDescription
    {
        get => field;
        set => Set(ref field, value);
    }

    #endregion tables view

    /// <summary>
    /// Returns null for a null name or a name not in the cache.
    /// </summary>
    public ProjectTableViewModel FindTable(QualifiedName sourceTableName)
    {
        return sourceTableName == null ? null :
               Tables.Lookup(sourceTableName).HasValue ? Tables.Lookup(sourceTableName).Value : null;
    }

    /// <summary>
    /// Only ProjectTableViewModel contexts open the editor; anything else returns without change.
    /// </summary>
    public async Task EditMapping(object dataContext)
    {
        ProjectTableViewModel tableModel = null;
        switch (dataContext)
        {
            case ProjectTableViewModel model:
                tableModel = model;
                var sourceMeta = SourceDatabase.FindTable(tableModel.Name);
                var syncing = tableModel.Table.TableCreation == TableCreation.ExpectExisting;
                var targetMeta = syncing ? TargetDatabase.FindTable(tableModel.TargetName) : null;

                //fetch just one (the) table meta data
                if (sourceMeta is not {ColumnsFetched: true }
                    || syncing && targetMeta?.ColumnsFetched != true
                    )
                    await RebuildMetadataAsync([tableModel.Name], showWaiting: true);

                break;
            default:
                return;
        }

        var mapping = new TableMappingViewModel(tableModel);
        Main.MainContent = mapping;
    }

    #region table selection and filtering

    public bool ShowSelectedOnly
    {
        get => field;
        set => Set(ref field, value);
    }

    public bool ShowInvalidOnly
    {
        get => field;
        set => Set(ref field, value);
    }

    /// <summary>
    /// Only tables that are both selected and invalid are deselected. Validation runs once after
    /// the loop.
    /// </summary>
    public void TablesDeselectInvalid()
    {
        foreach (var table in Tables.Items.Where(x => x.Selected && !x.MappingValid))
        {
            table.SuspendProjectValidation = true;
            table.Selected = false;
            table.SuspendProjectValidation = false;
        }

        ValidateProjectRun();
    }

    public void TablesSelectAll() => TableSelection(true);

    public void TablesDeselectAll() => TableSelection(false);

    /// <summary>
    /// Selecting all goes through MultiTableSelection, which may fetch missing metadata.
    /// Deselecting only clears the flags.
    /// </summary>
    private Task TableSelection(bool onOff)
    {
        if (onOff)
        {
            return MultiTableSelection(Tables.Items.ToArray(), true);
        }

        foreach (var table in Tables.Items)
        {
            table.SuspendProjectValidation = true;
            table.Selected = false;
            table.SuspendProjectValidation = false;
        }

        ValidateProjectRun();
        return Task.CompletedTask;
    }

    /// <summary>
    /// Inverts selection only for tables currently visible through the filter.
    /// </summary>
    public Task TablesListedToggleSelection()
    {
        return MultiTableSelection(TablesView.ToArray(), false);
    }

    /// <summary>
    /// isSelection true selects, false inverts each table (false || !Selected), and null keeps
    /// selection as it is and only fetches missing metadata.
    /// </summary>
    public async Task MultiTableSelection(ProjectTableViewModel[] tables, bool? isSelection)
    {
        if (isSelection != null)
            tables.ForEach(x =>
            {
                    x.SuspendProjectValidation = true;
                    x.Selected = isSelection.Value || !x.Selected;
                    x.SuspendProjectValidation = false;
            });

        var tablesWithoutMeta =
            tables
            .Where(x => x.Selected && !x.Table.HasColumns())
            .Select(x => x.Name)
            .ToArray();
        // Captured before the prompt, so declining the prompt still refreshes the selected tables
        // that lack metadata.
        var refreshMeta = tablesWithoutMeta.Length != 0;
        // Example: 12 selected tables lack columns and the user agrees. The option is turned off
        // and the list becomes null, which makes RebuildProject fetch metadata for all tables.
        if (ProjectOptions.FetchMetaOnlyForSelectedTables && tablesWithoutMeta.Length >= 10)
        {
            var all = await Waiting.PromptAsync(
                "Would you like to fetch metadata for all tables instead of just selected ones?");

            if (all)
            {
                ProjectOptions.FetchMetaOnlyForSelectedTables = false;
                tablesWithoutMeta = null;
            }
        }

        // Skips the rebuild when every affected table already has columns.
        if (tablesWithoutMeta == null || tablesWithoutMeta.Length > 0)
        {
            await RebuildProject(refreshMeta, tablesToProcess: tablesWithoutMeta);
        }

        ValidateProjectRun();
    }

    /// <summary>
    /// Applies to every table regardless of whether the table itself is selected, and clears the
    /// partial-columns marker.
    /// </summary>
    public void ColumnsSelectAll()
    {
        foreach (var table in Tables.Items)
        {
            table.SuspendProjectValidation = true;
            table.Table.GetColumns().ForEach(x => x.Selected = true);
            table.PartiallySelectedColumns = false;
            table.SuspendProjectValidation = false;
        }

        ValidateProjectRun();
    }

    public void ColumnsDeselectInvalid()
    {
        foreach (var table in Tables.Items.Where(x => x.Selected && !x.MappingValid))
        {
            table.SuspendProjectValidation = true;
            foreach (var column in table.Table.GetSelectedColumns())
            {
                // A column is dropped when it has no target name, or when it has neither a target
                // data type nor a target array data type.
                if (column.TargetName.IsNullOrEmpty() ||
                    (column.TargetDataTypeName.IsNullOrEmpty() && column.TargetArrayDataTypeName.IsNullOrEmpty()))
                {
                    column.Selected = false;
                    table.PartiallySelectedColumns = true;
                }
            }

            table.SuspendProjectValidation = false;
        }

        ValidateProjectRun();
    }

    public string FilterText
    {
        get => field;
        set => Set(ref field, value);
    }

    /// <summary>
    ///     Predicate for the main datagrid's table list
    /// </summary>
    private static Func<ProjectTableViewModel, bool> CreatePredicate(string filter, bool onlySelectedTables,
        bool onlyInvalidTables)
    {
        // All three conditions must hold. The invalid filter tests ErrorText rather than
        // MappingValid. The filter text is compared against NameLowercased as given.
        return table
            => (!onlySelectedTables || table.Selected) &&
               (!onlyInvalidTables || table.ErrorText.HasContent()) &&
               (filter.IsNullOrWhiteSpace() || table.NameLowercased.ContainsSimple(filter));
    }

    #endregion table selection + filtering

    #region web links

    public void WebDocumentation() => UpdateHelper.OpenAppDocsPage();

    public void WebSupport() => UpdateHelper.OpenHomePage();

    #endregion web links
}
