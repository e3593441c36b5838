/*
 * Drives the new-project wizard. It builds three pages: source engine, target engine and review.
 * Each engine page runs a validation when the user moves forward. That validation checks the
 * chosen connection settings, fills in default file or folder paths for a file-based target, opens
 * and closes a real connection, and keeps the created IDatabase in sourceDatabase or
 * targetDatabase. The review page reads those two databases, and Finish combines them with the
 * performance options into a ReplicationProject, saves the onboarding setting and activates the
 * project. Start(type) must run before each session, because it resets the pages and sets the
 * project type that target validation and project generation read.
 */
using System;
using System.IO;
using System.Reactive.Linq;
using System.Threading.Tasks;
using System.Windows.Controls;
using System.Windows.Forms;
using FullConvert.ViewModels.Connections;
using FullConvert.Views;
using FullConvert.Views.Wizard;
using Meta.Interfaces;
using MetaAdapter.Dbs.Sqlite;
using ReactiveUI;
using Util;
using Util.Extensions;
using Application = System.Windows.Forms.Application;
using MetaAdapter;
using Meta;
using Meta.ConnInfos;
using Meta.FileStorage;
using Util.Telemetry;
using Util.Telemetry.Events;
using Helper = Util.Helper;

namespace FullConvert.ViewModels.Wizard
{
    public class ProjectWizardViewModel : DatabaseWizardViewModel
    {
        /// <summary>
        /// Assigned by SourceValidation and TargetValidation before the connection attempt, so each
        /// holds the database from the most recent validation attempt, even one whose connection
        /// failed.
        /// </summary>
        IDatabase sourceDatabase;
        IDatabase targetDatabase;

        private string sourceDescription;
        private string targetDescription;
        private string sourceDisplayName;
        private string targetDisplayName;
        private bool fetchMetaOnlyForSelectedTables;
        private bool parallelWorkers;
        private bool neverCountRecords;
        private bool showOnboarding;
        private string finishOptionText;
        private ReplicationProjectType replicationProjectType;
        private bool isConversion;
        private string projectTypeName;
        private bool performanceSettingsExpanded;

        /// <summary>
        /// The pages are built once here; Start later only resets their state.
        /// </summary>
        public ProjectWizardViewModel(ActivationHost main) : base(main)
        {
            CreatePages();
        }

        /// <summary>
        /// Both casts depend on CreatePages adding the source page first and the target page
        /// second.
        /// </summary>
        public EngineSelectionView Source => (EngineSelectionView)Pages[0].Control;
        public EngineSelectionView Target => (EngineSelectionView)Pages[1].Control;

        /// <summary>
        /// Rebuilds the page list from scratch, dropping the engine choices held by the previous
        /// selection view models. Each engine page carries a validation delegate and no page
        /// handler. The review page is the reverse: its handler copies the engine names and
        /// descriptions from the validated databases.
        /// </summary>
        public void CreatePages()
        {
            EngineSelectionViewModel sourceEngineSelection = new EngineSelectionViewModel(App, false);
            EngineSelectionViewModel targetEngineSelection = new EngineSelectionViewModel(App, true);

            Pages.Clear();
            Pages.Add(new WizardPage("Source Engines", new EngineSelectionView(sourceEngineSelection), null!, () => EngineValidation(true), false));
            Pages.Add(new WizardPage("Target Engines", new EngineSelectionView(targetEngineSelection), null!, () => EngineValidation(false), false));
            Pages.Add(new WizardPage("Review", new ProjectWizardReviewView(this), control =>
            {
                // Reached only after both engine pages passed validation, so both database fields
                // are set; a null description is shown as empty text.
                SourceEngine = $"{sourceDatabase.Engine}";
                SourceDescription = sourceDatabase.Description ?? string.Empty;
                TargetEngine = $"{targetDatabase.Engine}";
                TargetDescription = targetDatabase.Description ?? string.Empty;

                return Task.CompletedTask;
            }, null!, false));

            // The checkbox starts from the saved setting; SaveSettings writes it back on Finish
            // and on Cancel.
            ShowOnboarding = App.Settings.ShowOnboarding;
        }

        public void RebuildLicence()
        {
            CreatePages();
        }

        public string SourceDescription
        {
            get => sourceDescription;
            set => SetAndNotify(ref sourceDescription, value);
        }

        public string TargetDescription
        {
            get => targetDescription;
            set => SetAndNotify(ref targetDescription, value);
        }

        public string SourceEngine
        {
            get => sourceDisplayName;
            set => SetAndNotify(ref sourceDisplayName, value);
        }

        public string TargetEngine
        {
            get => targetDisplayName;
            set => SetAndNotify(ref targetDisplayName, value);
        }

        /// <summary>
        /// Connects only to prove the settings work and disconnects straight away. The database's
        /// Info is then copied back into the current selection, so the page shows whatever the
        /// attempt filled in. The buttons stay disabled and the selection shows its connecting
        /// state until the attempt completes.
        /// </summary>
        private async Task<ResultTuple> ValidateConnectionAsync(IDatabase db)
        {
            ButtonsEnabled = false;
            CurrentEngineSelection.ErrorMessage = string.Empty;
            CurrentEngineSelection.IsConnecting = true;

            ResultTuple result = await db.TryConnectAsync();

            db.Disconnect();

            CurrentEngineSelection.Connection.Info = db.Info;
            CurrentEngineSelection.IsConnecting = false;
            ButtonsEnabled = true;

            App.EndWaitingTo(this);

            return result;
        }

        /// <summary>
        /// Validation delegate for both engine pages, run in this order: require an engine, fill in
        /// and write back default paths on the target, check the settings themselves, then open a
        /// real connection through SourceValidation or TargetValidation. Any exception becomes a
        /// failed result, so the wizard stays on the page.
        /// </summary>
        private async Task<ResultTuple> EngineValidation(bool isSource)
        {
            ResultTuple result = ResultTuple.Success;
            EngineSelectionViewModel? engineSelection = null;
            string typeDesc = isSource ? Strings.Source : Strings.Target;
            ConnInfo? connInfo = null;

            try
            {
                engineSelection = CurrentEngineSelection;

                if (engineSelection != null && !engineSelection.HasActiveEngine)
                {
                    return ResultTuple.Failure(Strings.WizSelEngine + typeDesc + Strings.WizPleaseSelect2, Strings.ValidationNullSelection);
                }

                connInfo = isSource ? Source.Model.Connection.Info : Target.Model.Connection.Info;

                // Only the target is adjusted, since it may name a file or folder that does not
                // exist yet; the adjusted info is written back so the page shows the path that
                // will be used.
                if (!isSource)
                {
                    SanitizeTarget(ref connInfo);

                    Target.Model.Connection.Info = connInfo;
                }

                if (result.Ok)
                {
                    result = AppHelpers.ValidateConnection(connInfo, isSource);
                }

                // Access connections also get an explicit connection test through AppHelpers
                // before the real connection is opened.
                if (result.Ok && connInfo.Type == EngineType.Access)
                {
                    result = await AppHelpers.TestConnectionAsync(connInfo, App.Waiting);
                }

                if (result.Ok)
                {
                    App.Waiting.Start(Strings.ValidatingThe + typeDesc + Strings.Database);
                    // Lets the Windows Forms message loop process pending messages so the waiting
                    // message can appear before the awaited validation starts.
                    Application.DoEvents();
                    result = await (isSource ? SourceValidation(connInfo) : TargetValidation(connInfo));
                }
            }
            catch (Exception ex)
            {
                result = ResultTuple.Failure(ex.Message, Strings.ValidationNullSelection);
            }
            finally
            {
                // Telemetry and the connection report run on every outcome, including exceptions;
                // a failure also asks the selection view model for connection help.
                IDatabase dbSpec = isSource ? sourceDatabase : targetDatabase;
                string driver = dbSpec is MetaAdapter.Dbs.Odbc.OdbcDatabase odbc ? odbc.Driver : null!;

                if (result.Ok)
                {
                    TelemetrySvc.Send(new WizConnEvent(isSource, BaseEngine.CodeFromType(dbSpec.Engine.Type), dbSpec.Version, driver));
                    connInfo?.Report(isSource, Strings.Success, driver, null);
                }
                else
                {
                    connInfo?.Report(isSource, Strings.Success, driver, result.ErrorMessage);
                    await GetConnectionHelp(engineSelection, result.ErrorMessage);
                }

                App.EndWaitingTo(this);
            }

            return result;
        }

        /// <summary>
        /// Replaces any source database from an earlier attempt with one built from the current
        /// settings.
        /// </summary>
        private async Task<ResultTuple> SourceValidation(ConnInfo connInfo)
        {
            App.Waiting.Start(Strings.ConnectingToYourSourceDatabase);
            sourceDatabase = Creator.NewDatabase(connInfo);

            return await ValidateConnectionAsync(sourceDatabase);
        }

        /// <summary>
        /// A missing target is offered for creation only when the engine can create a blank
        /// database and can list its databases. If the user declines, validation still runs and
        /// decides whether the connection works.
        /// </summary>
        private async Task<ResultTuple> TargetValidation(ConnInfo connInfo)
        {
            App.Waiting.Start(Strings.ConnectingToYourTargetDatabase);

            targetDatabase = Creator.NewDatabase(connInfo);

            if (targetDatabase.CanCreateBlankDatabase && targetDatabase is IDatabaseList dbList && !await dbList.DatabaseExists())
            {
                if (await App.Waiting.PromptAsync(Strings.TheWizardDetectedThatYourConfiguredTargetDatabaseDoesn))
                {
                    App.Waiting.Start(Strings.CreatingNewDatabaseForTypeSel + BaseEngine.NameFromType(connInfo.Type) + Strings.InstanceSel);
                    await targetDatabase.CreateDatabaseAsync(connInfo, null);
                }
            }

            App.Waiting.Message = Strings.NowWellValidateYourTargetDatabaseSA;

            ResultTuple result = await ValidateConnectionAsync(targetDatabase);

            if (result.Ok)
            {
                // Needs sourceDatabase from the source page, so the source must be validated
                // first. A conversion aimed at its own source only sets the overview flag and
                // warns; the wizard still continues.
                if (projectType == ReplicationProjectType.Conversion && sourceDatabase.IsSameAs(targetDatabase))
                {
                    App.Overview.SourceAndTargetSame = true;
                    await App.Waiting.ShowMessageAsync($"Source and target would be the same - this isn't recommended!{Environment.NewLine}{Environment.NewLine}If this is a real conversion, we'll change to continuous replication since conversion mode can't target the same database as the source.{Environment.NewLine}{Environment.NewLine}SA", null);
                }

                if (connInfo != null && connInfo.UsesStorage)
                {
                    // The property pattern skips the warning when StorageConnInfo is null, and
                    // also when data handling is ClearStorage or UseExistingData.
                    if (connInfo.StorageConnInfo is { DataHandling: not StorageDataHandling.ClearStorage and not StorageDataHandling.UseExistingData })
                    {
                        await App.Waiting.ShowMessageAsync($"If this job is just a one time conversion, we recommend checking the option to clear the storage and load it fresh.{Environment.NewLine}{Environment.NewLine}The current settings might make the load skip already uploaded files. SA", null);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// File-based engines get a default file carrying the engine's extension and an existing
        /// parent folder; Json and Firebird get a folder instead. Every other engine type passes
        /// through unchanged. The parameter is ref because the helpers replace info with a copy
        /// built by a with expression.
        /// </summary>
        private static void SanitizeTarget(ref ConnInfo info)
        {
            switch (info.Type)
            {
                case EngineType.SQLite:
                    EnsureDatabaseFile(ref info, BaseEngine.FileExtensionLdb);
                    break;

                case EngineType.Access:
                    EnsureDatabaseFile(ref info, ".accdb");
                    break;

                case EngineType.CSV:
                    EnsureDatabaseFile(ref info, ".csv");
                    break;

                case EngineType.Json:
                    EnsureDatabaseDirectory(ref info);
                    break;

                case EngineType.SQLCE:
                    EnsureDatabaseFile(ref info, ".sdf");
                    break;

                case EngineType.Parquet:
                    EnsureDatabaseFile(ref info, ".parquet");
                    break;

                case EngineType.Duckdb:
                    EnsureDatabaseFile(ref info, ".duckdb");
                    break;

                case EngineType.Firebird:
                    EnsureDatabaseDirectory(ref info);
                    break;
            }
        }
        /// <summary>
        /// Does nothing without a selection view model. Otherwise it asks that model for help on
        /// the error, passing wizard as the origin. It opens the help screen only if the answer has
        /// a message or a link, or a dismiss text that differs from the standard one. Since
        /// &amp;&amp; binds tighter than ||, the comparison with the standard text applies to that
        /// last clause alone.
        /// </summary>
        private async Task GetConnectionHelp(EngineSelectionViewModel? engineSelection, string errorMessage)
        {
            if (engineSelection == null)
            {
                return;
            }

            await engineSelection.ReachForHelpAsync(errorMessage, AppState.ConnectionString(), "wizard");
            App.EndWaitingTo(this);

            ConnectionHelpInfo? info = engineSelection.HelpInfo;

            if (info != null)
            {
                if (info.Message.HasContent() || info.Url.HasContent() || info.DismissText.HasContent() && !info.DismissText.EqualsSimple(Strings.WizDismissConnHelp))
                {
                    App.ShowScreen(new ConnectionHelpViewModel(info));
                }
            }
        }

        public bool FetchMetaOnlyForSelectedTables
        {
            get => fetchMetaOnlyForSelectedTables;
            set => SetAndNotify(ref fetchMetaOnlyForSelectedTables, value);
        }

        public bool ParallelWorkers
        {
            get => parallelWorkers;
            set => SetAndNotify(ref parallelWorkers, value);
        }

        public bool NeverCountRecords
        {
            get => neverCountRecords;
            set => SetAndNotify(ref neverCountRecords, value);
        }

        public bool ShowOnboarding
        {
            get => showOnboarding;
            set => SetAndNotify(ref showOnboarding, value);
        }

        /// <summary>
        /// The finish button text is the same for every project type.
        /// </summary>
        private void SetupFinishText()
        {
            FinishText = Strings.WizFinishAndStartTheJob;
        }

        /// <summary>
        /// GenerateProject catches and logs its own exceptions, so saving settings always follows
        /// it; the project is activated only when generation succeeded.
        /// </summary>
        public async Task Finish()
        {
            ResultTuple result = await GenerateProject();
            SaveSettings();
            if (result.Ok)
            {
                App.ActivateProject();
            }
        }

        public string FinishOptionText
        {
            get => finishOptionText;
            set => SetAndNotify(ref finishOptionText, value);
        }

        /// <summary>
        /// Private, yet it raises change notifications under the name projectType; Start sets it,
        /// and TargetValidation and GenerateProject read it.
        /// </summary>
        private ReplicationProjectType projectType
        {
            get => replicationProjectType;
            set => SetAndNotify(ref replicationProjectType, value);
        }

        /// <summary>
        /// The base holds an ActivationHost; this cast throws InvalidCastException unless the host
        /// passed to the constructor is an ApplicationViewModel.
        /// </summary>
        private new ApplicationViewModel App => (ApplicationViewModel)base.App;

        public bool IsConversion
        {
            get => isConversion;
            set => SetAndNotify(ref isConversion, value);
        }

        /// <summary>
        /// These three are recomputed from AppState on every read and raise no change
        /// notifications.
        /// </summary>
        public bool IsTrial => AppState.IsRunning();
        public bool IsUltimate => AppState.IsPremium();
        public bool IsUltimateAndNotTrial => IsUltimate && !IsTrial;
        
        public string ProjectTypeName
        {
            get => projectTypeName;
            set => SetAndNotify(ref projectTypeName, value);
        }

        public bool PerformanceSettingsExpanded
        {
            get => performanceSettingsExpanded;
            set => SetAndNotify(ref performanceSettingsExpanded, value);
        }

        /// <summary>
        /// Must run before each wizard session. Base Start returns to the first page and resets
        /// navigation. The project type is handed to the target selection model as well, and
        /// ParallelWorkers defaults to on only for premium. Clearing both active engines makes the
        /// user pick them again, which EngineValidation requires.
        /// </summary>
        public void Start(ReplicationProjectType type)
        {
            TelemetrySvc.Send(new WizStartEvent(type.ToEnumMember()));
            Start();

            PerformanceSettingsExpanded = false;
            Target.Model.ProjectType = type;
            projectType = type;

            IsConversion = projectType == ReplicationProjectType.Conversion;
            FinishOptionText = IsConversion ? Strings.ControlTextQuickAndDirectConversionFinish : Strings.ContinuousReplicationWillScheduleAnAutoupda;

            SetupFinishText();
            
            ProjectTypeName = type.DisplayName();

            ParallelWorkers = AppState.IsPremium();

            Source.Model.ActiveEngine = EngineType.Unknown;
            Target.Model.ActiveEngine = EngineType.Unknown;

            Source.Model.HasErrorMessage = false;
            Source.Model.IsDatabaseDisabled = false;
            Target.Model.HasErrorMessage = false;
            Target.Model.IsDatabaseDisabled = false;
        }

        /// <summary>
        /// Settings are saved before the base returns to the overview, so the onboarding choice
        /// persists even when the wizard is abandoned.
        /// </summary>
        public override void Cancel()
        {
            SaveSettings();
            base.Cancel();
        }

        private void SaveSettings()
        {
            App.Settings.ShowOnboarding = ShowOnboarding;
            App.Settings.Save();
        }

        /// <summary>
        /// Builds the project from the two databases kept by validation, so both engine pages must
        /// have been validated first.
        /// </summary>
        public async Task<ResultTuple> GenerateProject()
        {
            try
            {
                // Parallel workers count only for premium. Traced through the formula: 8
                // processors give min(16, 7) = 7; 1 processor gives min(16, 0) = 0, raised to 1;
                // 32 processors are capped at 16. Without premium or with the option off, the
                // count is 1.
                int maxWorkerThreads = AppState.IsPremium() && ParallelWorkers ? Math.Max(1, Math.Min(16, Environment.ProcessorCount - 1)) : 1;

                ReplicationOptionsViewModel projectInfo = new ReplicationOptionsViewModel(projectType)
                {
                    FetchMetaOnlyForSelectedTables = FetchMetaOnlyForSelectedTables,
                    NeverCountRecords = NeverCountRecords
                };
                
                // The worker count computed above is what gets passed here.
                projectInfo.SetRowLimit(maxWorkerThreads);

                ReplicationProject project = new ReplicationProject();
                // Random.Next(int.MaxValue) yields a value from 0 to int.MaxValue - 1; a freshly
                // generated Guid is stored alongside it.
                project.SetProjectId(new Random().Next(int.MaxValue));
                project.SetProjectUuid(Guid.NewGuid());
                project.SetProjectSettings(projectInfo);
                // Both connections are marked valid and assigned without further checks, relying
                // on the engine pages, which only advance once their validation succeeds.
                project.SourceConnectionValid = true;
                project.TargetConnectionValid = true;
                project.AssignConnectionsUnchecked(sourceDatabase, targetDatabase);

                RecordWizardFinish(project, sourceDatabase, targetDatabase);

                await App.ApplyProjectWizardAsync(project);
            }
            catch (Exception ex)
            {
                TelemetrySvc.Send(TelemetryEventType.AppError, ex, TelemetryEventType.WizFinish.ToEnumMember());
                Helper.DebugLog(ex, null, Strings.UnableToGenerateProject);
                return ResultTuple.Failure(ex.Message, Strings.UnableToGenerateProject);
            }

            return ResultTuple.Success;
        }

        /// <summary>
        /// An empty or blank path becomes an Output folder on the desktop; the folder is then
        /// created, which does nothing if it already exists.
        /// </summary>
        internal static void EnsureDatabaseDirectory(ref ConnInfo info)
        {
            if (info.Database.IsNullOrWhiteSpace())
            {
                info = info with { Database = Path.Combine(Helper.DesktopFolder, "Output") };
            }

            Directory.CreateDirectory(info.Database);
        }

        /// <summary>
        /// Traced for ".csv": a blank path becomes Output.csv on the desktop; a path without an
        /// extension such as C:\data\out becomes C:\data\out.csv; a path that already has any
        /// extension is kept as is. Only a non-empty parent folder is created, so a bare file name
        /// such as out.csv creates nothing.
        /// </summary>
        internal static void EnsureDatabaseFile(ref ConnInfo info, string ext)
        {
            if (info.Database.IsNullOrWhiteSpace())
            {
                info = info with { Database = Path.Combine(Helper.DesktopFolder, "Output" + ext) };
            }

            if (!Path.HasExtension(info.Database))
            {
                info = info with { Database = info.Database + ext };
            }

            string directory = Path.GetDirectoryName(info.Database);

            if (directory.HasContent())
            {
                Directory.CreateDirectory(directory);
            }
        }

        /// <summary>
        /// ODBC driver names are included only when a database is an OdbcDatabase, otherwise null.
        /// The finish event and the project-created report use the same two databases.
        /// </summary>
        internal static void RecordWizardFinish(ReplicationProject project, IDatabase sourceDb, IDatabase targetDb)
        {
            string sourceDriver = sourceDb is MetaAdapter.Dbs.Odbc.OdbcDatabase odbc ? odbc.Driver : null;
            string targetDriver = targetDb is MetaAdapter.Dbs.Odbc.OdbcDatabase odbc2 ? odbc2.Driver : null;

            TelemetrySvc.Send(new WizFinishEvent(project.Type.ToEnumMember(), BaseEngine.CodeFromType(sourceDb.Engine.Type), sourceDb.Version, sourceDriver, BaseEngine.CodeFromType(targetDb.Engine.Type), targetDb.Version, targetDriver));

            project.ReportProjectCreated(TelemetryHelper.Sanitize(DateTime.UtcNow), null);
        }
    }
}
