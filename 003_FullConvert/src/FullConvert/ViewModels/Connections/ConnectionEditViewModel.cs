/*
 * Runs the connection-edit screen for either a source or a target database. Rebuild fills the
 * screen from an existing database, and Connect validates and tests the connection the user
 * entered. For a target, Connect may offer to create a missing database and warns about storage
 * data handling; for a source, a missing database is an error. A successful test passes a
 * disconnected database to the callback given at construction. A failed test shows the error and
 * then a help screen built from it.
 */
using Meta;
using Meta.FileStorage;
using Meta.Interfaces;
using System;
using System.Threading.Tasks;
using MetaAdapter;
using MetaAdapter.Dbs.Odbc;
using Util;
using Util.Extensions;
using Util.Telemetry;

namespace FullConvert.ViewModels.Connections
{
    public class ConnectionEditViewModel : NotifyingModel
    {
        private readonly ActivationHost _application;
        private readonly Func<IDatabase, Task> _applyEditCallback;
        private readonly BusyIndicator _waiting;

        public ConnectionEditViewModel(ActivationHost application, Func<IDatabase, Task> applyEditCallback)
        {
            _application = application;
            _applyEditCallback = applyEditCallback;
            // The application must also be an IBrowserViewModel; otherwise this cast throws, and
            // the object cannot be built.
            _waiting = ((IBrowserViewModel)application).Waiting;
        }

        private EngineSelectionViewModel engineSelection;

        public EngineSelectionViewModel EngineSelection
        {
            get => engineSelection;
            set
            {
                if (Equals(engineSelection, value))
                    return;
                engineSelection = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.EngineSelection);
            }
        }

        private string title;

        public string Title
        {
            get => title;
            set
            {
                if (string.Equals(title, value, StringComparison.Ordinal))
                    return;
                title = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Title);
            }
        }

        private bool isButtonsEnabled;

        public bool ButtonsEnabled
        {
            get => isButtonsEnabled;
            set
            {
                if (isButtonsEnabled == value)
                    return;
                isButtonsEnabled = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.ButtonsEnabled);
            }
        }

        public async Task Connect()
        {
            // Reads the info of whichever panel is shown, so Rebuild must have set EngineSelection
            // first.
            ConnInfo info = EngineSelection.Connection.Info;

            try
            {
                IDatabase db = Creator.NewDatabase(info);

                // validate the info object, if invalid return an error
                ResultTuple valid = AppHelpers.ValidateConnection(info, EngineSelection.IsSource);
                if (valid.Failed)
                {
                    EngineSelection.ErrorMessage = valid.ErrorMessage;
                    return;
                }

                // Special case for Access
                if (info.Type == EngineType.Access)
                {
                    // Access gets an extra connection test before the shared flow. A failure there
                    // stops Connect before the buttons are disabled.
                    ResultTuple res = await AppHelpers.TestConnectionAsync(info, _waiting);
                    if (res.Failed)
                    {
                        await _waiting.ShowErrorAsync(res.ErrorMessage);
                        return;
                    }
                }

                _waiting.Start("Connecting");
                // The finally block re-enables the buttons and ends the indicator on every exit,
                // including the early returns.
                ButtonsEnabled = false;

                EngineSelection.ErrorMessage = string.Empty;

                // If the database list does not apply to this engine (e.g the engine requires a file to operate on) 
                // or the database already exists then no need to create it.
                bool alreadyExists = db is not IDatabaseList dl || await dl.DatabaseExists();

                if (IsTarget)
                {
                    // Creation needs all three things: a missing database, an engine that can
                    // create a blank one, and the user's consent. If the user declines, the
                    // connection test still runs.
                    if (!alreadyExists && db.CanCreateBlankDatabase && await _waiting.PromptAsync("Create New Database?"))
                    {
                        _waiting.Start($"Creating new {BaseEngine.NameFromType(info.Type)} database");
                        await db.CreateDatabaseAsync(info);
                    }

                    if (db.Info?.UsesStorage == true)
                    {
                        StorageDataHandling? dataHandling = db.Info.StorageConnInfo?.DataHandling;
                        // The warning appears only when a data handling value is set and is
                        // neither CopyFromSourceDatabase nor None.
                        if (dataHandling is not (null or StorageDataHandling.CopyFromSourceDatabase or StorageDataHandling.None))
                            await _waiting.ShowMessageAsync("Storage Data Migration overriden as a filename has been specified.\nYou may need to Clear Data at Destination in the Options.");
                    }
                }
                else
                {
                    if (!alreadyExists)
                    {
                        await _waiting.ShowErrorAsync("The database does not exist");
                        return;
                    }
                }

                _waiting.Message = "Connection Test";

                ResultTuple res1 = await db.TryConnectAsync();
                // The ODBC driver name, or null for any other database, is passed into the report.
                string od = (db as OdbcDatabase)?.Driver;

                if (res1.Ok)
                {
                    db.Info.Report(!IsTarget, "ConnectionTest", od);

                    // The database is disconnected before the callback, so the callback receives
                    // it unconnected.
                    db.Disconnect();
                    await _applyEditCallback(db);
                }
                else
                {
                    db.Info.Report(!IsTarget, "ConnectionTest", od, res1.ErrorMessage);

                    EngineSelection.ErrorMessage = res1.ErrorMessage;
                    // The error stays on the selection screen, and the help screen is shown on
                    // top.
                    await GetConnectionHelp(res1.ErrorMessage);
                }
            }
            catch (Exception e)
            {
                // Exceptions from any step, including the callback, are sent to telemetry and
                // shown as an error instead of propagating.
                TelemetrySvc.Send(TelemetryEventType.ConnError, e, "ConnectionTest");
                await _waiting.ShowErrorAsync(e.Message);
            }
            finally
            {
                ButtonsEnabled = true;
                _waiting.Done();
            }
        }

        public void Back()
        {
            // Leaves without applying anything the user entered.
            _application.ShowOverview();
        }

        public void Rebuild(IDatabase database, string title, bool isTarget)
        {
            IsTarget = isTarget;
            Title = title;
            // A fresh selection model is built each time. The nested initializer sets Info on the
            // Connection object the constructor created, after ActiveEngine is set.
            EngineSelection = new EngineSelectionViewModel(_application, isTarget)
            {
                ActiveEngine = database.Engine.Type,
                Connection = { Info = database.Info },
            };
        }

        private bool isTarget;

        public bool IsTarget
        {
            get => isTarget;
            set
            {
                if (isTarget == value)
                    return;
                isTarget = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.IsTarget);
            }
        }

        private async Task GetConnectionHelp(string errorMessage)
        {
            // Help is looked up by the active engine and the raw error text, while the indicator
            // still shows the connection test.
            ConnectionHelpInfo result = await EngineInfoLoader.LoadEngineInfoAsync(EngineSelection.ActiveEngine, errorMessage, AppState.ConnectionString(), "What is the problem?");

            // ensure we're not circular waiting here
            ((IBrowserViewModel)_application).EndWaitingTo(this);

            // The help screen opens before Connect's finally block ends the indicator.
            _application.ShowScreen(new ConnectionHelpViewModel(result));
        }
    }
}
