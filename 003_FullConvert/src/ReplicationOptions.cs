/*
 * Builds the whole settings tree for one conversion or replication project. Each option is created
 * once as a field with a localized name, a description, a default and, for numbers, a lower and
 * upper limit. The constructor stores the caller's project type, files the option instances into
 * twelve sections and registers the sections on the base Options in one fixed order. It then reads
 * the project type back and, for replication types, overrides three table defaults. Other code
 * reaches the options through accessors that return the field instances themselves, so a change
 * made through an accessor lands on the object the section holds.
 */
using Meta;
using ReplicationEngine.Options;
using Util;
using Util.Email;
using Util.Extensions;
using Util.Options.Model;
using Util.Options.Options;
using Helper = Util.Helper;

/// <summary>
/// Field initializers run before the constructor body, so every option instance exists by the time
/// the body groups them. The body only groups the options and adjusts a few values.
/// </summary>
public sealed class ReplicationOptions : Options
{
    /// <summary>
    /// Computed once, when the type is first used, from Helper.AppName. The _logRetention field
    /// uses it as its default, so every instance in one process starts with the same strategy.
    /// Example: under AppName.DataReplicator the default is TimestampedFiles; under any other app name
    /// it is Overwrite.
    /// </summary>
    private static LogSavingStrategy LogSavingStrategyByDefault { get; } =
        Helper.AppName == AppName.DataReplicator
            ? LogSavingStrategy.TimestampedFiles
            : LogSavingStrategy.Overwrite;

    #region sections

    /// <summary>
    /// The only section created hidden. It holds just the project type option, so that option stays
    /// in the tree while its section stays out of view.
    /// </summary>
    public readonly OptionsSection ProjectSection =
        new(StringResources.GetString(-1029297723), true) { Visible = false };

    /// <summary>
    /// Like every other section, built from a localized title and the same true flag. Each section
    /// starts empty and gets its options only in the constructor.
    /// </summary>
    public readonly OptionsSection TableSection = new(StringResources.GetString(-1029297672), true);

    public readonly OptionsSection DataSection = new(StringResources.GetString(-1029297685), true);

    public readonly OptionsSection IndexSection = new(StringResources.GetString(-1029298161), true);

    public readonly OptionsSection SourceSection = new(StringResources.GetString(-1029298114), true);

    public readonly OptionsSection PerformanceSection = new(StringResources.GetString(-1029298083), true);

    public readonly OptionsSection NamingSection = new(StringResources.GetString(-1029248022), true);

    public readonly OptionsSection TemplateSection = new(StringResources.GetString(-1029298097), true);

    public readonly OptionsSection ActionSection = new(StringResources.GetString(-1029298051), true);

    public readonly OptionsSection FileSection = new(StringResources.GetString(-1029298061), true);

    public readonly OptionsSection MailSection = new(StringResources.GetString(-1029298018), true);

    public readonly OptionsSection AdvancedSection = new(StringResources.GetString(-1029263735), true);

    #endregion

    #region options

    /// <summary>
    /// The constructor's first statement assigns the caller's project type, so this Conversion
    /// default is replaced before the constructor's replication check reads it.
    /// </summary>
    private readonly EnumOption<ReplicationProjectType> _projectType = new(
        StringResources.GetString(-1029254687),
        StringResources.GetString(-1029298037),
        ReplicationProjectType.Conversion
    );

    /// <summary>
    /// Starts at Recreate and becomes ExpectExisting in the constructor when the project type
    /// reports HasReplication(). The enum is written fully qualified because, inside this class,
    /// the name TableCreation binds to the property of that name.
    /// </summary>
    private readonly EnumOption<TableCreation> _tableCreation = new(
        StringResources.GetString(-1029257040),
        StringResources.GetString(-1029297996),
        ReplicationEngine.Options.TableCreation.Recreate,
        null,
        new[] { StringResources.GetString(-1029298013) }
    );

    /// <summary>
    /// Fully qualified for the same reason as TableCreation: inside this class, DataCopying names
    /// the property, which hides the enum.
    /// </summary>
    private readonly EnumOption<DataCopying> _dataCopying = new(
        StringResources.GetString(-1029248431),
        StringResources.GetString(-1029297973),
        ReplicationEngine.Options.DataCopying.Everything,
        null,
        new[] { StringResources.GetString(-1029297932) }
    );

    /// <summary>
    /// Added to IndexSection like its neighbours, then made invisible by the constructor right
    /// after, so it stays in the tree but out of view.
    /// </summary>
    private readonly BoolOption _hiddenFlag = new(
        StringResources.GetString(-1029297950),
        StringResources.GetString(-1029297398),
        false
    );

    /// <summary>
    /// One of the two enum options here built with a fourth string argument and a one-element
    /// string array; the other, _tableCreation, passes null as its fourth argument.
    /// </summary>
    private readonly EnumOption<DataValidation> _validationMode = new(
        StringResources.GetString(-1029297364),
        StringResources.GetString(-1029297317),
        DataValidation.None,
        StringResources.GetString(-1029297341),
        new[] { StringResources.GetString(-1029297268) }
    );

    /// <summary>
    /// Defaults to true for conversion projects. The constructor sets it to false for replication
    /// types, after the sections are filled, so the section shows the adjusted value.
    /// </summary>
    private readonly BoolOption _createIndexes = new(
        StringResources.GetString(-1029248202),
        StringResources.GetString(-1029297227),
        true
    );

    /// <summary>
    /// Follows the same rule as _createIndexes: true by default, set to false by the constructor
    /// when the project type reports HasReplication().
    /// </summary>
    private readonly BoolOption _createForeignKeys = new(
        StringResources.GetString(-1029248242),
        StringResources.GetString(-1029297248),
        true
    );

    private readonly BoolOption _includeViews = new(
        StringResources.GetString(-1029297206),
        StringResources.GetString(-1029297170),
        true,
        StringResources.GetString(-1029297652)
    );

    private readonly BoolOption _includeTriggers = new(
        StringResources.GetString(-1029296256),
        StringResources.GetString(-1029297595),
        true
    );

    /// <summary>
    /// Placed in DataSection together with the other enum options that shape how rows are handled.
    /// </summary>
    private readonly EnumOption<DistributionPolicy> _distributionMode = new(
        StringResources.GetString(-1029297519),
        StringResources.GetString(-1029297519),
        DistributionPolicy.Default
    );

    /// <summary>
    /// Starts at PrimaryKey. It sits in DataSection, not in IndexSection.
    /// </summary>
    private readonly EnumOption<TableIndexing> _indexingMode = new(
        StringResources.GetString(-1029297534),
        StringResources.GetString(-1029297490),
        TableIndexing.PrimaryKey
    );

    private readonly BoolOption _skipEmptyTables = new(
        StringResources.GetString(-1029296930),
        StringResources.GetString(-1029297451),
        false
    );

    private readonly BoolOption _skipViews = new(
        StringResources.GetString(-1029296900),
        StringResources.GetString(-1029297428),
        false
    );

    /// <summary>
    /// Placed in IndexSection with the other file-output options, next to the output folder and
    /// prefix.
    /// </summary>
    private readonly BoolOption _keepTempFiles = new(
        StringResources.GetString(-1029296926),
        StringResources.GetString(-1029298944),
        true
    );

    /// <summary>
    /// The Transform lambda replaces any value for which HasContent() is false with null. Code that
    /// reads the folder then gets either a value with content or null, not a blank value.
    /// </summary>
    private readonly FolderOption _outputFolder = new(
        StringResources.GetString(-1029296172),
        StringResources.GetString(-1029298852),
        null,
        StringResources.GetString(-1029298875)
    )
    {
        Transform = dir => dir.HasContent() ? dir : null
    };

    /// <summary>
    /// Passes null as its default, like the other string, memo, file and folder options in this
    /// class, so these start out unset.
    /// </summary>
    private readonly StringOption _outputPrefix = new(
        StringResources.GetString(-1029298791),
        StringResources.GetString(-1029298810),
        null,
        StringResources.GetString(-1029298770)
    );

    /// <summary>
    /// The copy and logging switches below are grouped together in SourceSection by the
    /// constructor.
    /// </summary>
    private readonly BoolOption _copySchema = new(
        StringResources.GetString(-1029296380),
        StringResources.GetString(-1029298750),
        true
    );

    private readonly BoolOption _copyComments = new(
        StringResources.GetString(-1029296336),
        StringResources.GetString(-1029298710),
        true
    );

    private readonly BoolOption _copyDefaults = new(
        StringResources.GetString(-1029296292),
        StringResources.GetString(-1029299188),
        true
    );

    private readonly BoolOption _copySequences = new(
        StringResources.GetString(-1029296312),
        StringResources.GetString(-1029299146),
        true
    );

    /// <summary>
    /// Off by default, unlike _logTimestamps, which starts on. Both carry a fourth string argument.
    /// </summary>
    private readonly BoolOption _logVerbose = new(
        StringResources.GetString(-1029296271),
        StringResources.GetString(-1029299119),
        false,
        StringResources.GetString(-1029299082)
    );

    private readonly BoolOption _logTimestamps = new(
        StringResources.GetString(-1029296231),
        StringResources.GetString(-1029298993),
        true,
        StringResources.GetString(-1029298961)
    );

    /// <summary>
    /// Exposed through a property rather than a method, like NeverCountRecords, TableCreation,
    /// DataCopying, CreateIndexes and CreateForeignKeys. Callers must write the name without
    /// parentheses.
    /// </summary>
    private readonly BoolOption _fetchMetaOnlyForSelectedTables = new(
        StringResources.GetString(-1029250610),
        StringResources.GetString(-1029298355),
        false,
        StringResources.GetString(-1029298333)
    );

    /// <summary>
    /// Heads PerformanceSection together with _fetchMetaOnlyForSelectedTables; both start as false.
    /// </summary>
    private readonly BoolOption _neverCountRecords = new(
        StringResources.GetString(-1029254038),
        StringResources.GetString(-1029298178),
        false,
        StringResources.GetString(-1029298658)
    );

    /// <summary>
    /// The three numbers are the default, lower limit and upper limit: it starts at 1 and its range
    /// is 1 to 64, the only count here whose floor is above 0. Its BadgeType.New argument comes
    /// after a null in place of the extra string the other IntOptions take.
    /// </summary>
    private readonly IntOption _threadCount = new(
        StringResources.GetString(-1029298593),
        StringResources.GetString(-1029298615),
        1,
        1,
        64,
        null,
        BadgeType.New
    );

    private readonly StringOption _threadPrefix = new(
        StringResources.GetString(-1029298565),
        StringResources.GetString(-1029298615),
        null,
        StringResources.GetString(-1029298529)
    );

    private readonly BoolOption _useCompression = new(
        StringResources.GetString(-1029298498),
        StringResources.GetString(-1029298524),
        true,
        StringResources.GetString(-1029298496)
    );

    /// <summary>
    /// Default 0, range 0 to 32.
    /// </summary>
    private readonly IntOption _retryCount = new(
        StringResources.GetString(-1029299930),
        StringResources.GetString(-1029299893),
        0,
        0,
        32,
        StringResources.GetString(-1029299866)
    );

    /// <summary>
    /// Default 1, range 0 to 3600. The default sits one step above the floor.
    /// </summary>
    private readonly IntOption _timeoutSeconds = new(
        StringResources.GetString(-1029299781),
        StringResources.GetString(-1029299808),
        1,
        0,
        3600,
        StringResources.GetString(-1029299763)
    );

    /// <summary>
    /// On by default. It sits next to _batchSize in PerformanceSection.
    /// </summary>
    private readonly BoolOption _useBatching = new(
        StringResources.GetString(-1029299742),
        StringResources.GetString(-1029300219),
        true
    );

    /// <summary>
    /// Default 128, lower limit 0. The upper limit is int.MaxValue, the largest value an int holds,
    /// so the range only rules out negatives.
    /// </summary>
    private readonly IntOption _batchSize = new(
        StringResources.GetString(-1029300185),
        StringResources.GetString(-1029300147),
        128,
        0,
        int.MaxValue,
        StringResources.GetString(-1029300115)
    );

    /// <summary>
    /// Default 0, range 0 to int.MaxValue, the same range _maxErrors and _parallelDegree use.
    /// </summary>
    private readonly IntOption _maxRows = new(
        StringResources.GetString(-1029296970),
        StringResources.GetString(-1029300059),
        0,
        0,
        int.MaxValue,
        StringResources.GetString(-1029300027)
    );

    /// <summary>
    /// The only option field that is not readonly, because SetColumnPrefix can replace it. The
    /// constructor hands PerformanceSection the instance this field holds at that moment. After a
    /// later replacement, ColumnPrefixOption() returns the new instance.
    /// </summary>
    private StringOption _columnPrefix = new(
        StringResources.GetString(-1029299418),
        StringResources.GetString(-1029299376),
        null,
        StringResources.GetString(-1029299331)
    );

    private readonly IntOption _maxErrors = new(
        StringResources.GetString(-1029299280),
        StringResources.GetString(-1029299239),
        0,
        0,
        int.MaxValue,
        StringResources.GetString(-1029299206)
    );

    /// <summary>
    /// Default 0, range 0 to int.MaxValue. The constructor places it in AdvancedSection, not in
    /// PerformanceSection.
    /// </summary>
    private readonly IntOption _parallelDegree = new(
        StringResources.GetString(-1029299689),
        StringResources.GetString(-1029299707),
        0,
        0,
        int.MaxValue,
        StringResources.GetString(-1029299668)
    );

    /// <summary>
    /// Starts at CasingMode.Default. It is filed in NamingSection together with the scripts and the
    /// run switches.
    /// </summary>
    private readonly EnumOption<CasingMode> _namingCase = new(
        StringResources.GetString(-1029299604),
        StringResources.GetString(-1029299613),
        CasingMode.Default
    );

    /// <summary>
    /// A MemoOption holds multi-line text. It starts as null, like the other memo options.
    /// </summary>
    private readonly MemoOption _preScript = new(
        StringResources.GetString(-1029299571),
        StringResources.GetString(-1029299521),
        null
    );

    private readonly MemoOption _postScript = new(
        StringResources.GetString(-1029299551),
        StringResources.GetString(-1029299501),
        null
    );

    /// <summary>
    /// Off by default. It sits in NamingSection between the post-script and the temp folder.
    /// </summary>
    private readonly BoolOption _dryRun = new(
        StringResources.GetString(-1029299467),
        StringResources.GetString(-1029300962),
        false,
        StringResources.GetString(-1029300991)
    );

    /// <summary>
    /// Unlike _outputFolder, it has no Transform, so its value is kept as entered.
    /// </summary>
    private readonly FolderOption _tempFolder = new(
        StringResources.GetString(-1029300926),
        StringResources.GetString(-1029300878),
        null,
        StringResources.GetString(-1029300892)
    );

    /// <summary>
    /// Starts at Nullability.Default. Filed in DataSection beside the two include switches that
    /// follow.
    /// </summary>
    private readonly EnumOption<Nullability> _nullHandling = new(
        StringResources.GetString(-1029300817),
        StringResources.GetString(-1029300775),
        Nullability.Default,
        StringResources.GetString(-1029300800)
    );

    private readonly BoolOption _includeNullable = new(
        StringResources.GetString(-1029301185),
        StringResources.GetString(-1029301205),
        true,
        StringResources.GetString(-1029301162)
    );

    private readonly BoolOption _includeDefaults = new(
        StringResources.GetString(-1029301068),
        StringResources.GetString(-1029301087),
        true,
        StringResources.GetString(-1029301046)
    );

    /// <summary>
    /// Off by default, as is _useTransactions; both go into NamingSection.
    /// </summary>
    private readonly BoolOption _forceRecreate = new(
        StringResources.GetString(-1029300463),
        StringResources.GetString(-1029300418),
        false,
        StringResources.GetString(-1029300448)
    );

    private readonly BoolOption _useTransactions = new(
        StringResources.GetString(-1029300365),
        StringResources.GetString(-1029300329),
        false,
        StringResources.GetString(-1029300299)
    );

    /// <summary>
    /// Default 60,000,000, range 0 to int.MaxValue. It is the only IntOption here built without a
    /// string after its limits.
    /// </summary>
    private readonly IntOption _commandTimeout = new(
        StringResources.GetString(-1029300288),
        StringResources.GetString(-1029300253),
        60_000_000,
        0,
        int.MaxValue
    );

    private readonly StringOption _connectionTag = new(
        StringResources.GetString(-1029300678),
        StringResources.GetString(-1029300700),
        null
    );

    /// <summary>
    /// The five memo options from here on make up TemplateSection, in this order.
    /// </summary>
    private readonly MemoOption _headerNote = new(
        StringResources.GetString(-1029300655),
        StringResources.GetString(-1029300671),
        null
    );

    private readonly MemoOption _footerNote = new(
        StringResources.GetString(-1029300622),
        StringResources.GetString(-1029300637),
        null
    );

    private readonly MemoOption _excludeList = new(
        StringResources.GetString(-1029300595),
        StringResources.GetString(-1029300547),
        null
    );

    private readonly MemoOption _includeList = new(
        StringResources.GetString(-1029300562),
        StringResources.GetString(-1029300516),
        null
    );

    private readonly MemoOption _extraNotes = new(
        StringResources.GetString(-1029300529),
        StringResources.GetString(-1029301205),
        null
    );

    /// <summary>
    /// Takes the static default computed from the application name, so its starting value depends
    /// on which app hosts this class.
    /// </summary>
    private readonly EnumOption<LogSavingStrategy> _logRetention = new(
        StringResources.GetString(-1029300487),
        StringResources.GetString(-1029300501),
        LogSavingStrategyByDefault
    );

    /// <summary>
    /// ButtonOptions take only a name and a description and carry no default value.
    /// </summary>
    private readonly ButtonOption _runButton = new(
        StringResources.GetString(-1029301996),
        StringResources.GetString(-1029301953)
    );

    private readonly ButtonOption _stopButton = new(
        StringResources.GetString(-1029301974),
        StringResources.GetString(-1029301936)
    );

    /// <summary>
    /// File options pass a null default, then two more strings. The fourth string is shared: the
    /// source, target and schema files pass the same one, and the script and mapping files share
    /// another.
    /// </summary>
    private readonly FileOption _sourceFile = new(
        StringResources.GetString(-1029301949),
        StringResources.GetString(-1029264221),
        null,
        StringResources.GetString(-1029301902)
    )
    {
        Filter = StringResources.GetString(-1029301874)
    };

    private readonly FileOption _targetFile = new(
        StringResources.GetString(-1029264131),
        StringResources.GetString(-1029264142),
        null,
        StringResources.GetString(-1029301902)
    )
    {
        Filter = StringResources.GetString(-1029301763)
    };

    private readonly FileOption _schemaFile = new(
        StringResources.GetString(-1029302247),
        StringResources.GetString(-1029302264),
        null,
        StringResources.GetString(-1029301902)
    )
    {
        Filter = StringResources.GetString(-1029302215)
    };

    private readonly FileOption _scriptFile = new(
        StringResources.GetString(-1029264159),
        StringResources.GetString(-1029302185),
        null,
        StringResources.GetString(-1029302199)
    )
    {
        Filter = StringResources.GetString(-1029302136)
    };

    private readonly FileOption _mappingFile = new(
        StringResources.GetString(-1029302073),
        StringResources.GetString(-1029302031),
        null,
        StringResources.GetString(-1029302199)
    )
    {
        Filter = StringResources.GetString(-1029302048)
    };

    /// <summary>
    /// The last file option filed in ActionSection; the file options after it go into FileSection.
    /// </summary>
    private readonly FileOption _configFile = new(
        StringResources.GetString(-1029263524),
        StringResources.GetString(-1029263534),
        null,
        StringResources.GetString(-1029301465)
    )
    {
        Filter = StringResources.GetString(-1029301395)
    };

    /// <summary>
    /// Off by default. It heads FileSection, before the log, certificate and report files.
    /// </summary>
    private readonly BoolOption _useCustomMapping = new(
        StringResources.GetString(-1029301334),
        StringResources.GetString(-1029301303),
        false
    );

    /// <summary>
    /// The log, error log, certificate and key files pass the same fourth string and have no fifth.
    /// </summary>
    private readonly FileOption _logFile = new(
        StringResources.GetString(-1029301744),
        StringResources.GetString(-1029301701),
        null,
        StringResources.GetString(-1029301665)
    );

    private readonly FileOption _errorLogFile = new(
        StringResources.GetString(-1029301647),
        StringResources.GetString(-1029301608),
        null,
        StringResources.GetString(-1029301665)
    );

    /// <summary>
    /// Shares its fourth string with _licenseFile.
    /// </summary>
    private readonly FileOption _reportFile = new(
        StringResources.GetString(-1029301572),
        StringResources.GetString(-1029301594),
        null,
        StringResources.GetString(-1029264175)
    );

    private readonly FileOption _certificateFile = new(
        StringResources.GetString(-1029301563),
        StringResources.GetString(-1029301523),
        null,
        StringResources.GetString(-1029301665)
    );

    private readonly FileOption _keyFile = new(
        StringResources.GetString(-1029303017),
        StringResources.GetString(-1029302977),
        null,
        StringResources.GetString(-1029301665)
    );

    private readonly FileOption _licenseFile = new(
        StringResources.GetString(-1029303007),
        StringResources.GetString(-1029302968),
        null,
        StringResources.GetString(-1029264175)
    );

    /// <summary>
    /// Starts at Disable. It heads MailSection, before the SMTP settings.
    /// </summary>
    private readonly EnumOption<MailerBehavior> _mailerMode = new(
        StringResources.GetString(-1029302931),
        StringResources.GetString(-1029302887),
        MailerBehavior.Never
    );

    private readonly StringOption _smtpHost = new(
        StringResources.GetString(-1029302898),
        StringResources.GetString(-1029302852),
        null
    );

    private readonly StringOption _smtpUser = new(
        StringResources.GetString(-1029302872),
        StringResources.GetString(-1029302826),
        null
    );

    /// <summary>
    /// Default 25, range 0 to 65535, the full span of 16-bit TCP port numbers.
    /// </summary>
    private readonly IntOption _smtpPort = new(
        StringResources.GetString(-1029302848),
        StringResources.GetString(-1029302804),
        25,
        0,
        65535
    );

    private readonly StringOption _smtpSender = new(
        StringResources.GetString(-1029303268),
        StringResources.GetString(-1029303288),
        null
    );

    /// <summary>
    /// The SMTP password is a PasswordOption, not a StringOption.
    /// </summary>
    private readonly PasswordOption _smtpPassword = new(
        StringResources.GetString(-1029303240),
        StringResources.GetString(-1029253514),
        null
    );

    /// <summary>
    /// Off by default. It sits between the password and the recipient in MailSection.
    /// </summary>
    private readonly BoolOption _useSsl = new(
        StringResources.GetString(-1029303260),
        StringResources.GetString(-1029303211),
        false
    );

    private readonly StringOption _mailRecipient = new(
        StringResources.GetString(-1029303221),
        StringResources.GetString(-1029303173),
        null
    );

    private readonly StringOption _mailCopy = new(
        StringResources.GetString(-1029303221),
        StringResources.GetString(-1029303190),
        null
    );

    /// <summary>
    /// Closes MailSection in the constructor's list.
    /// </summary>
    private readonly ButtonOption _testMailButton = new(
        StringResources.GetString(-1029303142),
        StringResources.GetString(-1029303107)
    );

    /// <summary>
    /// The notification switches and _attachLog all start as false and are filed in
    /// AdvancedSection.
    /// </summary>
    private readonly BoolOption _notifyOnFailure = new(
        StringResources.GetString(-1029303125),
        StringResources.GetString(-1029303074),
        false,
        StringResources.GetString(-1029303092)
    );

    private readonly BoolOption _notifyOnSuccess = new(
        StringResources.GetString(-1029302474),
        StringResources.GetString(-1029302493),
        false
    );

    private readonly BoolOption _attachLog = new(
        StringResources.GetString(-1029302450),
        StringResources.GetString(-1029302406),
        false,
        StringResources.GetString(-1029302374)
    );

    /// <summary>
    /// The last entry added to AdvancedSection, and so the last option in the tree.
    /// </summary>
    private readonly ButtonOption _resetButton = new(
        StringResources.GetString(-1029302293),
        StringResources.GetString(-1029302762)
    );

    #endregion

    /// <summary>
    /// Steps must keep this order: store the project type, fill each section, register the
    /// sections, then apply the replication overrides. The check at the end reads the type back, so
    /// it depends on the first step.
    /// </summary>
    public ReplicationOptions(ReplicationProjectType projectType)
    {
        // Done before anything else so the HasReplication() check at the end sees the caller's
        // type and not the Conversion default.
        ProjectTypeOption().Value = projectType;

        // ProjectSection is hidden, so this option is registered but not displayed.
        ProjectSection.Add(ProjectTypeOption());
        // Mixes property accessors (TableCreation, DataCopying, CreateIndexes, CreateForeignKeys)
        // with method accessors. Both kinds return the same field instances.
        TableSection.Add(new Option[]
        {
            TableCreation, DataCopying, CreateIndexes, CreateForeignKeys, IncludeTriggersOption()
        });
        DataSection.Add(new Option[]
        {
            IncludeDefaultsOption(), IncludeNullableOption(), NullHandlingOption(), IncludeViewsOption(),
            IndexingModeOption(), DistributionModeOption(), ValidationModeOption()
        });
        IndexSection.Add(new Option[]
        {
            SkipEmptyTablesOption(), SkipViewsOption(), KeepTempFilesOption(), OutputFolderOption(),
            OutputPrefixOption(), HiddenFlagOption()
        });
        // Runs after the option has been added to IndexSection, so the entry exists in the tree
        // and is only marked invisible.
        HiddenFlagOption().Visible = false;
        SourceSection.Add(new Option[]
        {
            CopySchemaOption(), CopyCommentsOption(), CopyDefaultsOption(), CopySequencesOption(), LogVerboseOption(),
            LogTimestampsOption()
        });
        // Uses ColumnPrefixOption(), so a prefix option set through SetColumnPrefix before this
        // point would never reach the section; the constructor is the first code to touch it.
        PerformanceSection.Add(new Option[]
        {
            NeverCountRecords, FetchMetaOnlyForSelectedTables, ThreadCountOption(), ThreadPrefixOption(),
            UseCompressionOption(), RetryCountOption(), MaxErrorsOption(), TimeoutSecondsOption(),
            UseBatchingOption(), BatchSizeOption(), MaxRowsOption(), ColumnPrefixOption()
        });
        NamingSection.Add(new Option[]
        {
            ConnectionTagOption(), NamingCaseOption(), PreScriptOption(), PostScriptOption(), DryRunOption(),
            TempFolderOption(), ForceRecreateOption(), UseTransactionsOption()
        });
        TemplateSection.Add(new Option[]
        {
            HeaderNoteOption(), FooterNoteOption(), ExcludeListOption(), IncludeListOption(), ExtraNotesOption()
        });
        ActionSection.Add(new Option[]
        {
            RunButtonOption(), StopButtonOption(), LogRetentionOption(), SourceFileOption(), TargetFileOption(),
            SchemaFileOption(), ScriptFileOption(), MappingFileOption(), ConfigFileOption()
        });
        FileSection.Add(new Option[]
        {
            UseCustomMappingOption(), LogFileOption(), CertificateFileOption(), ErrorLogFileOption(),
            KeyFileOption(), ReportFileOption(), LicenseFileOption()
        });
        MailSection.Add(new Option[]
        {
            MailerModeOption(), SmtpHostOption(), SmtpUserOption(), SmtpPortOption(), SmtpSenderOption(),
            SmtpPasswordOption(), UseSslOption(), MailRecipientOption(), TestMailButtonOption()
        });
        AdvancedSection.Add(new Option[]
        {
            ParallelDegreeOption(), NotifyOnFailureOption(), NotifyOnSuccessOption(), AttachLogOption(),
            ResetButtonOption()
        });

        // The sections are registered in this array order. ProjectSection comes first even though
        // it is hidden.
        Add(new[]
        {
            ProjectSection, TableSection, DataSection, IndexSection, SourceSection, PerformanceSection,
            NamingSection, TemplateSection, ActionSection, FileSection, MailSection, AdvancedSection
        });

        // Runs last so the overrides act on options already placed in sections. Example: for a
        // type where HasReplication() is true, TableCreation goes from Recreate to ExpectExisting,
        // and CreateIndexes and CreateForeignKeys go from true to false. Any other type keeps all
        // three defaults.
        if (ProjectTypeOption().Value.HasReplication())
        {
            TableCreation.Value = ReplicationEngine.Options.TableCreation.ExpectExisting;
            CreateIndexes.Value = false;
            CreateForeignKeys.Value = false;
        }
    }

    #region accessors

    /// <summary>
    /// Each accessor returns the field itself, so writing Value through it changes the same
    /// instance the constructor put into a section.
    /// </summary>
    public EnumOption<ReplicationProjectType> ProjectTypeOption() => _projectType;

    public EnumOption<TableCreation> TableCreation => _tableCreation;

    public EnumOption<DataCopying> DataCopying => _dataCopying;

    public BoolOption HiddenFlagOption() => _hiddenFlag;

    public EnumOption<DataValidation> ValidationModeOption() => _validationMode;

    public BoolOption CreateIndexes => _createIndexes;

    public BoolOption CreateForeignKeys => _createForeignKeys;

    public BoolOption IncludeViewsOption() => _includeViews;

    public BoolOption IncludeTriggersOption() => _includeTriggers;

    public EnumOption<DistributionPolicy> DistributionModeOption() => _distributionMode;

    public EnumOption<TableIndexing> IndexingModeOption() => _indexingMode;

    public BoolOption SkipEmptyTablesOption() => _skipEmptyTables;

    public BoolOption SkipViewsOption() => _skipViews;

    public BoolOption KeepTempFilesOption() => _keepTempFiles;

    public FolderOption OutputFolderOption() => _outputFolder;

    public StringOption OutputPrefixOption() => _outputPrefix;

    public BoolOption CopySchemaOption() => _copySchema;

    public BoolOption CopyCommentsOption() => _copyComments;

    public BoolOption CopyDefaultsOption() => _copyDefaults;

    public BoolOption CopySequencesOption() => _copySequences;

    public BoolOption LogVerboseOption() => _logVerbose;

    public BoolOption LogTimestampsOption() => _logTimestamps;

    public BoolOption FetchMetaOnlyForSelectedTables => _fetchMetaOnlyForSelectedTables;

    public BoolOption NeverCountRecords => _neverCountRecords;

    public IntOption ThreadCountOption() => _threadCount;

    public StringOption ThreadPrefixOption() => _threadPrefix;

    public BoolOption UseCompressionOption() => _useCompression;

    public IntOption RetryCountOption() => _retryCount;

    public IntOption TimeoutSecondsOption() => _timeoutSeconds;

    public BoolOption UseBatchingOption() => _useBatching;

    public IntOption BatchSizeOption() => _batchSize;

    public IntOption MaxRowsOption() => _maxRows;

    public StringOption ColumnPrefixOption() => _columnPrefix;

    /// <summary>
    /// Swaps the field only; the section entry made in the constructor is not touched here.
    /// </summary>
    public void SetColumnPrefix(StringOption value) => _columnPrefix = value;

    public IntOption MaxErrorsOption() => _maxErrors;

    public IntOption ParallelDegreeOption() => _parallelDegree;

    public EnumOption<CasingMode> NamingCaseOption() => _namingCase;

    public MemoOption PreScriptOption() => _preScript;

    public MemoOption PostScriptOption() => _postScript;

    public BoolOption DryRunOption() => _dryRun;

    public FolderOption TempFolderOption() => _tempFolder;

    public EnumOption<Nullability> NullHandlingOption() => _nullHandling;

    public BoolOption IncludeNullableOption() => _includeNullable;

    public BoolOption IncludeDefaultsOption() => _includeDefaults;

    public BoolOption ForceRecreateOption() => _forceRecreate;

    public BoolOption UseTransactionsOption() => _useTransactions;

    public IntOption CommandTimeoutOption() => _commandTimeout;

    public StringOption ConnectionTagOption() => _connectionTag;

    public MemoOption HeaderNoteOption() => _headerNote;

    public MemoOption FooterNoteOption() => _footerNote;

    public MemoOption ExcludeListOption() => _excludeList;

    public MemoOption IncludeListOption() => _includeList;

    public MemoOption ExtraNotesOption() => _extraNotes;

    public EnumOption<LogSavingStrategy> LogRetentionOption() => _logRetention;

    public ButtonOption RunButtonOption() => _runButton;

    public ButtonOption StopButtonOption() => _stopButton;

    public FileOption SourceFileOption() => _sourceFile;

    public FileOption TargetFileOption() => _targetFile;

    public FileOption SchemaFileOption() => _schemaFile;

    public FileOption ScriptFileOption() => _scriptFile;

    public FileOption MappingFileOption() => _mappingFile;

    public FileOption ConfigFileOption() => _configFile;

    public BoolOption UseCustomMappingOption() => _useCustomMapping;

    public FileOption LogFileOption() => _logFile;

    public FileOption ErrorLogFileOption() => _errorLogFile;

    public FileOption ReportFileOption() => _reportFile;

    public FileOption CertificateFileOption() => _certificateFile;

    public FileOption KeyFileOption() => _keyFile;

    public FileOption LicenseFileOption() => _licenseFile;

    public EnumOption<MailerBehavior> MailerModeOption() => _mailerMode;

    public StringOption SmtpHostOption() => _smtpHost;

    public StringOption SmtpUserOption() => _smtpUser;

    public IntOption SmtpPortOption() => _smtpPort;

    public StringOption SmtpSenderOption() => _smtpSender;

    public PasswordOption SmtpPasswordOption() => _smtpPassword;

    public BoolOption UseSslOption() => _useSsl;

    public StringOption MailRecipientOption() => _mailRecipient;

    public StringOption MailCopyOption() => _mailCopy;

    public ButtonOption TestMailButtonOption() => _testMailButton;

    public BoolOption NotifyOnFailureOption() => _notifyOnFailure;

    public BoolOption NotifyOnSuccessOption() => _notifyOnSuccess;

    public BoolOption AttachLogOption() => _attachLog;

    /// <summary>
    /// Returns the button that ends AdvancedSection.
    /// </summary>
    public ButtonOption ResetButtonOption() => _resetButton;

    #endregion
}
