/*
 * Runs one command-line replication from start to finish. Main parses the override arguments,
 * makes sure a licence is loaded (activating one from the command line if needed), and loads a
 * saved project or builds one from source and target overrides. It then adjusts log paths and the
 * table selection, hands the project to a ReplicationCoordinator and e-mails the status summary.
 * The static fields carry state between these steps, so the steps must run in the order Main calls
 * them: _project is filled by LoadProject or CreateNewProject and read by every later step, and
 * _projectCritical is set by StartReplication before SendEmail reads it. Each setup failure prints
 * a message and makes Main return its own ReturnCode.
 */
using System.Runtime.Versioning;

#region Using directives

using Meta;
using Meta.Interfaces;
using Meta.Model;

using MetaAdapter;

using ReplicationEngine;

using Util;
using Util.DesktopLicensing;
using Util.Email;
using Util.Extensions;

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Xml;
using Helper = Util.Helper;

#endregion

[SupportedOSPlatform("windows")]
public sealed class Program
{
    /// <summary>
    /// Parsed command-line overrides, filled by ParseCommandLine in PrepareArguments and read by
    /// every later step, including CreateConnInfo and the project loader.
    /// </summary>
    internal static ProjectOverrideSettings _arguments = new();
    internal static ReplicationProject3 _project;
    /// <summary>
    /// Set only when the coordinator reports failure; it decides both the exit code and whether an
    /// OnlyIfError mailer sends.
    /// </summary>
    private static bool _projectCritical;

    public static int Main(string[] args)
    {
        // A bootstrap failure is only printed; the run continues and may still fail later on the
        // licence or project checks.
        Result paramResult = AppBootstrap.Initialize(false);

        if (paramResult.IsFailure)
        {
            Console.WriteLine(paramResult.Message);
        }

        // Arguments are parsed first because the trace log strategy and the activation code used
        // by ValidateLicense come from them.
        if (!PrepareArguments(args))
            return (int)ReturnCode.InvalidArguments;

        if (!ValidateLicense())
            return (int)ReturnCode.InvalidLicense;

        if (!LoadProject() || _project == null)
        {
            return (int)ReturnCode.ErrorOpeningProject;
        }

        // When an action is given, the project file is only saved with it and the process exits
        // with Success without replicating; a second run performs the transfer.
        if (_arguments.GetAction().HasContent())
        {
            _project.SaveProjectFile(_arguments.GetAction());
            Print($"Changed operation type to '{_arguments.GetAction()}'. Run again to kick off the replication.");
            return (int)ReturnCode.Perfect;
        }

        // Bidirectional projects are refused with InvalidLicense unless AppState.IsCancelled() is
        // true, so StartReplication only reaches its BiReplication branch in that case.
        if (!AppState.IsCancelled() && _project.GetProjectType() == ReplicationProjectType.Bi)
        {
            AbortForChangesOnLicenseLimited("You need to upgrade to FullConvertV2 Enterprise.", null);
            return (int)ReturnCode.InvalidLicense;
        }

        // Log path overrides and the table selection are applied to the project before the
        // coordinator is created, so they affect this run.
        OverrideProject(_project);
        OverrideTablesCallback();
        ReturnCode code = StartReplication();

        string msg = $"Replication finished with return code: '{(int)code}' ({code}).";
        Print(msg);

        // In debug builds the console waits for a key so the output stays visible.
        if (Helper.IsDebug)
        {
            Console.ReadKey();
        }

        return (int)code;
    }

    private static bool PrepareArguments(string[] args)
    {
        // Echoes every argument wrapped in double quotes, so values containing spaces stay
        // readable in the log.
        Print("fullconvert.exe " + string.Join(' ', args.Select(p => $"\"{p}\"")));

        ResultTuple isValidArgument = _arguments.ParseCommandLine(args);

        // The trace log is created after parsing, so the strategy from the arguments applies, and
        // before the failure message, so that message is logged too.
        Helper.TraceLogCreate(_arguments.Log(), false);
        Print($"Current directory: {Directory.GetCurrentDirectory()}");

        if (isValidArgument.Failed)
        {
            AbortForChangesOnLicenseLimited("The following mandatory arguments are missing or invalid: '" +
                                            isValidArgument.ErrorMessage);

            PrintHelp();
        }

        return isValidArgument.Ok;
    }

    private static bool ValidateLicense()
    {
        if (!AppState.IsLoaded())
        {
            // Activation is tried only when no licence is loaded; success is judged by asking
            // AppState again rather than by the activation result.
            TryActivateLicense();

            if (!AppState.IsLoaded())
            {
                AbortForChangesOnLicenseLimited("Invalid license or activation key.");
                return false;
            }
        }

        // Starts the licence check in the background without awaiting it; if that check finds the
        // licence invalid, it ends the whole process, even mid-replication.
        Task.Run(async () => await CheckUpdateTask());

        Print(AppState.IsLoaded()
                  ? "Welcome to FullConvert V2 - Built on " + AppState.GetTitle()
                  : "Welcome to FullConvert V2");

        return true;
    }

    private static void TryActivateLicense()
    {
        // A missing or malformed activation code skips activation silently; ValidateLicense then
        // reports the invalid licence.
        if (!LicenseInfo.IsValidActivationCodeFormat(_arguments.GetActivationCode()))
        {
            return;
        }

        try
        {
            // Blocks on the async activation; any exception, including one rethrown through
            // .Result, is logged by Log.Crash and swallowed.
            ResultTuple paramResult = LicenseInfo.ActivateAsync(_arguments.GetActivationCode()).Result;

            if (paramResult.Ok == false)
            {
                string err = paramResult.ErrorMessage;

                // Known server messages are matched by prefix to print a hint; any other error
                // returns with no extra output.
                if (err.StartsWithSimple("The domain name already exists on the licence server"))
                {
                    Print("Use the --forceactivate argument to re-activate the license on this machine.");
                }

                if (err.StartsWithSimple("No matching license found."))
                {
                    Print("No license found with the provided activation key.");
                }

                return;
            }

            // Reached only after a successful activation, before ValidateLicense checks
            // AppState.IsLoaded() again.
            LicenseFacade.ResetLicense();
        }
        catch (Exception ex)
        {
            Log.Crash(ex);
        }
    }

    // Loads the project, or creates it from the overrides. Returns true if load succeeded.
    internal static bool LoadProject()
    {
        // Whether this path exists selects a cold start (build the project from overrides) or a
        // warm start (open the file).
        string path = _arguments.ProjPath() ?? _arguments.Noop();

        try
        {
            if (!File.Exists(path))
            {
                // Create a brand‑new project when both a source and a target are given.
                string value = null;

                // Both calls write into the same value variable and only their return values
                // matter, so a new project needs a db override on both the source and the target
                // side.
                if (_arguments.SourceOverridden(Names.db, ref value) && _arguments.TargetOverridden(Names.db, ref value))
                {
                    CreateNewProject();
                }
                else
                {
                    AbortForChangesOnLicenseLimited(("Project file '" + path) + "' is missing. \n" +
                                                    "Usage - Cold Start: specify --type and both a source (-s) and a target (-t) in the first command execution.\n" +
                                                    "Usage - Warm Start: first, execute a cold start or configure a project using Setup Console or FullConvert GUI.");

                    return false;
                }
            }
            else
            {
                // Existing project – load it.
                _project = ReplicationProject3.OpenProjectAsync(path,
                                                                AppState.IsCancelled(), _arguments).Result;
            }

            // Either path can leave _project null, and this is reported as an internal error.
            if (_project == null)
            {
                AbortForChangesOnLicenseLimited(
                    "Unexpected internal error. Currently, Demo Projects are not supported in FullConvert. Please, create a new Project through the Setup Console.");

                return false;
            }

            // When AppState.IsBusy() is false, the batch size is forced to 1, which
            // StartReplication later uses as the coordinator page size.
            if (!AppState.IsBusy())
            {
                _project.GetOptions().SetBatchSize(1);
            }

            // Stored procedures are always disabled for runs started here, whatever the project
            // file holds.
            _project.GetOptions().SetProceduresEnabled(false);
        }
        catch (Exception ex)
        {
            // Any load error, including the exception CreateConnInfo throws for a key without an
            // override, is printed with the exception and reported as an invalid project.
            AbortForChangesOnLicenseLimited("Couldn't load project file '" + path + "' due to the following error: ", ex);
            return false;
        }

        return true;
    }

    private static void CreateNewProject()
    {
        ReplicationProjectType projectType = _arguments.InitialSetup();
        // The new project gets default settings for the requested project type before the
        // databases are attached.
        ReplicationProject3 prj = new ReplicationProject3();
        prj.SetOptions(new ReplicationSettings(projectType));
        _project = prj;

        // The source is built from the source keys (target false) and the target from the target
        // keys.
        IDatabase sourceConn = Creator.NewDatabase(CreateConnInfo(false));
        IDatabase targetConn = Creator.NewDatabase(CreateConnInfo(true));
        _project.AddSourceAndTarget(sourceConn, targetConn);
        // Links the overrides back to the newly built project.
        _arguments.Apply(_project);
    }

    internal static void OverrideTablesCallback()
    {
        // Tables are always resolved against the first database of the project.
        IDatabase source = _project.GetFirstDatabase();

        try
        {
            bool projectHasTableDefinition = _project.GetSelectedTableCount() > 0;
            string[] tables = _arguments.GetTables().Select(p => p.ToLowerInvariant()).ToArray();
            // With no table arguments and an existing selection, the project is used as saved and
            // the source is never queried.
            if (tables.Length == 0 && projectHasTableDefinition) return;

            source.Connect();
            // The live source table list, including views when the source connection info asks for
            // them, is needed both to disable jobs whose table is gone and to add new tables.
            source.FetchTables(source.Info.IncludeViews);

            // Example: a table argument of "*", or no table arguments on a project with nothing
            // selected, enables every source table; a table list of dbo.a enables only dbo.a.
            var loadAllTables = tables.AnyEqualsSimple("*") || !projectHasTableDefinition && tables.Length == 0;

            foreach (ReplicationTable job in _project.GetTables())
            {
                Table table = source.FindTable(job.GetSourceName());
                // An existing job stays enabled only if its table is still found in the source and
                // it is selected.
                job.SetIsSelected(table != null && (loadAllTables || ShouldHaveTable(job.GetSourceName())));
            }

            foreach (Table table in source.Tables)
            {
                bool exists = _project.FindTable(table.Name) != null;

                if (!exists)
                {
                    if (loadAllTables || ShouldHaveTable(table.Name))
                    {
                        // Source tables not yet in the project are added when selected, using the
                        // source's name comparison mode.
                        _project.AddQualifiedNames(new[] { table.Name }, true, source.NameComparisonMode);
                    }
                }
            }

            // Matching is on the whole lowercased qualified name, so "DBO.Orders" and "dbo.orders"
            // match, but no partial or pattern match is done.
            bool ShouldHaveTable(QualifiedName name) =>
                tables.Contains(name.Lowercased().ToString());
        }
        catch (Exception ex)
        {
            // Errors are printed but not returned, so Main still goes on to StartReplication with
            // whatever selection was made.
            AbortForChangesOnLicenseLimited("Unexpected error configuring tables: ", ex);
        }
        finally
        {
            // Runs on every exit path, so a failed fetch still closes the source connection.
            source.Disconnect();
        }
    }

    private static ReturnCode StartReplication()
    {
        ReplicationOperation code;

        // Bidirectional projects always run BiReplication; otherwise the load-schema argument
        // picks Create over Data.
        if (_project.GetProjectType() == ReplicationProjectType.Bi)
        {
            code = ReplicationOperation.BiReplication;
        }
        else
        {
            code = _arguments.GetLoadSchema()
                       ? ReplicationOperation.Conversion
                       : ReplicationOperation.DataReplication;
        }

        NameOptions nameOptions = new NameOptions { IsRequired = _project.GetOptions().GetLogEnabled() };

        // The run-in-server-mode (trial) flag is the record's IsIncremental, which the loader hands
        // to the readers' trial watermark; the output path is its Label.
        ReplicationOptions2 options = new ReplicationOptions2
        {
            Application = AppName.FullConvert,
            IsIncremental = AppState.IsActive(),
            IsInteractive = false,
            IncludeSchemaModification = true,
            Label = AppState.GetOutputPath(),
            // The page size follows the project batch size, which LoadProject sets to 1 when
            // AppState is not busy.
            PageSize = _project.GetOptions().GetBatchSize(),
            Filter = nameOptions,
            // Only the tables enabled by OverrideTablesCallback are replicated.
            TableSelection = TableSelection.Selected,
            UseTimestampForTmpTables = true,
        };

        ReplicationCoordinator coordinator = new ReplicationCoordinator(
            _project,
            code,
            options,
            CancellationToken.None,
            null);

        // Runs the whole replication synchronously on this thread; CancellationToken.None means
        // nothing here can cancel it.
        ResultTuple result = coordinator.GetStatusAsync().RunSync();

        if (result.Failed)
        {
            // This flag must be set before SendEmail runs, because SendEmail reads it.
            _projectCritical = true;
        }

        // The status summary is e-mailed, or skipped, before the return code is chosen.
        SendEmail(coordinator.GetStatusLog().ReplicationConsoleOutput().ToString());

        return _projectCritical
                   ? ReturnCode.ShowstopperError
                   : ReturnCode.Perfect;
    }

    private static async Task CheckUpdateTask()
    {
        // Fetches licence info for the running version; if IsValidToRun is false, the process
        // exits at once with InvalidLicense, bypassing Main's own return.
        LicenseInfo info = await LicenseFacade.GetLicenseInfoAsync(AppState.GetVersionText());

        if (!info.IsValidToRun)
        {
            Environment.Exit((int)ReturnCode.InvalidLicense);
        }
    }

    internal static void SendEmail(string status)
    {
        ReplicationSettings settings = _project.GetOptions();

        // NoEmailing never sends, and OnlyIfError sends only when _projectCritical is set; any
        // other behaviour sends after every run.
        if (settings.GetMailerBehavior() == MailerBehavior.Never ||
            !_projectCritical && settings.GetMailerBehavior() == MailerBehavior.OnError)
        {
            return;
        }

        Print($"Sending e-mail via SMTP '{settings.GetMailerHost()}'...");
        string subj = AppState.GetServerName() + " Synchronization status on ";

        // Send errors are printed, not thrown, so they never change the exit code.
        ResultTuple result = (ResultTuple)Mailer.SendAsync(settings, subj, status).RunSync();

        if (result.Ok)
            Print($"Sent e-mail via SMTP '{settings.GetMailerHost()}'.");
        else
            Print($"Couldn't send e-mail via SMTP '{settings.GetMailerHost()}' due to the error '{result.ErrorMessage}");
    }

    private static void AbortForChangesOnLicenseLimited(string message, Exception ex = null)
    {
        // Only logs the message and exception and prints; it does not stop the run, so each caller
        // returns its own failure code.
        Helper.DebugLog(nameof(AbortForChangesOnLicenseLimited), message, null);
        Helper.DebugLog(ex, null, nameof(AbortForChangesOnLicenseLimited));

        Console.WriteLine($"Replication not Started. {message}");
    }

    private static void Print(string msg)
    {
        // Every message goes both to the debug log and to the console.
        Helper.DebugLog(msg, null, null);
        Console.WriteLine(msg);
    }

    private static void PrintHelp()
    {
        Console.WriteLine("Use the FullConvert GUI to configure this project.");
    }

    // Sets logging paths for the project based on command‑line overrides.
    internal static void OverrideProject(ReplicationProject p)
    {
        // Captured once, so every overridden log path is resolved with the same timestamp and
        // saving strategy.
        DateTime now = DateTime.Now;
        LogSavingStrategy strategy = _arguments.LogSaving();

        // Each override is applied only when its file argument was given; the other settings keep
        // the project's values.
        if (_arguments.GetErrorLoggerFile() != null)
        {
            p.GetOptions().SetStagingTable(OverrideLogPath(_arguments.GetErrorLoggerFile()));
        }

        if (_arguments.GetChangedLoggerFile() != null)
        {
            p.GetOptions().SetStagingSchema(OverrideLogPath(_arguments.GetChangedLoggerFile()));
        }

        if (_arguments.GetSqlValidityLoggerFile() != null)
        {
            p.GetOptions().SetStagingPath(OverrideLogPath(_arguments.GetSqlValidityLoggerFile()));
        }

        if (_arguments.GetRollbackStatementsFile() != null)
        {
            p.GetOptions().SetArchiveName(OverrideLogPath(_arguments.GetRollbackStatementsFile()));
        }

        if (_arguments.GetSynchronizationInfoLoggerFile() != null)
        {
            p.GetOptions().SetArchivePath(OverrideLogPath(_arguments.GetSynchronizationInfoLoggerFile()));
        }

        if (_arguments.GetWarnLoggerFile() != null)
        {
            p.GetOptions().SetArchiveSuffix(OverrideLogPath(_arguments.GetWarnLoggerFile()));
        }

        return;

        // Turns a file name into a concrete path with Helper.LoggerGetPath, using the shared
        // strategy and timestamp.
        string OverrideLogPath(string originalFile) =>
            Helper.LoggerGetPath(originalFile, strategy, now, null);
    }

    // Builds the connection info from an XML element made of command‑line overrides.
    internal static ConnInfo CreateConnInfo(bool target)
    {
        XmlDocument doc = new XmlDocument();

        // Picks the target or the source keys, so the same code builds both ends.
        IEnumerable<string> input = target
                                        ? _arguments.TargetOverrides()
                                        : _arguments.SourceOverrides();

        // The XML takes the shape <conninfo><key>value</key>…</conninfo>, with one child per
        // overridden key, and ConnInfo.ReadOldXml reads that shape.
        XmlElement root = new XmlSettingElement("conninfo", doc);
        doc.AppendChild(root);

        foreach (string k in input)
        {
            XmlNode newNode = new XmlSettingElement(k, doc)
            {
                InnerText = GetParameter(k)
            };

            root.AppendChild(newNode);
        }

        // The engine type comes from the db override of the same side, so that side must override
        // db as well.
        return ConnInfo.ReadOldXml(doc.FirstChild,
                                   _arguments,
                                   target,
                                   BaseEngine.TypeFromCode(GetParameter(Names.db)));

        // Retrieves a parameter value from command‑line overrides.
        string GetParameter(string pName)
        {
            string attrValue = null;

            // Every key listed for a side must also report an override; otherwise the exception
            // aborts the build and is caught by LoadProject.
            if (target
                    ? !_arguments.TargetOverridden(pName, ref attrValue)
                    : !_arguments.SourceOverridden(pName, ref attrValue))
            {
                throw new Exception("Invalid parameter name '" + pName + "'.");
            }

            return attrValue;
        }
    }

    /// <summary>
    /// Lets elements be created directly, since XmlElement's constructor is protected internal and
    /// reachable only from a derived class.
    /// </summary>
    public sealed class XmlSettingElement : XmlElement
    {
        /// <summary>
        /// The empty prefix and namespace give plain, unqualified element names.
        /// </summary>
        protected internal XmlSettingElement(string name, XmlDocument doc)
            : base(string.Empty, name, string.Empty, doc)
        { }
    }
}
