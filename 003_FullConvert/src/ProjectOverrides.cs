/*
 * Parses unattended-run arguments into override state, and later writes that state into a loaded
 * project. ParseArguments walks the argument array once. It stores single settings in private
 * fields and key/value lists in four dictionaries, then runs HasValidConfiguration. Callers read
 * the single settings through the getters and query the lists through SourceOverridden,
 * TargetOverridden and OptionOverridden. They can also call ApplyOverrides, which replaces the
 * source connection, assigns the target connection and sets matching option values. Parsing must
 * therefore finish before ApplyOverrides or any lookup can see the overrides.
 */
using Meta.Interfaces;
using Util;
using Util.Extensions;
using Util.Options.Model;

public sealed class ProjectOverrides : IProjectOverride
{
    /// <summary>
    /// Returns Success only when every argument was consumed without a usage error and the
    /// configuration check passes. An exception raised while parsing, such as a malformed key/value
    /// list or a key repeated within one kind of list option, is caught and returned as a Failure
    /// carrying that exception.
    /// </summary>
    public ResultTuple ParseArguments(string[] args)
    {
        try
        {
            for (var i = 0; i < args.Length; i++)
            {
                var cmd = args[i];
                // Matching uses the lowercased argument, while cmd keeps the spelling as typed for
                // usage messages.
                var option = cmd.ToLowerInvariant();
                // Each case guard compares against a resource string, so the guards are tested in
                // order and the first equal one wins. Two stacked cases act as aliases for the
                // same option.
                switch (option)
                {
                    case var _ when option == StringResources.GetString(-1029259559):
                        SetIsForced(true);
                        break;
                    case var _ when option == StringResources.GetString(-1029259631):
                        // Options that take a value consume the next argument by advancing i. When
                        // the option is the last argument there is no value, and the failure names
                        // the option. A repeated single-value option simply overwrites the earlier
                        // value.
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        ActivationCode = args[i];
                        break;
                    case var _ when option == StringResources.GetString(-1029259642):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        SetDefaultDatabase(args[i]);
                        break;
                    case var _ when option == StringResources.GetString(-1029260978):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        SetServerName(args[i]);
                        break;
                    case var _ when option == StringResources.GetString(-1029259594):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        SetLogSavingStrategy(args[i].ToEnum<LogSavingStrategy>(default));
                        break;
                    case var _ when option == StringResources.GetString(-1029259610):
                    case var _ when option == StringResources.GetString(-1029259568):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        SetUserName(args[i]);
                        break;
                    case var _ when option == StringResources.GetString(-1029259574):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        SetPassword(args[i]);
                        break;
                    case var _ when option == StringResources.GetString(-1029259530):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        SetCatalog(args[i]);
                        break;
                    case var _ when option == StringResources.GetString(-1029261038):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        SetDomain(args[i]);
                        break;
                    case var _ when option == StringResources.GetString(-1029261025):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        SetRegion(args[i]);
                        break;
                    case var _ when option == StringResources.GetString(-1029259524):
                    case var _ when option == StringResources.GetString(-1029259544):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        SetSchema(args[i]);
                        break;
                    case var _ when option == StringResources.GetString(-1029261009):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        // Dictionary.Add throws when the key is already present. Giving the same
                        // property twice, within one list or across repeated uses of this option,
                        // therefore ends parsing through the catch below.
                        foreach (var split in PropertyStringSplit(args[i])) _sourceOverride.Add(split[0].ToLowerInvariant(), split[1]);
                        break;
                    case var _ when option == StringResources.GetString(-1029260971):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        foreach (var split in PropertyStringSplit(args[i])) _targetOverride.Add(split[0].ToLowerInvariant(), split[1]);
                        break;
                    case var _ when option == StringResources.GetString(-1029260998):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        foreach (var split in PropertyStringSplit(args[i])) _optionOverride.Add(split[0].ToLowerInvariant(), split[1]);
                        break;
                    case var _ when option == StringResources.GetString(-1029261024):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        // Unlike the other list options, the key gets no further ToLowerInvariant
                        // call here, though PropertyStringSplit has already lowercased it.
                        foreach (var split in PropertyStringSplit(args[i])) _schemaMappingOverride.Add(split[0], split[1]);
                        break;
                    case var _ when option == StringResources.GetString(-1029260933):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        // Table names are split on ';' and trimmed, but empty entries are kept, so
                        // "a; b;" yields "a", "b" and an empty string. A later use of this option
                        // replaces the whole array.
                        SelectedTables = args[i].Split(';').Select(s => s.Trim()).ToArray();
                        break;
                    case var _ when option == StringResources.GetString(-1029261050):
                        if (++i == args.Length) return CreateUsageFailure(cmd);
                        SetProjectType(args[i].ToEnum<ReplicationProjectType>(default));
                        break;
                    default:
                        // Any argument that matches no option is taken as the project file name. A
                        // second such argument is reported as a usage error instead of replacing
                        // the first.
                        if (ProjectFilename is not null) return CreateUsageFailure(cmd);
                        ProjectFilename = cmd;
                        break;
                }
            }
        }
        catch (Exception e)
        {
            return ResultTuple.Failure(e, StringResources.GetString(-1029260951));
        }

        // Reached only when the loop ran to the end; a usage failure inside the loop returns
        // before this check.
        if (!HasValidConfiguration())
            return ResultTuple.Failure(StringResources.GetString(-1029260899), StringResources.GetString(-1029260951));
            
        return ResultTuple.Success;
    }

    public ReplicationProjectType GetProjectType() => _replicationProjectType_;
    public void SetProjectType(ReplicationProjectType projectType) => _replicationProjectType_ = projectType;
    private ReplicationProjectType _replicationProjectType_;

    /// <summary>
    /// Splits text of the form "k1=v1;k2=v2" into [key, value] pairs. Every ';'-separated part must
    /// contain '=', otherwise an exception naming that part is thrown. An empty input or a trailing
    /// ';' also throws, because the resulting empty part has no '='.
    /// </summary>
    private static string[][] PropertyStringSplit(string input)
    {
        List<string[]> properties = [];
        foreach (var property in input.Split(';'))
        {
            var split = property.Split('=');
            if (split.Length < 2)
                throw new Exception(StringResources.GetString(-1029260879) + split[0] + StringResources.GetString(-1029260837));

            var key = split[0].Trim().ToLowerInvariant();
            // The key is trimmed and lowercased. The value joins every piece after the first '='
            // with a resource separator and is then trimmed, so " Host = srv " gives key "host"
            // and value "srv".
            var value = split[1..].Join(StringResources.GetString(-1029261310)).Trim();
            properties.Add([key, value]);
        }

        return properties.ToArray();
    }

    public string[] SelectedTables { get; set; } = [];

    public bool GetIsForced() => _isForced_;
    private void SetIsForced(bool isForced) => _isForced_ = isForced;
    private bool _isForced_;

    public string? GetDefaultDatabase() => _defaultDatabase_;
    private void SetDefaultDatabase(string defaultDatabase) => _defaultDatabase_ = defaultDatabase;
    private string? _defaultDatabase_;
    
    public string? ActivationCode { get; private set; }

    public string? GetServerName() => _serverName_;
    private void SetServerName(string serverName) => _serverName_ = serverName;
    private string? _serverName_;

    public LogSavingStrategy GetLogSavingStrategy() => _logSavingStrategy_;
    private void SetLogSavingStrategy(LogSavingStrategy logSaving) => _logSavingStrategy_ = logSaving;
    /// <summary>
    /// Stays Failure_Only unless the log option is given.
    /// </summary>
    private LogSavingStrategy _logSavingStrategy_ = default(LogSavingStrategy);
    
    public string? GetUserName() => _userName_;
    private void SetUserName(string userName) => _userName_ = userName;
    private string? _userName_;

    public string? GetPassword() => _password_;
    private void SetPassword(string password) => _password_ = password;
    private string? _password_;

    public string? GetCatalog() => _catalog_;
    private void SetCatalog(string catalog) => _catalog_ = catalog;
    private string? _catalog_;

    public string? GetDomain() => _domain_;
    private void SetDomain(string domain) => _domain_ = domain;
    private string? _domain_;

    public string? GetRegion() => _region_;
    private void SetRegion(string region) => _region_ = region;
    private string? _region_;

    public string? GetSchema() => _schema_;
    private void SetSchema(string schema) => _schema_ = schema;
    private string? _schema_;

    /// <summary>
    /// Valid when a project file was named, or when both the source and the target override lists
    /// contain one particular key, so a run can be described by connection settings alone. The
    /// &amp;&amp; is evaluated before the ||.
    /// </summary>
    public bool HasValidConfiguration()
        => !string.IsNullOrEmpty(ProjectFilename)
           || _sourceOverride.ContainsKey(StringResources.GetString(-1029261254)) && _targetOverride.ContainsKey(StringResources.GetString(-1029261254));

    /// <summary>
    /// Declared non-nullable, but holds null until a bare argument is parsed; the default case
    /// relies on that to detect a second file name.
    /// </summary>
    public string ProjectFilename { get; private set; } = null!;

    public IEnumerable<string> SourceKeys() => _sourceOverride.Keys;

    public IEnumerable<string> TargetKeys() => _targetOverride.Keys;

    /// <summary>
    /// The lookup name is lowercased to match the lowercased stored keys. The value is left
    /// untouched when false is returned, so callers can pass their current value in as the
    /// fallback.
    /// </summary>
    public bool SourceOverridden(string propertyName, ref string value)
    {
        if (!_sourceOverride.TryGetValue(propertyName.ToLowerInvariant(), out var overridden)) return false;
        value = overridden;
        return true;
    }
    
    public bool TargetOverridden(string propertyName, ref string value)
    {
        if (!_targetOverride.TryGetValue(propertyName.ToLowerInvariant(), out var overridden)) return false;
        value = overridden;
        return true;
    }
    
    public bool OptionOverridden(string propertyName, ref string value)
    {
        if (!_optionOverride.TryGetValue(propertyName.ToLowerInvariant(), out var overridden)) return false;
        value = overridden;
        return true;
    }

    public bool SchemaMappingOverridden => _schemaMappingOverride.Count > 0;
    /// <summary>
    /// Rebuilds the mapping text as key, separator, value for each entry in the dictionary's
    /// enumeration order, with a second separator between entries.
    /// </summary>
    public string SchemaMapping => string.Join(StringResources.GetString(-1029261271), _schemaMappingOverride.Keys.Select(k => k + StringResources.GetString(-1029261185) + _schemaMappingOverride[k]));

    /// <summary>
    /// Source overrides replace the project's databases with a new default database, and target
    /// overrides assign a new primary database. Option overrides change only options whose
    /// lowercased names match; unknown option names are ignored.
    /// </summary>
    public void ApplyOverrides(ReplicationProject3 project)
    {
        var config = project.GetProjectSettings();
        if (_schemaMappingOverride.Count > 0) config.SetSchemaMapping(SchemaMapping);
        if (_sourceOverride.Count > 0)
            project.GetFirstDatabase().Info = OverrideProperties(project.GetFirstDatabase().Info, _sourceOverride, true, project);
        
        if (_targetOverride.Count > 0)
            project.GetPrimaryDatabase().Info = OverrideProperties(project.GetPrimaryDatabase().Info, _targetOverride, false, project);

        if (_optionOverride.Count > 0)
        {
            // ToDictionary throws if two options share a name after lowercasing.
            var options = config.Model.OptionList.ToDictionary(o => o.Name.ToLowerInvariant());
            foreach (var (propertyName, propertyValue) in _optionOverride)
                if (options.TryGetValue(propertyName, out var option))
                    option.ValueString = propertyValue;
        }
    }

    /// <summary>
    /// Builds the message by placing the offending argument between two resource strings.
    /// </summary>
    internal static ResultTuple CreateUsageFailure(string arg) 
        => ResultTuple.Failure(StringResources.GetString(-1029261280) + arg + StringResources.GetString(-1029261229), StringResources.GetString(-1029260951));
    
    /// <summary>
    /// Starts from the existing connection info, or from a new one when it is null. It applies each
    /// override through ConnInfo.OverrideValue in dictionary order and keeps the instance each call
    /// returns. FillDbConnInfos runs only after all values are set. The new adapter is registered
    /// with the project as a side effect before the info is returned.
    /// </summary>
    private static Meta.ConnInfo OverrideProperties(Meta.ConnInfo? input, IReadOnlyDictionary<string, string> properties, bool isSource, ReplicationProject3 project)
    {
        var connInfo = input ?? new Meta.ConnInfo();
        properties.ForEach(property => connInfo = Meta.ConnInfo.OverrideValue(connInfo, property.Key, property.Value));
        connInfo.FillDbConnInfos();

        var adapter = MetaAdapter.Creator.NewDatabase(connInfo);
        if (isSource)
        {
            // For the source side the database list is cleared before the new adapter is added as
            // the default database.
            project.ClearDatabases();
            project.AddDefaultDatabase(adapter);
        }
        else project.AssignPrimaryDatabase(adapter);
        return connInfo;
    }
    
    /// <summary>
    /// Override lists keyed by property name, filled only by ParseArguments.
    /// </summary>
    private readonly Dictionary<string, string> _sourceOverride = [];
    private readonly Dictionary<string, string> _targetOverride = [];
    private readonly Dictionary<string, string> _optionOverride = [];
    private readonly Dictionary<string, string> _schemaMappingOverride = [];
}
