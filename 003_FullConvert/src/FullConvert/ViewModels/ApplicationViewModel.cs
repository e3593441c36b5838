/*
 * Acts as the application shell. It creates every screen's view model with itself as host, and on
 * startup it picks the onboarding, welcome or trial screen from the licence state. Navigation
 * works by assigning MainContent, which also keeps a back-history stack in ReturnTo. The open
 * project lives in Project. Opening a project file tests every database connection and rebuilds
 * the overview, while running an operation moves to the progress screen and then fills the
 * matching review screen. Application settings and project options are edited through an
 * OptionsViewModel wrapped in a SavingViewModel, whose callback saves the changes and rebuilds
 * what depends on them.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Threading;
using FullConvert.ViewModels.Comparison;
using FullConvert.ViewModels.Connections;
using FullConvert.ViewModels.Conversion;
using FullConvert.ViewModels.Replication;
using FullConvert.ViewModels.Trial;
using FullConvert.ViewModels.Wizard;
using FullConvert.Views;
using Meta;
using Meta.Interfaces;
using MetaAdapter.Dbs.OleDb;
using ReactiveUI;
using ReplicationEngine;
using Util;
using Util.Email;
using Util.Extensions;
using Util.Telemetry;

namespace FullConvert.ViewModels;

/// <summary>
/// Serves as the single host that child view models call back into for navigation, waiting
/// indicators, licence state and the current project.
/// </summary>
public class ApplicationViewModel : NotifyingModel, IApplicationShell, ActivationHost, IBrowserViewModel, AppHost
{
    private string? _licensee;
    private bool _licenseActive;
    private string? _projectFileFilter;
    private ReplicationProject? _project;
    private bool _projectActive;
    private BaseReviewViewModel? _currentReview;
    private readonly ScheduledTasks.SchedulerViewModel scheduler;
    private Connections.ConnectionHelpViewModel? _connectionHelp;
    public AppSettingsStore Settings { get; } = new();
    /// <summary>
    /// Back-navigation history; 8 is only the initial capacity, so the stack grows as needed. It is
    /// cleared whenever Overview or Welcome is shown and whenever the trial screen is shown.
    /// </summary>
    public Stack<ReactiveObject> ReturnTo { get; } = new(8);
    /// <summary>
    /// Set only while Back runs, so that the MainContent setter does not push the screen being left
    /// back onto ReturnTo.
    /// </summary>
    private bool _isReturnTo;
    private ReactiveObject? _mainContent;
    private ApplicationView? _activeView;
    private readonly WaitingViewModel waiting;
    private bool _isWaiting;
    private string? _maintenance;
    private string _title = string.Empty;
    /// <summary>
    /// Options are read first because the theme and the ShowOnboarding flag are used further down.
    /// ConnectionEdit takes Overview.ApplyConnectionChangeAsync, so Overview must already be
    /// constructed by then.
    /// </summary>
    public ApplicationViewModel()
    {
        Settings.ReadOptions();
        waiting = new(this);
        Wizard = new(this);
        Overview = new(this);
        ConversionReview = new(this);
        ComparisonReview = new(this);
        ReplicationReview = new(this);
        Browser = new(this);
        Welcome = new(this);
        Progress = new(this);
        Account = new(this);
        scheduler = new(this);
        ConnectionEdit = new(this, Overview.ApplyConnectionChangeAsync);
        Onboarding = new(this);
        TrialActivation = new(this);
        TrialEnded = new(this);
        ConnectionHelp = new();
        // The licence check decides the whole startup path: licensed users get the theme, provider
        // report and onboarding or welcome screen, and everyone else goes straight to the trial
        // screens.
        LicenseActive = AppState.IsLicensed();
        if (LicenseActive)
        {
            AppHelpers.ApplyTheme(Settings);
            UpdateLicense();
            OleDbHelper.ReportInstalledOleDbProviders();
            // Onboarding is shown when the setting asks for it or when AppState.IsRunning() is
            // true; otherwise Welcome.
            if (Settings.ShowOnboarding || AppState.IsRunning())
                ShowOnboarding();
            else
                ShowWelcome();
            // Runs in the background after the first screen is already chosen, so the constructor
            // does not wait for the network check.
            ValidateLicenseOnStartup();
        }
        else
        {
            ShowTrial();
        }
        UpdateTitle();
    }
    /// <summary>
    /// Stores the window and, only for licensed users, opens a project passed as the first real
    /// command-line argument (GetCommandLineArgs puts the executable at index 0). Convert.ToString
    /// turns a null extension into an empty string, and only the file's extension is lower-cased
    /// before it is compared with ProjectFileExtension.
    /// </summary>
    public async Task OnLoadAsync(Window view)
    {
        ActiveView = (ApplicationView)view;
        if (!LicenseActive)
            return;

        var args = Environment.GetCommandLineArgs();
        if (args.Length < 2)
            return;
        var file = args[1];
        if (File.Exists(file) && Convert.ToString(Path.GetExtension(file)).ToLowerInvariant() == ProjectFileExtension)
        {
            Waiting.Start($"Opening {file} ...");
            await Welcome.OpenProjectFile(file);
        }
    }
    public string Licensee
    {
        get => _licensee;
        set => this.RaiseAndSetIfChanged(ref _licensee, value);
    }
    public bool LicenseActive
    {
        get => _licenseActive;
        set => _licenseActive = value;
    }
    private void ValidateLicenseOnStartup()
    {
        // The local async function is started and discarded, so startup never waits for it. UI
        // changes after the await go through Dispatcher.Invoke because the continuation need not
        // be on the UI thread.
        _ = MA(); async Task MA()
        {
            var licenseInfo = await LicenseGateway.FetchLicenseInfoAsync(AppState.ConnectionString());
            Application.Current.Dispatcher.Invoke(()=> UpdateLicense(false));
            // A null licenseInfo falls back to demo mode. For example, null with demo mode on
            // keeps the current screen, while null with demo mode off (or an answer with
            // IsValidToRun false) clears the cache and shows the trial.
            if (!(licenseInfo?.IsValidToRun ?? AppState.IsDemoMode()))
            {
                LicenseGateway.ClearCache();
                Application.Current.Dispatcher.Invoke(ShowTrial);
            }
            // Runs whether or not the licence turned out valid.
            Onboarding.Rebuild();
        }
    }
    public void UpdateLicense(bool calledFromAccount = true)
    {
        LicenseActive = AppState.IsLicensed();
        UpdateProjectFileFilter();
    }
    private void UpdateProjectFileFilter()
    {
        // With support active, the filter starts with the first resource string. Otherwise it is
        // null, and null plus a string in C# yields just the second string.
        ProjectFileFilter = AppState.IsSupportActive() ? StringResources.GetString(-1029267547) : null;
        ProjectFileFilter += StringResources.GetString(-1029267460);
    }
    public void ShowSettings()
    {
        // Tracking must start before the options screen opens so that HasOptionChanged can compare
        // against the starting values. The save callback stops tracking, saves, and recreates the
        // wizard pages only when ShowOnboarding changed.
        Settings.Model.StartTracking();
        var options = new OptionsViewModel(Settings.Model, () =>
        {
            Settings.Model.StopTracking();
            Settings.Save();
            if (Settings.Model.HasOptionChanged(Settings.Model.ShowOnboarding))
            {
                Wizard.CreatePages();
            }
            return Task.CompletedTask;
        });
        var savingViewModel = new SavingViewModel(this, "Settings", options);
        ShowScreen(savingViewModel);
    }
    public string ProjectFileExtension => StringResources.GetString(-1029267684);
    public string? ProjectFileFilter
    {
        get => _projectFileFilter;
        private set => this.RaiseAndSetIfChanged(ref _projectFileFilter, value);
    }
    internal ReplicationProject? Project
    {
        get => _project;
        // Assigning the same project is a no-op, so ReportProjectOpened fires once per distinct
        // project. ProjectType is raised as well because it is derived from Project.
        private set
        {
            if (Equals(_project, value))
                return;
            this.RaiseAndSetIfChanged(ref _project, value);
            this.RaisePropertyChanged(nameof(ProjectType));
            Project?.ReportProjectOpened();
        }
    }
    public bool ProjectActive
    {
        get => _projectActive;
        set
        {
            if (_projectActive == value)
                return;
            this.RaiseAndSetIfChanged(ref _projectActive, value);
        }
    }
    /// <summary>
    /// Falls back to Conversion when no project is open.
    /// </summary>
    public ReplicationProjectType ProjectType => Project?.Type ?? ReplicationProjectType.Conversion;
    public void ActivateProject()
    {
        MainContent = Overview;
        ProjectActive = true;
    }
    /// <summary>
    /// Sets the project produced by the wizard and rebuilds the overview with true, whereas opening
    /// a project file rebuilds it with false.
    /// </summary>
    public Task ApplyProjectWizardAsync(ReplicationProject projectIn)
    {
        Project = projectIn;
        return Overview.RebuildProject(true);
    }
    public void SetProject(ReplicationProject item) => Project = item;
    public void NewConversionProject()
    {
        Wizard.Start(ReplicationProjectType.Conversion);
        MainContent = Wizard;
    }
    public void NewDataReplicationProject()
    {
        Wizard.Start(ReplicationProjectType.Replication);
        MainContent = Wizard;
    }
    /// <summary>
    /// Asks for a file path through AppHelpers.OpenFile with a resource filter, saves the project
    /// there, and shows a success or error message from the returned result.
    /// </summary>
    private async Task ExportMetadata()
    {
        string filePath = null;
        if (AppHelpers.OpenFile(ref filePath, StringResources.GetString(-1029266575)))
        {
            var r = await Project.SaveToFileAsync(filePath);
            await (r.Ok ? Waiting.ShowSuccessAsync($"Metadata set exported to {filePath}.") : Waiting.ShowErrorAsync("Metadata set could not be exported with the next error:" + Environment.NewLine + r.ErrorMessage));
        }
    }
    private async Task SendTestEmail()
    {
        Waiting.Start("Sending a test e-mail ...");
        // Mail settings come from the current project's settings; the subject carries the build
        // label.
        ResultTuple r = await Mailer.SendAsync(Project.GetProjectSettings(), $"{AppState.BuildLabel()} Test Mail", "Test");
        if (r.Ok)
            await Waiting.ShowSuccessAsync("Test e-mail has been sent.\nPlease check your inbox!");
        else
            await Waiting.ShowErrorAsync(r.ErrorMessage);
    }
    public BaseReviewViewModel? CurrentReview
    {
        get => _currentReview;
        private set => this.RaiseAndSetIfChanged(ref _currentReview, value);
    }
    public Task ConvertAsync() => RunProject(ReplicationOperation.Conversion);
    public Task CompareDataAsync() => RunProject(ReplicationOperation.DataComparison);
    public Task SynchronizeDataAsync() => RunProject(ReplicationOperation.DataReplication);
    public Task ApplyComparedDataChangesAsync() => RunProject(ReplicationOperation.ComparedDiffReplication);
    /// <summary>
    /// Returns without doing anything unless a project is active and has at least one selected
    /// table. A null Project makes the lifted comparison false, so it also returns. It returns too
    /// when the progress screen is already showing, which prevents a second concurrent run.
    /// </summary>
    private async Task RunProject(ReplicationOperation operation)
    {
        if (!ProjectActive || !(Project?.CountSelectedTables() > 0) || MainContent == Progress)
            return;

        // Error and warning flags from the previous run are cleared before the new run.
        Overview.Tables.Items.ForEach(x =>
        {
            x.HasRunErrors = false;
            x.HasRunWarnings = false;
        });
        // Navigate to progress
        MainContent = Progress;
        // Execute
        var result = await Progress.RunAsync(operation);
        // Rebuild review on ok
        if (result.Ok)
        {
            // When the run fails, no review is picked and the progress screen stays visible. Both
            // replication operations share ReplicationReview.
            CurrentReview = operation switch
            {
                ReplicationOperation.Conversion => ConversionReview,
                ReplicationOperation.DataComparison => ComparisonReview,
                ReplicationOperation.DataReplication => ReplicationReview,
                ReplicationOperation.ComparedDiffReplication => ReplicationReview,
                _ => null,
            };

            RebuildReview(CurrentReview!, Progress);

            // The comparison review gets only the comparison time, while the replication review
            // gets both the comparison and replication times.
            switch (CurrentReview)
            {
                case ComparisonReviewViewModel conv:
                    conv.TotalComparisonTime = Progress.TotalComparisonTime.Humanize(true);
                    break;
                case ReplicationReviewViewModel repl:
                    repl.TotalComparisonTime = Progress.TotalComparisonTime.Humanize(true);
                    repl.TotalReplicationTime = Progress.TotalReplicationTime.Humanize(true);
                    break;
            }
            // Navigate to review
            MainContent = CurrentReview!;
        }
    }
    public bool IsShowingScheduler => MainContent == scheduler;
    public void ShowScheduler() => MainContent = scheduler;
    public void EditScheduledTask(ScheduledTasks.ScheduledTaskViewModel taskModel)
    {
        if (taskModel is not null)
            MainContent = taskModel;
    }
    /// <summary>
    /// Builds command-line switches only for options that differ from their defaults. Each fragment
    /// starts with a space, and path values are quoted. For example, a default log strategy with
    /// only DestinationFolder set to C:\Out gives ` -dst:"C:\Out"`.
    /// </summary>
    public StringBuilder GetTaskParameters(ScheduleOptions options)
    {
        StringBuilder taskParameters = new();
        if (options.LogSavingStrategy != default(LogSavingStrategy))
            taskParameters.Append($" -lg:{options.LogSavingStrategy.ToEnumMember()}");
        if (options.ProjectSources.HasContent())
            taskParameters.Append($" -src:\"{options.ProjectSources}\"");
        if (options.DestinationFolder.HasContent())
            taskParameters.Append($" -dst:\"{options.DestinationFolder}\"");
        if (options.ExportedMetadataFilename.HasContent())
            taskParameters.Append($" -xm:\"{options.ExportedMetadataFilename}\"");
        if (options.ExportedScriptsFilename.HasContent())
            taskParameters.Append($" -xs:\"{options.ExportedScriptsFilename}\"");
        if (options.ExportedLogFilename.HasContent())
            taskParameters.Append($" -xl:\"{options.ExportedLogFilename}\"");
        if (options.ExportedTransactionFilename.HasContent())
            taskParameters.Append($" -xt:\"{options.ExportedTransactionFilename}\"");
        return taskParameters.TrimEnd();
    }
    internal DravaTecAccountViewModel Account { get; }
    public WelcomeViewModel Welcome { get; }
    public DatabaseBrowserViewModel Browser { get; }
    public OverviewViewModel Overview { get; }
    internal ProjectWizardViewModel Wizard { get; }
    private ConversionReviewViewModel ConversionReview { get; }
    private ComparisonReviewViewModel ComparisonReview { get; }
    private ReplicationReviewViewModel ReplicationReview { get; }
    private ProgressViewModel Progress { get; }
    internal ConnectionEditViewModel ConnectionEdit { get; }
    internal OnboardingViewModel Onboarding { get; }
    private TrialActivationViewModel TrialActivation { get; }
    private TrialEndedViewModel TrialEnded { get; }
    public Connections.ConnectionHelpViewModel? ConnectionHelp
    {
        get => _connectionHelp;
        set => this.RaiseAndSetIfChanged(ref _connectionHelp, value);
    }
    /// <summary>
    /// Every navigation goes through this setter.
    /// </summary>
    public ReactiveObject? MainContent
    {
        get => _mainContent;
        set
        {
            // Re-assigning the current screen returns early, so nothing is pushed or raised.
            if (Equals(_mainContent, value))
                return;
            // Going to a workflow-level screen resets the history; any other screen records
            // the previous one, unless we are navigating back
            if (value is OverviewViewModel or WelcomeViewModel) 
                ReturnTo.Clear();
            else if (!_isReturnTo) 
                ReturnTo.Push(_mainContent);
            _mainContent = value;
            this.RaisePropertyChanged();
            // IsShowingScheduler is derived from MainContent, so it must be raised with every
            // change.
            this.RaisePropertyChanged(nameof(IsShowingScheduler));
        }
    }
    public ApplicationView? ActiveView
    {
        get => _activeView;
        private set => this.RaiseAndSetIfChanged(ref _activeView, value);
    }
    /// <summary>
    /// Pops the previous screen and assigns it with _isReturnTo set, so the screen being left is
    /// not pushed again. For example, Welcome then Settings then Back pops Welcome, and assigning
    /// Welcome clears the history anyway.
    /// </summary>
    public void Back()
    {
        if (ReturnTo.Count > 0)
        {
            _isReturnTo = true;
            var view = ReturnTo.Pop();

            MainContent = view;

            _isReturnTo = false;
        }
    }
    public void ShowScreen(ReactiveObject screen)
    {
        MainContent = screen;
    }
    public void ShowWelcome()
    {
        MainContent = Welcome;
    }
    public void ShowOverview()
    {
        // Without an active project, this falls back to Welcome.
        MainContent = ProjectActive ? Overview : Welcome;
    }
    public void ShowAccount()
    {
        Account.Rebuild();
        MainContent = Account;
    }
    internal void ShowOnboarding()
    {
        // Rebuild returns whether onboarding has something to show; if not, Welcome is used.
        MainContent = Onboarding.Rebuild() ? Onboarding : Welcome;
    }
    public void ShowTrial()
    {
        // History is cleared so Back cannot return to a licensed screen from the trial flow.
        ReturnTo.Clear();
        // When both AppState checks are true, the trial-ended screen is shown with an error text;
        // otherwise the activation screen is shown.
        if (AppState.IsRunning() && AppState.IsLicenseOutdated())
        {
            string error =  AppState.IsLicenseOutdated() ? "trial already used" : "trial expired";
            TrialEnded.Error = error;
            MainContent = TrialEnded;
            return;
        }
        ShowTrialActivation();
    }
    public void ShowTrialActivation()
    {
        MainContent = TrialActivation;
    }
    public void ShowCodeActivation(bool fromAccount = false)
    {
        // A new activation view model is created on each call, carrying whether it came from the
        // account screen.
        MainContent = new ActivateCodeViewModel(this, fromAccount);
    }
    public void ActivateFromAccount()
    {
        ShowCodeActivation(true);
    }
    public Task BrowseAsync(IDatabase database, ConnectionSide side)
    {
        // The browser screen is shown before its content is populated.
        MainContent = Browser;
        return Browser.PopulateAsync(database, side);
    }
    public void Refresh() => MainContent = MainContent;
    public BusyIndicator Waiting => waiting;
    public bool IsWaiting
    {
        get => _isWaiting;
        // Raising the flag to true pumps the dispatcher once so the busy indicator can render
        // before the caller continues with its work.
        set
        {
            if (_isWaiting == value)
                return;
            this.RaiseAndSetIfChanged(ref _isWaiting, value);
            if (_isWaiting)
                DoEvents();
        }
    }
    /// <summary>
    /// Ends the busy indicator and then navigates, in that order.
    /// </summary>
    public void EndWaitingTo(ReactiveObject model)
    {
        Waiting.Done();
        MainContent = model;
    }
    public Task GetTableMetadata(params QualifiedName[] tableName)
    {
        return Overview.RebuildMetadataAsync(tableName);
    }
    public string? Maintenance
    {
        get => _maintenance;
        set => this.RaiseAndSetIfChanged(ref _maintenance, value);
    }
    public string Title
    {
        get => _title;
        set => this.RaiseAndSetIfChanged(ref _title, value);
    }
    public void UpdateTitle()
    {
        Title = AppState.BuildTitle(ProjectActive ? Overview.ProjectFilename : String.Empty);
    }
    private void RebuildReview(BaseReviewViewModel review, ProgressViewModel progress)
    {
        review.Rebuild(Project,
            progress.ElapsedSeconds,
            progress.WorkersMaxUsed,
            progress.RequestedStop,
            progress.HasFatalError,
            progress.GetObjectErrors(),
            progress.GetObjectWarnings());
    }

    /// <summary>
    /// Pushes a nested dispatcher frame and queues a Background-priority callback that ends it.
    /// Work queued at higher priority, such as rendering, therefore runs before the frame exits and
    /// control returns.
    /// </summary>
    public static void DoEvents()
    {
        var frame = new DispatcherFrame();
        Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, new DispatcherOperationCallback(f => { ((DispatcherFrame)f).Continue = false; return null; }), frame);
        Dispatcher.PushFrame(frame);
    }

    /// <summary>
    /// Any exception from opening is sent to telemetry and turned into a failure result.
    /// CheckResult then reports the result, and Overview is shown only on success.
    /// </summary>
    public async Task<ResultTuple> OpenProjectAsync(string fileName, Action<string> callback)
    {
        Waiting.Start("Reading project file ...");
        ResultTuple result;
        try
        {
            result = await OpenProjectImpl(fileName, callback);
        }
        catch (Exception p_err)
        {
            TelemetrySvc.Send(TelemetryEventType.ProjectOpen, p_err, "ApplicationViewModel.OpenProjectAsync");
            result = ResultTuple.Failure($"There was an error when opening project file: {fileName}", p_err, "Open Project Error");
        }
        await Waiting.CheckResult(result);
        if (result.Ok)
            MainContent = Overview;
        return result;
    }
    /// <summary>
    /// Assigning Project raises its change notifications and reports the open before any connection
    /// is tried.
    /// </summary>
    async Task<ResultTuple> OpenProjectImpl(string fileName, Action<string> callback)
    {
        var project = await ReplicationProject.OpenProjectAsync(fileName, false, null);
        Project = project;

        // Every source database is tested, then the primary database is tested as the target. Each
        // one is disconnected afterwards, so only the validity flags remain.
        foreach (var source in Project.GetDatabases())
            await TestConnectionAsync(source, true);
        await TestConnectionAsync(Project.GetPrimaryDatabase(), false);

        await RebuildProjectAsync();
        return ResultTuple.Success;

        async Task RebuildProjectAsync()
        {
            await Overview.RebuildProject(false);
            MainContent = Overview;
            UpdateTitle();
        }

        async Task TestConnectionAsync(IDatabase db, bool isSource)
        {
            string side = isSource ? "Source" : "Target";
            // The callback receives a progress line per database; a null callback is skipped.
            callback?.Invoke($"{side} database > Connecting to {db.Engine.Name} ...");
            var result = await db.TryConnectAsync();
            if (isSource)
                Project.SourceConnectionValid = result.Ok;
            else
                Project.TargetConnectionValid = result.Ok;
            db.Disconnect();
        }
    }
    internal void PushProjectToRecents()
    {
        // A project with the default type gets Conversion set in its settings before the recents
        // entry is added.
        if (Project.Type == default(ReplicationProjectType))
        {
            Project.GetProjectSettings().SetProjectType(ReplicationProjectType.Conversion);
        }
        var type = Project.Type.ToEnumMember();
        Welcome.RecentProjects.Add(Project.GetFallbackName(), type, Project.BuildEngineSummary());
    }
    /// <summary>
    /// Comparison data is unloaded and the overview cleared even when no project is open. Welcome
    /// and the title refresh happen only if a project was set. ProjectActive is already false by
    /// then, so the title is built without a file name.
    /// </summary>
    public void CloseProject()
    {
        ComparisonReview?.UnloadData();
        Overview.ClearProjectData();
        ProjectActive = false;
        CurrentReview = null;
        if (Project is not null)
        {
            Project = null;
            ShowWelcome();
            UpdateTitle();
        }
    }
    /// <summary>
    /// The project settings are initialised with the current databases, and three option buttons
    /// are rewired: the test-mail button sends a test e-mail, the reset button exports metadata,
    /// and the run button picks a folder that becomes the base path.
    /// </summary>
    public void ShowProjectOptions()
    {
        var options = Project.GetProjectSettings();
        var optionsModel = options.Model;
        options.Initialize(Project.GetDatabases(), Project.GetPrimaryDatabase(), null);
        optionsModel.TestMailButtonOption().OnButtonClick = () => SendTestEmail().RunAndForget();
        optionsModel.ResetButtonOption().OnButtonClick = () => ExportMetadata().RunAndForget();
        optionsModel.RunButtonOption().OnButtonClick = () =>
        {
            string defaultFolder = default;
            if (AppHelpers.OpenFolder(ref defaultFolder))
                options.SetBasePath(defaultFolder);
        };
        var optionsView = new OptionsViewModel(optionsModel, () =>
        {
            if (optionsModel.HasOptionChanged(options.Model.ParallelDegreeOption()))
            {
                Project.GetDatabases().ForEach(x => x.ParentServer.Connection.CommandTimeoutSeconds = options.GetParallelCount());
                Project.GetPrimaryDatabase().ParentServer.Connection.CommandTimeoutSeconds = options.GetParallelCount();
            }
            // On save, the overview is rebuilt and told whether table creation or tracked options
            // changed.
            return Overview.RebuildProject(options.HasTableCreationChanged(), options.HasTrackedChanges());
        });
        var savingViewModel = new SavingViewModel(this, "Project Options", optionsView);
        ShowScreen(savingViewModel);
    }
}
