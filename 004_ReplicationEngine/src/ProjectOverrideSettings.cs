/*
 * Parses command-line arguments into paths, flags and four override maps, then pushes those maps
 * into a loaded replication project. ParseCommandLine walks the arguments once and stores each
 * switch's value through a private setter or through ParseAssignment. It turns any exception into
 * a failure result, then checks the outcome with BasicallyValid. Public getters and the Overridden
 * lookups expose what was parsed. Apply runs after parsing and writes the schema mapping, the
 * source and target connections, then option values into the project, so keys are stored lowercase
 * and lookups lowercase their argument.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Meta;
using Util;
using Util.Extensions;

public sealed class ProjectOverrideSettings : IProjectOverride
{
    /// <summary>
    /// Each map is filled with Add using keys that ParseAssignment has already lowercased and
    /// values it has trimmed, so a key repeated on the command line throws and ParseCommandLine
    /// returns a failure.
    /// </summary>
    private readonly Dictionary<string, string> sourceOverrides = new Dictionary<string, string>();
    private readonly Dictionary<string, string> targetOverrides = new Dictionary<string, string>();
    private readonly Dictionary<string, string> optionOverrides = new Dictionary<string, string>();
    private readonly Dictionary<string, string> schemaMappings = new Dictionary<string, string>();
    
    private ReplicationProjectType initialSetup;

    private string[] schemas = Array.Empty<string>();
    private bool silent;
    private string projPath;
    private string sourcePath;
    private string destPath;
    private string log;
    private string prefs;
    private string destProvider;

    /// <summary>
    /// Stays NoLogging unless the log-saving switch supplies a value.
    /// </summary>
    private LogSavingStrategy logSaving = LogSavingStrategy.NoLogging;
    private string projPath2;
    private string destPath2;
    private string sourcePath2;

    public ProjectOverrideSettings()
    {

    }

    public ResultTuple ParseCommandLine(string[] args)
    {
        try
        {
            // Cases that take a value advance i themselves, so each value is consumed here and
            // never read as a switch on the next pass.
            for (int i = 0; i < args.Length; i++)
            {
                string command = args[i];
                // Switches are compared in lowercase form, while command keeps the text as typed
                // for error messages.
                string option = command.ToLowerInvariant();
                switch (option)
                {
                    case var _ when option == ResourceStrings.GetString(-1948810176):
                        // The pre-increment moves to the value; if it reaches args.Length, the
                        // switch was last and had no value, so parsing stops with a NoParam
                        // failure.
                        if (++i == args.Length) return NoParam(command);
                        ProjPath(args[i]);
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948810236):
                        if (++i == args.Length) return NoParam(command);
                        Prefs(args[i]);
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948810159):
                        if (++i == args.Length) return NoParam(command);
                        SourcePath(args[i]);
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948809848):
                        if (++i == args.Length) return NoParam(command);
                        DestPath(args[i]);
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948810192):
                        if (++i == args.Length) return NoParam(command);
                        DestProvider(args[i]);
                        break;
                    // Two spellings lead to the same log setter.
                    case var _ when option == ResourceStrings.GetString(-1948810144):
                    case var _ when option == ResourceStrings.GetString(-1948810222):
                        if (++i == args.Length) return NoParam(command);
                        Log(args[i]);
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948810128):
                        if (++i == args.Length) return NoParam(command);
                        // The value is converted with ToEnum, which is passed the enum's default
                        // value.
                        LogSaving(args[i].ToEnum(default(LogSavingStrategy)));
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948809797):
                        if (++i == args.Length) return NoParam(command);
                        // Splits a semicolon list and trims each piece, e.g. " a ; b" becomes
                        // ["a","b"], while "a;" becomes ["a",""] because empty pieces are kept.
                        Schemas(args[i].Split(';').Select(x => x.Trim()).ToArray());
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948810215):
                        // A flag with no value, so i is not advanced.
                        Silent(true);
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948809792):
                        if (++i == args.Length) return NoParam(command);
                        InitialSetup(args[i].ToEnum(default(ReplicationProjectType)));
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948809835):
                        if (++i == args.Length) return NoParam(command);
                        // Each pair is [key, value]; lowercasing the key again matches the form
                        // used by the lookup methods.
                        foreach (var assignment in ParseAssignment(args[i]))
                        {
                            this.targetOverrides.Add(assignment[0].ToLowerInvariant(), assignment[1]);
                        }
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948809745):
                        if (++i == args.Length) return NoParam(command);
                        foreach (var assignment in ParseAssignment(args[i]))
                        {
                            this.sourceOverrides.Add(assignment[0].ToLowerInvariant(), assignment[1]);
                        }
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948809740):
                        if (++i == args.Length) return NoParam(command);
                        foreach (var assignment in ParseAssignment(args[i]))
                        {
                            this.optionOverrides.Add(assignment[0].ToLowerInvariant(), assignment[1]);
                        }
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948809758):
                        if (++i == args.Length) return NoParam(command);
                        foreach (var assignment in ParseAssignment(args[i]))
                        {
                            // No second lowercasing here, but ParseAssignment already lowercased
                            // the key; values keep their case.
                            this.schemaMappings.Add(assignment[0], assignment[1]);
                        }
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948809780):
                        if (++i == args.Length) return NoParam(command);
                        ProjPath2(args[i]);
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948809761):
                        if (++i == args.Length) return NoParam(command);
                        DestPath2(args[i]);
                        break;
                    case var _ when option == ResourceStrings.GetString(-1948810178):
                    case var _ when option == ResourceStrings.GetString(-1948810198):
                        if (++i == args.Length) return NoParam(command);
                        SourcePath2(args[i]);
                        break;
                    // The values Program reads that no switch above carries. These
                    // switch names are this build's own; the ones above stay hidden in ResourceStrings.
                    case "--activate":
                        if (++i == args.Length) return NoParam(command);
                        activationCode = args[i];
                        break;
                    case "--action":
                        if (++i == args.Length) return NoParam(command);
                        action = args[i];
                        break;
                    case "--loadschema":
                        loadSchema = true;
                        break;
                    case "--tables":
                        if (++i == args.Length) return NoParam(command);
                        tables = args[i].Split(';', StringSplitOptions.RemoveEmptyEntries | StringSplitOptions.TrimEntries);
                        break;
                    case "--errorlog":
                    case "--changedlog":
                    case "--sqlvaliditylog":
                    case "--rollbacklog":
                    case "--syncinfolog":
                    case "--warnlog":
                        if (++i == args.Length) return NoParam(command);
                        logFiles[option] = args[i];
                        break;
                    default:
                        // The first unrecognised argument is remembered through Noop, and any
                        // later unrecognised argument fails, reported through NoParam with that
                        // argument.
                        if (Noop() != null) return NoParam(command);
                        Noop(command);
                        break;
                }
            }
        }
        catch (Exception ex)
        {
            // Any exception from the loop, such as a malformed assignment or a duplicate key,
            // becomes a failure result that carries the exception.
            return ResultTuple.Failure(ex, ResourceStrings.GetString(-1948809815));
        }

        //
        // Sanity check
        //
        if (!BasicallyValid()) return ResultTuple.Failure(ResourceStrings.GetString(-1948809891), ResourceStrings.GetString(-1948809815));

        return ResultTuple.Success;
    }

    public ReplicationProjectType InitialSetup()
    {
        return initialSetup;
    }

    public void InitialSetup(ReplicationProjectType initialSetup)
    {
        this.initialSetup = initialSetup;
    }

    /// <summary>
    /// Turns "k1=v1;k2=v2" into [["k1","v1"],["k2","v2"]], throwing on any item that lacks '='.
    /// </summary>
    private static string[][] ParseAssignment(string s)
    {
        var list = new List<string[]>();

        foreach (string eachoption in s.Split(';'))
        {
            string[] parts = eachoption.Split('=');
            if (parts.Length < 2)
            {
                // An item with no '=' throws, and so does empty input or a trailing semicolon,
                // because splitting yields an empty item; the caller converts the exception into a
                // failure.
                throw new Exception(ResourceStrings.GetString(-1948809871) + parts[0] + ResourceStrings.GetString(-1948809957));
            }

            // Everything after the first '=' is rejoined, so a value may itself contain '='. For
            // example, "Server = x=y" gives key "server" and a value made from " x" and "y" joined
            // by a resource separator, then trimmed.
            list.Add(new string[] { parts[0].Trim().ToLowerInvariant(), parts[1..].Join(ResourceStrings.GetString(-1948804356)).Trim() });
        }

        return list.ToArray();
    }

    public string[] Schemas()
    {
        return schemas;
    }

    public void Schemas(string[] value)
    {
        schemas = value;
    }

    public bool Silent()
    {
        return silent;
    }

    private void Silent(bool value)
    {
        silent = value;
    }

    public string ProjPath()
    {
        return projPath;
    }

    private void ProjPath(string value)
    {
        projPath = value;
    }

    public string SourcePath()
    {
        return sourcePath;
    }

    private void SourcePath(string value)
    {
        sourcePath = value;
    }

    public string DestPath()
    {
        return destPath;
    }

    private void DestPath(string value)
    {
        destPath = value;
    }

    public LogSavingStrategy LogSaving()
    {
        return logSaving;
    }

    private void LogSaving(LogSavingStrategy value)
    {
        logSaving = value;
    }

    public string Log()
    {
        return log;
    }

    private void Log(string value)
    {
        log = value;
    }

    public string Prefs()
    {
        return prefs;
    }

    private void Prefs(string value)
    {
        prefs = value;
    }

    public string DestProvider()
    {
        return destProvider;
    }

    private void DestProvider(string value)
    {
        destProvider = value;
    }

    public string ProjPath2()
    {
        return projPath2;
    }

    private void ProjPath2(string value)
    {
        projPath2 = value;
    }

    public string DestPath2()
    {
        return destPath2;
    }

    private void DestPath2(string value)
    {
        destPath2 = value;
    }

    public string SourcePath2()
    {
        return sourcePath2;
    }

    private void SourcePath2(string value)
    {
        sourcePath2 = value;
    }

    /// <summary>
    /// True when an unrecognised argument was captured, or when the source and target maps both
    /// contain the same resource-named key. &amp;&amp; binds tighter than ||, so either condition
    /// alone is enough.
    /// </summary>
    public bool BasicallyValid() => (!String.IsNullOrEmpty(Noop()) || sourceOverrides.ContainsKey(ResourceStrings.GetString(-1948804364)) && targetOverrides.ContainsKey(ResourceStrings.GetString(-1948804364)));

    /// <summary>
    /// Null until the default case stores the first unrecognised argument.
    /// </summary>
    public string Noop()
    {
        return noop;
    }

    private void Noop(string value)
    {
        noop = value;
    }

    public IEnumerable<string> SourceOverrides() => sourceOverrides.Keys;

    public IEnumerable<string> TargetOverrides() => targetOverrides.Keys;

    /// <summary>
    /// Lowercases the name to match the stored keys, and writes overridden only on a hit, so the
    /// caller's prior value survives a miss.
    /// </summary>
    public bool SourceOverridden(string s, ref string overridden)
    {
        if (!sourceOverrides.ContainsKey(s.ToLowerInvariant())) return false;

        overridden = sourceOverrides[s.ToLowerInvariant()];
        return true;
    }

    public bool TargetOverridden(string s, ref string overridden)
    {
        if (!targetOverrides.ContainsKey(s.ToLowerInvariant())) return false;

        overridden = targetOverrides[s.ToLowerInvariant()];
        return true;
    }

    public bool OptionOverridden(string s, ref string overridden)
    {
        if (!optionOverrides.ContainsKey(s.ToLowerInvariant())) return false;

        overridden = optionOverrides[s.ToLowerInvariant()];
        return true;
    }

    public bool SchemaMappingOverridden => schemaMappings.Count > 0;

    /// <summary>
    /// Each mapping becomes key, separator, value, with another separator between pairs, taken in
    /// the dictionary's enumeration order.
    /// </summary>
    public string SchemaMapping => string.Join(ResourceStrings.GetString(-1948804375), schemaMappings.Keys.Select(it => it + ResourceStrings.GetString(-1948804417) + schemaMappings[it]));

    /// <summary>
    /// The project must already be loaded. Steps run in a fixed order: schema mapping, source,
    /// target, then options. Each step is skipped when its map is empty.
    /// </summary>
    public void Apply(ReplicationProject project)
    {
        ReplicationSettings settings = project.GetOptions();

        //
        // Schema mapping first
        //
        if (schemaMappings.Count > 0) settings.SetObjectSuffix(SchemaMapping);

        //
        // Source connection overrides
        //
        if (sourceOverrides.Count > 0) project.GetFirstDatabase().Info = OverrideConnection(project.GetFirstDatabase().Info, sourceOverrides, true, project);

        //
        // Target connection overrides
        //
        if (targetOverrides.Count > 0) project.GetTargetDatabase().Info = OverrideConnection(project.GetTargetDatabase().Info, targetOverrides, false, project);

        //
        // Option overrides
        //
        if (optionOverrides.Count > 0)
        {
            // Indexes the project's options by lowercased name to match the override keys.
            // ToDictionary throws if two options differ only in case, and override names with no
            // matching option are skipped without error.
            var dict = settings.Options.OptionList.ToDictionary(it => it.Name.ToLowerInvariant());

            foreach (var kvp in optionOverrides)
            {
                if (dict.TryGetValue(kvp.Key, out var option)) option.ValueString = kvp.Value;
            }
        }
    }

    /// <summary>
    /// Builds the failure for a switch that has no value, embedding the switch as typed between two
    /// resource strings.
    /// </summary>
    internal static ResultTuple NoParam(string command)
    {
        return ResultTuple.Failure(ResourceStrings.GetString(-1948804382) + command + ResourceStrings.GetString(-1948804461), ResourceStrings.GetString(-1948809815));
    }
    /// <summary>
    /// Starts from the existing connection info, or from a new ConnInfo when there is none, and
    /// applies every override. It builds a database from the result and installs it in the project.
    /// The caller also assigns the returned info to the database it read.
    /// </summary>
    private static ConnInfo OverrideConnection(ConnInfo connInfo, IReadOnlyDictionary<string, string> overrides, bool asSource, ReplicationProject project)
    {
        ConnInfo result = connInfo;
        if (result == null) result = new ConnInfo();

        // result is reassigned on every step because OverrideValue returns the ConnInfo to
        // continue with.
        overrides.ForEach(it => { result = ConnInfo.OverrideValue(result, it.Key, it.Value); });

        // Filled before NewDatabase so the database is created from the completed info.
        result.FillDbConnInfos();
        var db = MetaAdapter.Creator.NewDatabase(result);

        // As source, the new database replaces every database in the project; as target, it goes
        // through SetDatabase.
        if (asSource)
        {
            project.ClearDatabases();
            project.AddUnnamedDatabase(db);
        }
        else
        {
            project.SetDatabase(db);
        }
        return result;
    }

    // What the plain switches above (from --activate on) store, read by Program.
    private string activationCode;
    private string action;
    private bool loadSchema;
    private string[] tables = Array.Empty<string>();
    private readonly Dictionary<string, string> logFiles = new Dictionary<string, string>();

    public string GetActivationCode() => activationCode;
    public string GetAction() => action;
    public bool GetLoadSchema() => loadSchema;
    public string[] GetTables() => tables;
    public string GetErrorLoggerFile() => logFiles.GetValueOrDefault("--errorlog");
    public string GetChangedLoggerFile() => logFiles.GetValueOrDefault("--changedlog");
    public string GetSqlValidityLoggerFile() => logFiles.GetValueOrDefault("--sqlvaliditylog");
    public string GetRollbackStatementsFile() => logFiles.GetValueOrDefault("--rollbacklog");
    public string GetSynchronizationInfoLoggerFile() => logFiles.GetValueOrDefault("--syncinfolog");
    public string GetWarnLoggerFile() => logFiles.GetValueOrDefault("--warnlog");

    /// <summary>
    /// Backing field for Noop, which the default case of ParseCommandLine sets.
    /// </summary>
    private string noop;
}
