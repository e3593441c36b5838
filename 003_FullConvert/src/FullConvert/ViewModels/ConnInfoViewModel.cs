/*
 * Holds every connection setting for one side of a conversion as change-notifying properties, and
 * rebuilds a ConnInfo description from them on each read of Info. Setters of settings that go into
 * that description also raise a change for Info, so anything bound to the whole description
 * refreshes. Populate copies a ConnInfo back into the properties. Prefill sets the
 * engine-dependent flags and then populates from a fresh ConnInfo for that engine and side.
 * Reactive subscriptions made in the constructor recompute derived flags and choice lists when
 * their source properties change. Browse methods, the registry-based DSN lookup and the
 * asynchronous database listing feed user or engine choices back into the same properties.
 */
namespace FullConvert.ViewModels;

using System.Collections.Immutable;
using System.IO;
using System.Reactive.Linq;
using System.Runtime.CompilerServices;
using Meta;
using Meta.ConnInfos;
using Meta.Databases.Postgres;
using Meta.Databases.Siard;
using Meta.FileStorage;
using Microsoft.Win32;
using ReactiveUI;

/// <summary>
/// Every property follows one pattern. The setter returns early when the value is unchanged,
/// comparing strings ordinally, so an unchanged value raises no notification. Settings that are
/// copied into Info also notify Info. Pure UI state such as visibility flags and choice lists
/// notifies only itself.
/// </summary>
public class ConnInfoViewModel : ViewModelBase
{
    /// <summary>
    /// Windows file-dialog filter syntax: display text, a bar, then the pattern, here matching
    /// every file.
    /// </summary>
    public const string CERTIFICATE_FILE_FILTER = "All files (*.*)|*.*";
    /// <summary>
    /// Receives the exception message when PopulateDatabasesAsync fails; while null, such failures
    /// are not reported anywhere.
    /// </summary>
    private Action<string>? databaseDropdownErrorCallback;
    private bool isCommaDelimiter;
    private bool isDbfTarget;
    private bool isMySql;
    private bool isMySqlOrPostgres;
    private bool isStorageAzureAdlsVisible;
    private bool isStorageAzureVisible;
    private bool isStorageLocalVisible;
    private bool isQuickBooks;
    private bool isTabDelimiter;
    /// <summary>
    /// Backs ExcelVersionToUse, which Info writes to ConnInfo.ExcelVersion.
    /// </summary>
    private ExcelVersion excelVersion;
    private SqlServerNetworkLibraryType networkLibrary;
    private string clientLibrary;
    private bool canSpecifyCharset;
    private string role;
    private int dialect;
    private SqlServerAuthenticationType sqlAuthentication;
    /// <summary>
    /// Stays null until PopulateNetworkInstances runs, because the constructor does not set it.
    /// </summary>
    private string[] networkInstances;
    private bool usernameVisible;
    private bool passwordVisible;
    private bool firstRowColumnNames;
    private bool encrypted;
    private bool trustServerCertificate;
    private bool supportsAuthentication;
    private bool shouldOfferToReadViews;
    private bool includeViews;
    private string includeSystemTableOwners;
    private int maxDatabaseSize;
    private bool identifierDelimitation;
    private bool usesCharsetOnConnect;
    private bool shouldShowSqlAzureUser;
    private bool shouldShowSqlAzurePassword;
    private EngineType engine;
    private bool isTarget;
    private string server;
    private int port;
    private string username;
    private string password;
    private string sid;
    private bool canUseSsl;
    private string sslCertificate;
    private string sslKey;
    private string sslCertificatePassword;

    private bool usingSsh;
    private string sshServer;
    private int sshPort;
    private SshAuthenticationMethod sshAuthentication;
    private string sshUsername;
    private string sshKeyFile;
    private string sshKeyFilePassword;
    private string sshPassword;
    /// <summary>
    /// Populate fills this from ConnInfo, but Info does not include it, so its setter notifies only
    /// itself.
    /// </summary>
    private int sshLocalForwardingPort;
    private AdvantageConnectionType advantageConnectionType;
    private bool advantageExclusiveFileLock;
    private bool advantageIsLocal;
    private string sybaseServerName;
    private string systemDatabase;
    private string systemUsername;
    private string systemPassword;
    private string csvRowDelimiter;
    private bool isCustomDelimiter;
    private string customDelimiterText;
    private DbfTargetVersionType dbfTargetVersion;
    /// <summary>
    /// Empty until Populate loads ConnInfo.DbfTargetVersionTypes into it.
    /// </summary>
    private ImmutableArray<DbfTargetVersionType> dbfTargetVersions;
    private OdbcConnectionMode odbcConnMode;
    private string dsn;
    private string odbcConnectionString;
    /// <summary>
    /// The same list instance is normally kept; FetchDsnList and Populate replace its items through
    /// SetItems instead of assigning a new list.
    /// </summary>
    private ObservableList<string> dsnList;
    private OracleConnectionType oracleConnectionType;
    private OracleConnectionMode oraConnMode;
    private OracleServiceSidMode sidMode;
    private string oracleWalletLocation;
    /// <summary>
    /// Set only through Populate; Info applies it after FillDbConnInfos, so this value replaces
    /// whatever PostgresConnInfo that call produced.
    /// </summary>
    private PostgresConnInfo postgresInfo;
    private SiardConnInfoViewModel siardInfoViewModel;
    private StorageType storageType;
    private StorageFormatType storageFormat;
    private StorageCompressionType storageCompression;
    private string stagingFolder;
    private bool azurePathStructure;
    private AmazonS3ConnInfo amazonS3ConnInfo;
    private AzureConnInfo azureConnInfo;
    private StorageDataHandling dataHandling;
    private FileDataInferring fileDataInferring;
    private ImmutableArray<string> charsets;
    private string charset;
    /// <summary>
    /// Populate seeds this with just the saved database, so the dropdown can show the current
    /// choice before a real listing is fetched.
    /// </summary>
    private string[] databases;
    private string database;
    /// <summary>
    /// Kept in step with Engine by the engine subscription in the constructor.
    /// </summary>
    private bool canListDatabases;

    /// <summary>
    /// WhenAnyValue emits the current value as soon as it is subscribed. So the StorageType,
    /// StorageFormat and SqlAuthentication handlers run once here to initialise their derived
    /// state. The two Engine handlers use Skip(1): they ignore the initial default and react only
    /// to later changes.
    /// </summary>
    public ConnInfoViewModel()
    {
        csvRowDelimiter = "FirebirdExplorer";

        dbfTargetVersions = ImmutableArray<DbfTargetVersionType>.Empty;

        dsnList = new ObservableList<string>();

        // These two defaults are recomputed straight away when the StorageType subscription below
        // runs StorageTypeSetup for the first time.
        isStorageLocalVisible = true;

        isStorageAzureAdlsVisible = true;

        // Must exist before the StorageFormat subscription is made, because that subscription
        // immediately calls StorageCompressionSetup, which fills this list.
        StorageCompressions = new ObservableList<StorageCompressionType>();

        dataHandling = StorageDataHandling.LoadServer;

        charsets = ImmutableArray<string>.Empty;

        databases = [];

        // Identifier delimitation starts enabled; Populate later overwrites it from the ConnInfo.
        identifierDelimitation = true;

        // Re-derives which storage panels are visible whenever the storage type changes.
        this.WhenAnyValue(x => x.StorageType)
            .Subscribe(x => StorageTypeSetup());

        // Narrows or widens the offered compressions whenever the storage format changes.
        this.WhenAnyValue(x => x.StorageFormat)
            .Subscribe(_ => StorageCompressionSetup());

        this.WhenAnyValue(x => x.SqlAuthentication)
            .Subscribe(x =>
            {
                // Default shows both the user and the password fields, Active Directory Integrated
                // shows the user field only, and Active Directory Interactive shows both. Every
                // other authentication type hides both.
                ShouldShowSqlAzureUser = x is SqlServerAuthenticationType.Default or
                    SqlServerAuthenticationType.AadIntegrated or
                    SqlServerAuthenticationType.AadInteractive;

                ShouldShowSqlAzurePassword = x is SqlServerAuthenticationType.Default or
                    SqlServerAuthenticationType.AadInteractive;
            });

        // Combines engine and side into one stream. After the skipped first emission, IsDbfTarget
        // follows any change to either value. Example: with IsTarget true, switching Engine to DBF
        // sets it true; switching to any other engine sets it false again.
        this.WhenAnyValue(x => x.Engine, x => x.IsTarget)
            .Skip(1)
            .Subscribe(x =>
            {
                IsDbfTarget = x.Item2 && x.Item1 == EngineType.DBF;
            });

        // Recomputes every engine-derived flag on each engine change after the first emission.
        this.WhenAnyValue(x => x.Engine)
            .Skip(1)
            .Subscribe(x =>
            {
                IsMySql = x.IsMySqlEngine();
                // Reads IsMySql, which the line above has just assigned, so these two statements
                // must stay in this order.
                IsMySqlOrPostgres = IsMySql || x.IsPostgresEngine();

                // Only these three engines qualify; Postgres is excluded here even though
                // IsMySqlOrPostgres includes it.
                UsesCharsetOnConnect = x is EngineType.MySQL or EngineType.MariaDB or EngineType.TiDb;

                CanListDatabases = x.SupportsDatabaseList();
            });
    }

    public bool IsMySql
    {
        get => isMySql;
        set
        {
            if (isMySql == value) return;

            isMySql = value;
            NotifyOfPropertyChange();
        }
    }

    public bool IsMySqlOrPostgres
    {
        get => isMySqlOrPostgres;
        set
        {
            if (isMySqlOrPostgres == value) return;

            isMySqlOrPostgres = value;
            NotifyOfPropertyChange();
        }
    }

    public bool UsesCharsetOnConnect
    {
        get => usesCharsetOnConnect;
        set
        {
            if (usesCharsetOnConnect == value) return;

            usesCharsetOnConnect = value;
            NotifyOfPropertyChange();
        }
    }

    public bool ShouldShowSqlAzureUser
    {
        get => shouldShowSqlAzureUser;
        set
        {
            if (shouldShowSqlAzureUser == value) return;

            shouldShowSqlAzureUser = value;
            NotifyOfPropertyChange();
        }
    }

    public bool ShouldShowSqlAzurePassword
    {
        get => shouldShowSqlAzurePassword;
        set
        {
            if (shouldShowSqlAzurePassword == value) return;

            shouldShowSqlAzurePassword = value;
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// An engine change also drives the two Engine subscriptions made in the constructor, which
    /// update IsDbfTarget, the MySQL and Postgres flags, UsesCharsetOnConnect and CanListDatabases.
    /// </summary>
    public EngineType Engine
    {
        get => engine;
        set
        {
            if (engine == value) return;

            engine = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public bool IsTarget
    {
        get => isTarget;
        set
        {
            if (isTarget == value) return;

            isTarget = value;
            NotifyOfPropertyChange();
        }
    }

    public string Server
    {
        get => server;
        set
        {
            if (string.Equals(server, value, StringComparison.Ordinal)) return;

            server = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public int Port
    {
        get => port;
        set
        {
            if (port == value) return;

            port = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string Username
    {
        get => username;
        set
        {
            if (string.Equals(username, value, StringComparison.Ordinal)) return;

            username = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string Password
    {
        get => password;
        set
        {
            if (string.Equals(password, value, StringComparison.Ordinal)) return;

            password = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string Sid
    {
        get => sid;
        set
        {
            if (string.Equals(sid, value, StringComparison.Ordinal)) return;

            sid = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Set by Prefill from the engine's membership in SupportSslEngines; it is not part of Info.
    /// </summary>
    public bool CanUseSsl
    {
        get => canUseSsl;
        set
        {
            if (canUseSsl == value) return;

            canUseSsl = value;
            NotifyOfPropertyChange();
        }
    }

    public string SslCertificate
    {
        get => sslCertificate;
        set
        {
            if (string.Equals(sslCertificate, value, StringComparison.Ordinal)) return;

            sslCertificate = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string SslKey
    {
        get => sslKey;
        set
        {
            if (string.Equals(sslKey, value, StringComparison.Ordinal)) return;

            sslKey = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string SslCertificatePassword
    {
        get => sslCertificatePassword;
        set
        {
            if (string.Equals(sslCertificatePassword, value, StringComparison.Ordinal)) return;

            sslCertificatePassword = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Seeds the dialog with the current path and writes the result back only when the dialog call
    /// returns true, so a cancelled dialog leaves the property as it was.
    /// </summary>
    public void OpenSslCertificate()
    {
        var selected = SslCertificate;

        const string filter = "All files (*.*)|*.*";

        if (!AppHelpers.OpenFile(ref selected, filter)) return;

        SslCertificate = selected;
    }

    /// <summary>
    /// Same flow as OpenSslCertificate, but for the SSL key path.
    /// </summary>
    public void OpenSslKey()
    {
        var selected = SslKey;

        const string filter = "All files (*.*)|*.*";

        if (!AppHelpers.OpenFile(ref selected, filter)) return;

        SslKey = selected;
    }

    /// <summary>
    /// Info copies this flag as UseSsh; the SSH fields below are copied into Info alongside it.
    /// </summary>
    public bool UsingSsh
    {
        get => usingSsh;
        set
        {
            if (usingSsh == value) return;

            usingSsh = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string SshServer
    {
        get => sshServer;
        set
        {
            if (string.Equals(sshServer, value, StringComparison.Ordinal)) return;

            sshServer = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public int SshPort
    {
        get => sshPort;
        set
        {
            if (sshPort == value) return;

            sshPort = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public SshAuthenticationMethod SshAuthentication
    {
        get => sshAuthentication;
        set
        {
            if (sshAuthentication == value) return;

            sshAuthentication = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string SshUsername
    {
        get => sshUsername;
        set
        {
            if (string.Equals(sshUsername, value, StringComparison.Ordinal)) return;

            sshUsername = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string SshKeyFile
    {
        get => sshKeyFile;
        set
        {
            if (string.Equals(sshKeyFile, value, StringComparison.Ordinal)) return;

            sshKeyFile = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string SshKeyFilePassword
    {
        get => sshKeyFilePassword;
        set
        {
            if (string.Equals(sshKeyFilePassword, value, StringComparison.Ordinal)) return;

            sshKeyFilePassword = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string SshPassword
    {
        get => sshPassword;
        set
        {
            if (string.Equals(sshPassword, value, StringComparison.Ordinal)) return;

            sshPassword = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public int SshLocalForwardingPort
    {
        get => sshLocalForwardingPort;
        set
        {
            if (sshLocalForwardingPort == value) return;

            sshLocalForwardingPort = value;
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Same flow as the other browse methods: the current key-file path seeds the dialog and is
    /// replaced only on confirmation.
    /// </summary>
    public void OpenSshKeyFile()
    {
        var selected = SshKeyFile;

        const string filter = "All files (*.*)|*.*";

        if (!AppHelpers.OpenFile(ref selected, filter)) return;

        SshKeyFile = selected;
    }

    public AdvantageConnectionType AdvantageConnectionType
    {
        get => advantageConnectionType;
        set
        {
            if (advantageConnectionType == value) return;

            advantageConnectionType = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }
    
    public bool AdvantageExclusiveFileLock
    {
        get => advantageExclusiveFileLock;
        set
        {
            if (advantageExclusiveFileLock == value) return;

            advantageExclusiveFileLock = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public bool AdvantageIsLocal
    {
        get => advantageIsLocal;
        set
        {
            if (advantageIsLocal == value) return;

            advantageIsLocal = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string SybaseServerName
    {
        get => sybaseServerName;
        set
        {
            if (string.Equals(sybaseServerName, value, StringComparison.Ordinal)) return;

            sybaseServerName = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string SystemDatabase
    {
        get => systemDatabase;
        set
        {
            if (string.Equals(systemDatabase, value, StringComparison.Ordinal)) return;

            systemDatabase = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string SystemUsername
    {
        get => systemUsername;
        set
        {
            if (string.Equals(systemUsername, value, StringComparison.Ordinal)) return;

            systemUsername = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string SystemPassword
    {
        get => systemPassword;
        set
        {
            if (string.Equals(systemPassword, value, StringComparison.Ordinal)) return;

            systemPassword = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Copied into Info unchanged, while the column separator is derived separately by
    /// GetCsvSeparator.
    /// </summary>
    public string CsvRowDelimiter
    {
        get => csvRowDelimiter;
        set
        {
            if (string.Equals(csvRowDelimiter, value, StringComparison.Ordinal)) return;

            csvRowDelimiter = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// The three delimiter flags are independent booleans rather than one enum. Populate sets
    /// exactly one of them, and GetCsvSeparator resolves any overlap by checking them in a fixed
    /// order.
    /// </summary>
    public bool IsCommaDelimiter
    {
        get => isCommaDelimiter;
        set
        {
            if (isCommaDelimiter == value) return;

            isCommaDelimiter = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public bool IsTabDelimiter
    {
        get => isTabDelimiter;
        set
        {
            if (isTabDelimiter == value) return;

            isTabDelimiter = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public bool IsCustomDelimiter
    {
        get => isCustomDelimiter;
        set
        {
            if (isCustomDelimiter == value) return;

            isCustomDelimiter = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Only the first character of this text becomes the separator; any further characters are
    /// ignored.
    /// </summary>
    public string CustomDelimiterText
    {
        get => customDelimiterText;
        set
        {
            if (string.Equals(customDelimiterText, value, StringComparison.Ordinal)) return;

            customDelimiterText = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Checks the flags in priority order: comma wins over tab, and tab wins over custom. If no
    /// flag is set, the separator falls back to a comma. With custom on, the result is the first
    /// character of the custom text. Example: custom text ";x" yields ';'. Empty custom text
    /// throws, and because Info calls this method, reading Info throws in that state too.
    /// </summary>
    private char GetCsvSeparator()
    {
        if (IsCommaDelimiter) return ',';

        if (IsTabDelimiter) return '\t';

        if (!IsCustomDelimiter) return ',';

        if (CustomDelimiterText.Length > 0) return CustomDelimiterText[0];

        throw new ArgumentException($"CSV separator: Invalid custom delimiter '{CustomDelimiterText}'.");
    }

    public DbfTargetVersionType DbfTargetVersion
    {
        get => dbfTargetVersion;
        set
        {
            if (dbfTargetVersion == value) return;

            dbfTargetVersion = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Equals on an ImmutableArray compares the underlying array reference, so assigning a
    /// different array with the same items still notifies. This list is not part of Info.
    /// </summary>
    public ImmutableArray<DbfTargetVersionType> DbfTargetVersions
    {
        get => dbfTargetVersions;
        set
        {
            if (Equals(dbfTargetVersions, value)) return;

            dbfTargetVersions = value;
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Derived only by the Engine and IsTarget subscription; it is not written into Info.
    /// </summary>
    public bool IsDbfTarget
    {
        get => isDbfTarget;
        set
        {
            if (isDbfTarget == value) return;

            isDbfTarget = value;
            NotifyOfPropertyChange();
        }
    }

    public OdbcConnectionMode OdbcConnMode
    {
        get => odbcConnMode;
        set
        {
            if (odbcConnMode == value) return;

            odbcConnMode = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Info copies this value as OdbcDsn. Populate sets it after loading the DSN list so that the
    /// chosen name is already among the items.
    /// </summary>
    public string Dsn
    {
        get => dsn;
        set
        {
            if (string.Equals(dsn, value, StringComparison.Ordinal)) return;

            dsn = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string OdbcConnectionString
    {
        get => odbcConnectionString;
        set
        {
            if (string.Equals(odbcConnectionString, value, StringComparison.Ordinal)) return;

            odbcConnectionString = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Pure UI state, so the setter does not notify Info.
    /// </summary>
    public ObservableList<string> DsnList
    {
        get => dsnList;
        set
        {
            if (Equals(dsnList, value)) return;

            dsnList = value;
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Reads the current user's data sources first and then the machine's. Because
    /// GetRegistryValues skips names it already holds, a name present in both keeps the current
    /// user's entry. Only the names are used. A missing key yields null from OpenSubKey, which
    /// GetRegistryValues ignores.
    /// </summary>
    public void FetchDsnList()
    {
        var values = new Dictionary<string, string?>();

        using (var userKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\ODBC\\ODBC.INI\\ODBC Data Sources", false)) GetRegistryValues(userKey, values);
        using (var machineKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\ODBC\\ODBC.INI\\ODBC Data Sources", false)) GetRegistryValues(machineKey, values);

        // The union adds a single empty entry, and ordering places it first. Example: user sources
        // "A", machine sources "A" and "B" produce "", "A", "B".
        DsnList.SetItems(values.Keys.Union<string?>([string.Empty]).OrderBy(x => x));
    }

    public OracleConnectionType OracleConnectionType
    {
        get => oracleConnectionType;
        set
        {
            if (oracleConnectionType == value) return;

            oracleConnectionType = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Info copies this as OracleConnMode, next to OracleConnectType and the SID settings.
    /// </summary>
    public OracleConnectionMode OraConnMode
    {
        get => oraConnMode;
        set
        {
            if (oraConnMode == value) return;

            oraConnMode = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public OracleServiceSidMode SidMode
    {
        get => sidMode;
        set
        {
            if (sidMode == value) return;

            sidMode = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string OracleWalletLocation
    {
        get => oracleWalletLocation;
        set
        {
            if (string.Equals(oracleWalletLocation, value, StringComparison.Ordinal)) return;

            oracleWalletLocation = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// The setter is private, so this value changes only through Populate.
    /// </summary>
    public PostgresConnInfo PostgresInfo
    {
        get => postgresInfo;
        private set 
        {
            if (postgresInfo == value) return;
            postgresInfo = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Replaced with a new instance on every Populate. This setter notifies Info only when the
    /// instance itself is replaced, not when the child's own properties change.
    /// </summary>
    public SiardConnInfoViewModel SiardInfoViewModel
    {
        get => siardInfoViewModel;
        set
        {
            if (Equals(siardInfoViewModel, value)) return;
            siardInfoViewModel = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Derives the LOB folder from the database file name. Example: Database
    /// "C:\\data\\sales.siard" gives "LOBS\\sales_LOBS". A null Database gives "LOBS\\_LOBS",
    /// because GetFileNameWithoutExtension returns null for null. Any exception raised while
    /// building or assigning the path is swallowed, and LobFolder keeps its previous value.
    /// </summary>
    public void SetSiardLobExternalDefault()
    {
        try
        {
            SiardInfoViewModel.LobFolder = "LOBS\\" + Path.GetFileNameWithoutExtension(Database) + "_LOBS";
        }
        catch
        {
        }
    }

    /// <summary>
    /// A null LobFolder is what this method sets for the internal LOB choice, in contrast to the
    /// folder path set by SetSiardLobExternalDefault.
    /// </summary>
    public void SetSiardLobInternalDefault()
    {
        SiardInfoViewModel.LobFolder = null;
    }

    /// <summary>
    /// Besides notifying, each change runs StorageTypeSetup through the constructor's subscription.
    /// </summary>
    public StorageType StorageType
    {
        get => storageType;
        set
        {
            if (storageType == value) return;

            storageType = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Each change runs StorageCompressionSetup through the constructor's subscription.
    /// </summary>
    public StorageFormatType StorageFormat
    {
        get => storageFormat;
        set
        {
            if (storageFormat == value) return;

            storageFormat = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public StorageCompressionType StorageCompression
    {
        get => storageCompression;
        set
        {
            if (storageCompression == value) return;

            storageCompression = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Info uses this only for non-local storage; for local storage, Database is sent as the
    /// staging folder instead.
    /// </summary>
    public string StagingFolder
    {
        get => stagingFolder;
        set
        {
            if (string.Equals(stagingFolder, value, StringComparison.Ordinal)) return;

            stagingFolder = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public bool AzurePathStructure
    {
        get => azurePathStructure;
        set
        {
            if (azurePathStructure == value) return;

            azurePathStructure = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public bool IsStorageLocalVisible
    {
        get => isStorageLocalVisible;
        set
        {
            if (isStorageLocalVisible == value) return;

            isStorageLocalVisible = value;
            NotifyOfPropertyChange();
        }
    }

    public bool IsStorageAzureVisible
    {
        get => isStorageAzureVisible;
        set
        {
            if (isStorageAzureVisible == value) return;

            isStorageAzureVisible = value;
            NotifyOfPropertyChange();
        }
    }

    public bool IsStorageAzureAdlsVisible
    {
        get => isStorageAzureAdlsVisible;
        set
        {
            if (isStorageAzureAdlsVisible == value) return;

            isStorageAzureAdlsVisible = value;
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Example: Local shows only the local panel. AzureDataLakeGen2 hides the local panel and shows
    /// both the Azure panel and the ADLS panel. Every other non-local type shows the Azure panel
    /// without the ADLS one.
    /// </summary>
    public void StorageTypeSetup()
    {
        IsStorageLocalVisible = StorageType == StorageType.LocalStorage;

        IsStorageAzureVisible = StorageType != StorageType.LocalStorage;

        IsStorageAzureAdlsVisible = StorageType == StorageType.AzureDataLakeStorageGen2;
    }

    public ObservableList<StorageCompressionType> StorageCompressions { get; }

    /// <summary>
    /// For CSV, Brotli is replaced by Gzip before the offered list shrinks to None and Gzip. This
    /// keeps a Brotli selection from being left outside the new list. Any other format offers every
    /// StorageCompressionType value.
    /// </summary>
    public void StorageCompressionSetup()
    {
        if (StorageFormat == StorageFormatType.Csv && StorageCompression == StorageCompressionType.Brotli)
        {
            StorageCompression = StorageCompressionType.Gzip;
        }

        if (StorageFormat == StorageFormatType.Csv)
        {
            StorageCompressions.SetItems([StorageCompressionType.None, StorageCompressionType.Gzip]);
        }
        else
        {
            StorageCompressions.SetItems(Util.Extensions.EnumExtensions.Values<StorageCompressionType>());
        }
    }

    /// <summary>
    /// Only a replacement of the whole object notifies Info.
    /// </summary>
    public AmazonS3ConnInfo AmazonS3ConnInfo
    {
        get => amazonS3ConnInfo;
        set
        {
            if (Equals(amazonS3ConnInfo, value)) return;

            amazonS3ConnInfo = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public AzureConnInfo AzureConnInfo
    {
        get => azureConnInfo;
        set
        {
            if (azureConnInfo == value) return;

            azureConnInfo = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public StorageDataHandling DataHandling
    {
        get => dataHandling;
        set
        {
            if (dataHandling == value) return;

            dataHandling = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public FileDataInferring FileDataInferring
    {
        get => fileDataInferring;
        set
        {
            if (fileDataInferring == value) return;

            fileDataInferring = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }
    /// <summary>
    /// Populate keeps the current list when the incoming ConnInfo carries no charsets, so an empty
    /// list never replaces a filled one there.
    /// </summary>
    public ImmutableArray<string> Charsets
    {
        get => charsets;
        set
        {
            if (Equals(charsets, value)) return;

            charsets = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string Charset
    {
        get => charset;
        set
        {
            if (string.Equals(charset, value, StringComparison.Ordinal)) return;

            charset = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// A fresh array always differs by reference, so each assignment notifies. The list is not part
    /// of Info.
    /// </summary>
    public string[] Databases
    {
        get => databases;
        set
        {
            if (Equals(databases, value)) return;

            databases = value;
            NotifyOfPropertyChange();
        }
    }

    public string Database
    {
        get => database;
        set
        {
            if (string.Equals(database, value, StringComparison.Ordinal)) return;

            database = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Derived from Engine.SupportsDatabaseList by the engine subscription.
    /// </summary>
    public bool CanListDatabases
    {
        get => canListDatabases;
        set
        {
            if (canListDatabases == value) return;

            canListDatabases = value;
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Set by Populate, and true only for QuickBooksOnline; not part of Info.
    /// </summary>
    public bool IsQuickBooks
    {
        get => isQuickBooks;
        set
        {
            if (isQuickBooks == value) return;

            isQuickBooks = value;
            NotifyOfPropertyChange();
        }
    }

    public ExcelVersion ExcelVersionToUse
    {
        get => excelVersion;
        set
        {
            if (excelVersion == value) return;

            excelVersion = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public SqlServerNetworkLibraryType NetworkLibrary
    {
        get => networkLibrary;
        set
        {
            if (networkLibrary == value) return;

            networkLibrary = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string ClientLibrary
    {
        get => clientLibrary;
        set
        {
            if (string.Equals(clientLibrary, value, StringComparison.Ordinal)) return;

            clientLibrary = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public bool CanSpecifyCharset
    {
        get => canSpecifyCharset;
        set
        {
            if (canSpecifyCharset == value) return;

            canSpecifyCharset = value;
            NotifyOfPropertyChange();
        }
    }

    public string Role
    {
        get => role;
        set
        {
            if (string.Equals(role, value, StringComparison.Ordinal)) return;

            role = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Info sends this value as FirebirdDialect.
    /// </summary>
    public int Dialect
    {
        get => dialect;
        set
        {
            if (dialect == value) return;

            dialect = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Besides notifying, each change recomputes ShouldShowSqlAzureUser and
    /// ShouldShowSqlAzurePassword through the constructor's subscription.
    /// </summary>
    public SqlServerAuthenticationType SqlAuthentication
    {
        get => sqlAuthentication;
        set
        {
            if (sqlAuthentication == value) return;

            sqlAuthentication = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Filled by PopulateNetworkInstances; not part of Info.
    /// </summary>
    public string[] NetworkInstances
    {
        get => networkInstances;
        set
        {
            if (Equals(networkInstances, value)) return;

            networkInstances = value;
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Set together with PasswordVisible by SetComponentVisibility. Prefill sets PasswordVisible on
    /// its own.
    /// </summary>
    public bool UsernameVisible
    {
        get => usernameVisible;
        set
        {
            if (usernameVisible == value) return;

            usernameVisible = value;
            NotifyOfPropertyChange();
        }
    }

    public bool PasswordVisible
    {
        get => passwordVisible;
        set
        {
            if (passwordVisible == value) return;

            passwordVisible = value;
            NotifyOfPropertyChange();
        }
    }

    public bool FirstRowColumnNames
    {
        get => firstRowColumnNames;
        set
        {
            if (firstRowColumnNames == value) return;

            firstRowColumnNames = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public bool Encrypted
    {
        get => encrypted;
        set
        {
            if (encrypted == value) return;

            encrypted = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public bool TrustServerCertificate
    {
        get => trustServerCertificate;
        set
        {
            if (trustServerCertificate == value) return;

            trustServerCertificate = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public bool SupportsAuthentication
    {
        get => supportsAuthentication;
        set
        {
            if (supportsAuthentication == value) return;

            supportsAuthentication = value;
            NotifyOfPropertyChange();
        }
    }

    public bool ShouldOfferToReadViews
    {
        get => shouldOfferToReadViews;
        set
        {
            if (shouldOfferToReadViews == value) return;

            shouldOfferToReadViews = value;
            NotifyOfPropertyChange();
        }
    }

    public bool IncludeViews
    {
        get => includeViews;
        set
        {
            if (includeViews == value) return;

            includeViews = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public string IncludeSystemTableOwners
    {
        get => includeSystemTableOwners;
        set
        {
            if (string.Equals(includeSystemTableOwners, value, StringComparison.Ordinal)) return;

            includeSystemTableOwners = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public int MaxDatabaseSize
    {
        get => maxDatabaseSize;
        set
        {
            if (maxDatabaseSize == value) return;

            maxDatabaseSize = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    public bool IdentifierDelimitation
    {
        get => identifierDelimitation;
        set
        {
            if (identifierDelimitation == value) return;

            identifierDelimitation = value;
            NotifyOfPropertyChange(() => Info);
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Ignores a null key. The first name added wins, and entries whose value is null are skipped.
    /// Non-string values are turned into text with Convert.ToString.
    /// </summary>
    private static void GetRegistryValues(RegistryKey? key, Dictionary<string, string?> values)
    {
        if (key == null) return;

        foreach (var valueName in key.GetValueNames())
        {
            if (!values.ContainsKey(valueName))
            {
                var value = key.GetValue(valueName);

                if (value != null)
                {
                    values.Add(valueName, Convert.ToString(value));
                }
            }
        }
    }

    /// <summary>
    /// The current client-library path seeds the dialog and is replaced only when the dialog call
    /// returns true.
    /// </summary>
    public void OpenClientLibrary()
    {
        var selected = ClientLibrary;

        const string filter = "All files (*.*)|*.*";

        if (!AppHelpers.OpenFile(ref selected, filter)) return;

        ClientLibrary = selected;
    }

    /// <summary>
    /// Chooses the dialog filter from the engine, seeds the dialog with the current Database, and
    /// writes the pick back only on confirmation. Engines without a case here get an all-files
    /// filter.
    /// </summary>
    public void OpenFile()
    {
        var selected = Database;

        switch (Engine)
        {
            case EngineType.Access:
            {
                if (AppHelpers.OpenFile(ref selected, "Microsoft Access Database |*.mdb;*.accdb"))
                {
                    Database = selected;
                }
                break;
            }
            case EngineType.CSV:
            {
                if (AppHelpers.OpenFile(ref selected, "Comma Separated Value |*.csv"))
                {
                    Database = selected;
                }
                break;
            }
            case EngineType.DBF:
            {
                if (AppHelpers.OpenFile(ref selected, "dBase Files |*.dbf"))
                {
                    Database = selected;
                }
                break;
            }
            case EngineType.Excel:
            {
                // The "*.xls*" pattern already matches .xlsx files; the second pattern adds
                // nothing beyond it.
                if (AppHelpers.OpenFile(ref selected, "Excel Files |*.xls*;*.xlsx"))
                {
                    Database = selected;
                }
                break;
            }
            case EngineType.Firebird:
            {
                if (AppHelpers.OpenFile(ref selected, "Firebird Database |*.fdb"))
                {
                    Database = selected;
                }
                break;
            }
            case EngineType.FoxPro:
            {
                if (AppHelpers.OpenFile(ref selected, "FoxPro Database (*.dbc) |*.dbc"))
                {
                    Database = selected;
                }
                break;
            }
            case EngineType.SQLite:
            {
                if (AppHelpers.OpenFile(ref selected, "SQLite Database |*.sqlite3;*.sqlite"))
                {
                    Database = selected;
                }
                break;
            }
            default:
            {
                if (AppHelpers.OpenFile(ref selected, "All Files (*.*)|*.*"))
                {
                    Database = selected;
                }
                break;
            }
        }
    }

    /// <summary>
    /// Browses for the system database path copied into Info as AccessSysDatabase, with the same
    /// write-back-on-confirmation flow.
    /// </summary>
    public void OpenSystemDatabase()
    {
        var selected = SystemDatabase;

        const string filter = "Microsoft Access Database |*.mdb;*.accdb";

        if (!AppHelpers.OpenFile(ref selected, filter)) return;

        SystemDatabase = selected;
    }

    /// <summary>
    /// Seeds the folder dialog with Database when it has text. Both null and empty fall back to the
    /// process's current working directory.
    /// </summary>
    public void OpenFolder()
    {
        var selected = Database?.Length > 0 ? Database : Directory.GetCurrentDirectory();

        if (AppHelpers.OpenFolder(ref selected)) Database = selected;
    }

    /// <summary>
    /// Runs the instance lookup synchronously on the calling thread and replaces NetworkInstances
    /// with its result.
    /// </summary>
    public void PopulateNetworkInstances()
    {
        NetworkInstances = MetaAdapter.Dbs.SqlServer.SqlServer.ServerInstances();
    }


    /// <summary>
    /// Clears the list first so stale names vanish while the new list loads. The database object is
    /// built from Info, so a failure while building Info, such as empty custom delimiter text, is
    /// caught and reported too. Engines that do not implement IDatabaseList leave the list empty.
    /// </summary>
    public async Task PopulateDatabasesAsync()
    {
        Databases = [];

        try
        {
            if (MetaAdapter.Creator.NewDatabase(Info) is Meta.Interfaces.IDatabaseList dbList)
            {
                var list = await dbList.GetDatabaseList();

                Databases = list;
            }
        }
        catch (Exception e)
        {
            // Only the exception message reaches the callback; with no callback set, the failure
            // leaves just the empty list.
            DatabaseDropdownErrorCallback?.Invoke(e.Message);
        }
    }

    public Action<string>? DatabaseDropdownErrorCallback
    {
        get => databaseDropdownErrorCallback;
        set
        {
            if (Equals(databaseDropdownErrorCallback, value)) return;

            databaseDropdownErrorCallback = value;
            NotifyOfPropertyChange();
        }
    }

    /// <summary>
    /// Maps the required file-connection fields to the two visibility flags: None hides both,
    /// Password shows only the password, and UsernamePassword shows both. Any other value throws
    /// SwitchExpressionException.
    /// </summary>
    public void SetComponentVisibility(FileConnectionComponents components)
    {
        switch (components)
        {
            case FileConnectionComponents.None:
            {
                UsernameVisible = false;
                PasswordVisible = false;
                break;
            }
            case FileConnectionComponents.Password:
            {
                UsernameVisible = false;
                PasswordVisible = true;
                break;
            }
            case FileConnectionComponents.UsernamePassword:
            {
                UsernameVisible = true;
                PasswordVisible = true;
                break;
            }
            default:
                throw new SwitchExpressionException(components);
        }
    }
    
    
    /// <summary>
    /// Builds a new ConnInfo on every read, so bindings and callers each get their own snapshot.
    /// StorageConnInfo uses a nested initializer without new, so it sets properties on the instance
    /// ConnInfo already holds. FillDbConnInfos then runs, and the with-copy sets PostgresConnInfo.
    /// IsTarget, SshLocalForwardingPort and the visibility flags are not included.
    /// </summary>
    public ConnInfo Info
    {
        get
        {
            var info = new ConnInfo()
        {
            AccessSysDatabase = SystemDatabase,
            AccessSysPassword = SystemPassword,
            AccessSysUsername = SystemUsername,
            Charset = Charset,
            Charsets = Charsets,
            ClientLibrary = ClientLibrary,
            AdvantageConnectionType = AdvantageConnectionType,
            AdvantageExclusiveFileLock = AdvantageExclusiveFileLock,
            AdvantageIsLocal = AdvantageIsLocal,
            CsvSeparator = GetCsvSeparator(),
            CsvRowDelimiter = CsvRowDelimiter,
            Database = Database,
            DbfTargetVersion = DbfTargetVersion,
            Encrypted = Encrypted,
            ExcelVersion = ExcelVersionToUse,
            FirebirdDialect = Dialect,
            FirstRowColumns = FirstRowColumnNames,
            IncludeSystemTableOwners = IncludeSystemTableOwners,
            IncludeViews = IncludeViews,
            MaxDatabaseSize = MaxDatabaseSize,
            OdbcConnMode = OdbcConnMode, OdbcDsn = Dsn,
            OdbcConnectionString = OdbcConnectionString,
            OracleConnectType = OracleConnectionType, OracleConnMode = OraConnMode,
            OracleSid = Sid, OracleSidMode = SidMode,
            OracleWalletLocation = OracleWalletLocation,
            Password = Password,
            Port = Port,
            Role = Role,
            Server = Server,
            SiardInfo = SiardInfoViewModel?.ToSiardConnInfo() ?? new SiardConnInfo(),
            SqlServerAuthenticationType = SqlAuthentication,
            SqlLibrary = NetworkLibrary,
            SshAuthentication = SshAuthentication,
            SshKeyFile = SshKeyFile,
            SshKeyFilePassword = SshKeyFilePassword,
            SshPassword = SshPassword,
            SshServer = SshServer,
            SshPort = SshPort,
            SshUsername = SshUsername,
            SybaseServerName = SybaseServerName,
            TrustServerCertificate = TrustServerCertificate,
            Type = Engine,
            Username = Username,
            UseSsh = UsingSsh,
            IdentifierDelimitation = IdentifierDelimitation,
            SslCertificate = SslCertificate,
            SslKey = SslKey,
            SslCertificatePassword = SslCertificatePassword,
            FileDataInferring = FileDataInferring,
            StorageConnInfo =
            {
                StorageType = StorageType,
                StorageFormat = StorageFormat,
                StorageCompression =  StorageCompression,
                StagingFolder = StorageType == StorageType.LocalStorage ? Database : StagingFolder,
                ImportPathStructure = AzurePathStructure,
                DataHandling = DataHandling,
                AmazonS3ConnInfo = AmazonS3ConnInfo,
                AzureConnInfo = AzureConnInfo,
            }
        };
            // FillDbConnInfos fills the instance in place (it returns nothing), then the with-copy sets PostgresConnInfo.
            info.FillDbConnInfos();
            return info with
            {
                PostgresConnInfo = PostgresInfo
            };
        }
    }

    /// <summary>
    /// Engine is set first, so the engine subscriptions, CanUseSsl and PasswordVisible all see the
    /// new engine. IsTarget must already be set, because it picks the connection side for the
    /// default ConnInfo. Populate then overwrites every setting with that engine's defaults.
    /// PasswordVisible is false only for InformixNative.
    /// </summary>
    public void Prefill(EngineType engineType)
    {
        Engine = engineType;

        CanUseSsl = EngineTypeExtensions.SupportSslEngines.Contains(Engine);
        PasswordVisible = Engine != EngineType.Informix;

        var info = new ConnInfo(engineType, ConnInfo.IsTargetToConnectionSide(IsTarget));
        Populate(info);
    }

    /// <summary>
    /// Copies every field of the ConnInfo into the matching property, and each assignment raises
    /// its own notifications. Lists are loaded before their selected values (Charsets, Databases,
    /// DbfTargetVersions, DsnList), so each selection is already among the offered items. Setting
    /// StorageFormat runs StorageCompressionSetup with the old compression; the saved compression
    /// assigned right after then takes effect.
    /// </summary>
    public void Populate(ConnInfo info)
    {
        PostgresInfo = info.PostgresConnInfo;
        AdvantageConnectionType = info.AdvantageConnectionType;
        AdvantageExclusiveFileLock = info.AdvantageExclusiveFileLock;
        AdvantageIsLocal = info.AdvantageIsLocal;
        // An incoming ConnInfo with no charsets leaves the current list in place.
        Charsets = info.Charsets.Length > 0 ? info.Charsets : Charsets;
        Charset = info.Charset;
        ClientLibrary = info.ClientLibrary;
        // The custom text always receives the stored separator, even for comma or tab, so
        // switching to the custom option shows the last separator used.
        CustomDelimiterText = info.CsvSeparator.ToString();
        CsvRowDelimiter = info.CsvRowDelimiter;
        // A one-item list holding the saved database lets the dropdown show it before
        // PopulateDatabasesAsync fetches the real list.
        Databases = [info.Database];
        Database = info.Database;
        DbfTargetVersions = ConnInfo.DbfTargetVersionTypes;
        DbfTargetVersion = info.DbfTargetVersion;
        Dialect = info.FirebirdDialect;
        Encrypted = info.Encrypted;
        // Assigned again here, so a direct Populate call also drives the engine subscriptions;
        // after Prefill it is unchanged and raises nothing.
        Engine = info.Type;
        ExcelVersionToUse = info.ExcelVersion;
        FirstRowColumnNames = info.FirstRowColumns;
        IncludeSystemTableOwners = info.IncludeSystemTableOwners;
        IncludeViews = info.IncludeViews;
        IsCommaDelimiter = info.CsvSeparator == ',';
        IsTabDelimiter = info.CsvSeparator == '\t';
        // Example: a stored ';' leaves both comma and tab false, so the custom option is on and
        // CustomDelimiterText holds ";".
        IsCustomDelimiter = !IsCommaDelimiter && !IsTabDelimiter;
        MaxDatabaseSize = info.MaxDatabaseSize;
        NetworkLibrary = info.SqlLibrary;
        IdentifierDelimitation = info.IdentifierDelimitation;
        OdbcConnectionString = info.OdbcConnectionString;
        DsnList.SetItems([info.OdbcDsn]);
        Dsn = info.OdbcDsn;
        OdbcConnMode = info.OdbcConnMode;
        OracleConnectionType = info.OracleConnectType;
        OraConnMode = info.OracleConnMode;
        SidMode = info.OracleSidMode;
        OracleWalletLocation = info.OracleWalletLocation;
        Password = info.Password;
        Port = info.Port;
        Role = info.Role;
        Server = info.Server;
        // A new child view model is created from the SIARD settings, and its replacement notifies
        // Info.
        SiardInfoViewModel = new SiardConnInfoViewModel(info.SiardInfo);
        Sid = info.OracleSid;
        SqlAuthentication = info.SqlServerAuthenticationType;
        IsQuickBooks = info.Type == EngineType.QuickBooks;
        SshAuthentication = info.SshAuthentication;
        SshKeyFile = info.SshKeyFile;
        SshKeyFilePassword = info.SshKeyFilePassword;
        SshLocalForwardingPort = info.SshLocalForwardingPort;
        SshPassword = info.SshPassword;
        SshServer = info.SshServer;
        SshPort = info.SshPort;
        SshUsername = info.SshUsername;
        SybaseServerName = info.SybaseServerName;
        SystemDatabase = info.AccessSysDatabase;
        SystemPassword = info.AccessSysPassword;
        SystemUsername = info.AccessSysUsername;
        TrustServerCertificate = info.TrustServerCertificate;
        Username = info.Username;
        UsingSsh = info.UseSsh;
        SslCertificate = info.SslCertificate;
        SslKey = info.SslKey;
        SslCertificatePassword = info.SslCertificatePassword;
        FileDataInferring = info.FileDataInferring;
        var scinfo = info.StorageConnInfo;
        StorageType = scinfo.StorageType;
        StorageFormat = scinfo.StorageFormat;
        StorageCompression = scinfo.StorageCompression;
        StagingFolder = scinfo.StagingFolder;
        AzurePathStructure = scinfo.ImportPathStructure;
        DataHandling = scinfo.DataHandling;
        AmazonS3ConnInfo = scinfo.AmazonS3ConnInfo;
        AzureConnInfo = scinfo.AzureConnInfo;
    }
}
