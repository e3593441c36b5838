/*
 * Holds one database, file or cloud-storage connection as an immutable record, changed only
 * through 'with' copies, and moves it between project XML, JSON reports and telemetry. The
 * constructors seed engine-specific defaults and choose charset lists by connection side.
 * ReadOldXml then applies each XML node in turn through OverrideValue, fixes CSV charsets and lets
 * the nested per-engine infos pick up the top-level values. WriteXml writes the same settings back
 * as elements. EqualsOther, GetDatabaseHash and GetDatabaseName compare and name connections,
 * reading nested per-engine infos for cloud engines. ShouldSerializeProperty and
 * ShouldReportProperty decide, by engine type and content, which properties reach JSON, reports
 * and the telemetry event that Report sends.
 */
using System.Collections.Immutable;
using System.Diagnostics;
using System.Text.Json.Serialization;
using System.Xml;
using Meta.ConnInfos;
using Meta.Databases.Postgres;
using Meta.Databases.Siard;
using Meta.Databases.Spanner;
using Meta.Databases.SynapseServerless;
using Meta.FileStorage;
using Util;
using Util.Extensions;
using Util.Interfaces;
using Util.Json;
using Util.Json.Attributes;
using Util.Telemetry;

namespace Meta;

/// <summary>
/// Immutable class to support database connections with WITH expressions to assemble modified copies.
/// </summary>
[ToJson]
[DebuggerDisplay("{DebuggerDisplay,nq}")]
public partial record ConnInfo : IToReport
{
   // Constructors
   
   /// <summary>Creates a <see cref="ConnInfo"/> with default property values.</summary>
   /// <remarks>Required for serialization..</remarks>
   public ConnInfo()
   {
      
   }

   /// <summary>Creates a <see cref="ConnInfo"/> with default property values of a <see cref="EngineType"/>.</summary>
   /// <remarks>Not suitable for working with Functions and File Storage. Use <see cref="ConnInfo(EngineType, ConnectionSide)"/> instead.</remarks>
   /// <param name="engineType">The desired engine to set default values.</param>
   public ConnInfo(EngineType engineType)
   {
      // Type is set before any other default, so the two-argument constructor, which chains here
      // first, can switch on it. With this constructor alone no per-engine defaults are applied,
      // only the property initializers.
      Type = engineType;
   }

   /// <summary>Creates a <see cref="ConnInfo"/> with default property values of a <see cref="EngineType"/> and <see cref="ConnectionSide"/>.</summary>
   /// <param name="engineType">The desired engine to set default values.</param>
   /// <param name="side">The desired connection side to set default values.</param>
   public ConnInfo(EngineType engineType, ConnectionSide side) : this(engineType)
   {
      // Engines not listed here keep only the property initializers. StorageConnInfo starts as a
      // new instance for every object, so its members are set in place here rather than through
      // 'with'.
      switch (Type)
      {
         case EngineType.Advantage:
            Username = "adssys";
            Charset = CHARSET_ADS_DEFAULT;
            // The offered charset list depends on the side, while the chosen charset is the same
            // constant on both sides.
            Charsets = side == ConnectionSide.Source ? ADS_CHARSETS_SOURCE : ADS_CHARSETS_TARGET;
            break;

         // CSV starts as local, uncompressed, overwriting storage whose first row holds column
         // names. The target writes CHARSET_UTF8 and the source reads CHARSET_WINDOWS1251, each
         // side with its own list.
         case EngineType.CSV:
            FileDataInferring  = FileDataInferring.Optimized;
            StorageConnInfo.StorageType = StorageType.LocalStorage;
            StorageConnInfo.StorageCompression = StorageCompressionType.None;
            StorageConnInfo.DataHandling = StorageDataHandling.Overwrite;
            FirstRowColumns = true;
            Charset = side == ConnectionSide.Target ? CHARSET_UTF8 : CHARSET_WINDOWS1251;
            Charsets = side == ConnectionSide.Source ? CsvCharsets_Source : CsvCharsets_Target;
            break;

         case EngineType.CockroachDB:
         case EngineType.Greenplum:
            // Replaces the default nested PostgresConnInfo with one built for this engine type, so
            // the nested defaults match the engine and not plain Postgres.
            PostgresConnInfo = new PostgresConnInfo(Type);
            break;

         case EngineType.DBF:
            Charset = side == ConnectionSide.Target ? CHARSET_CP866 : CHARSET_WINDOWS1251;
            Charsets = side == ConnectionSide.Source ? DbfCharsets_Source : DbfCharsets_Target;
            break;

         case EngineType.DB2iSeries:
         case EngineType.DB2Luw:
         case EngineType.DB2zOS:
            Server = "127.0.0.1";
            Username = @"user";
            Port = 50000;
            break;

         case EngineType.Excel:
            FileDataInferring  = FileDataInferring.Optimized;
            StorageConnInfo.StorageType = StorageType.LocalStorage;
            StorageConnInfo.DataHandling = StorageDataHandling.Overwrite;
            FirstRowColumns = true;
            break;

         case EngineType.Firebird:
            Server = "127.0.0.1";
            Port = 3050;
            Username = "sysdba";
            Password = "masterkey";
            // The client library path is built under Util.Helper.AssemblyFolder, so the library is
            // looked up beside the running assembly and not on the system path.
            ClientLibrary = Path.Combine(Util.Helper.AssemblyFolder,"fbclient.dll");
            FirebirdDialect = 3;
            // A Firebird source starts with CHARSET_NONE and a target with CHARSET_UTF8. Both
            // sides share FirebirdCharsets as their list.
            Charset = side == ConnectionSide.Source ? CHARSET_NONE : CHARSET_UTF8;
            Charsets = FirebirdCharsets;
            break;

         case EngineType.Informix:
            Server = "127.0.0.1";
            Username = @"informix";
            Password = "some_password#";
            Port = 9089;
            break;

         case EngineType.Ingres:
            Port = 21071;
            Charsets = IngresCharsets;
            break;

         case EngineType.Interbase:
            Server = "127.0.0.1";
            Username = "sysdba";
            Password = "masterkey";
            Port = 3050;
            FirebirdDialect = 3;
            // The library is chosen by Environment.Is64BitProcess, because a native client library
            // has to match the bitness of the process that loads it.
            ClientLibrary = Path.Combine(Util.Helper.AssemblyFolder, Environment.Is64BitProcess ? "fbclient_2_5_64.dll" : "fbclient_2_5_32.dll");
            Charset = side == ConnectionSide.Source ? CHARSET_NONE : CHARSET_UTF8;
            Charsets = InterbaseCharsets;
            break;

         case EngineType.Json:
            StorageConnInfo.StorageType = StorageType.LocalStorage;
            StorageConnInfo.StorageCompression = StorageCompressionType.None;
            StorageConnInfo.DataHandling = StorageDataHandling.Overwrite;
            break;

         case EngineType.MariaDB:
         case EngineType.MySQL:
            Server = "127.0.0.1";
            Username = "root";
            Port = 3306;
            break;
         
         case EngineType.NuoDb:
            Server = "127.0.0.1";
            Port = 48004;
            Username = "dba";
            break;

         case EngineType.ODBC:
            OdbcConnMode = OdbcConnectionMode.Dsn;
            break;

         case EngineType.Oracle:
            Database = "ORCLPDB1";
            Port = 1521;
            // These values replace the property initializers, which are SysDba mode and Direct
            // connect type, so a new Oracle connection starts with OracleClient, ServiceName,
            // Default mode and encryption on.
            OracleConnectType = OracleConnectionType.OracleClient;
            OracleSidMode = OracleServiceSidMode.ServiceName;
            OracleConnMode = OracleConnectionMode.Default;
            Encrypted = true;
            break;

         case EngineType.Parquet:
            StorageConnInfo.StorageType = StorageType.AzureDataLakeStorage;
            StorageConnInfo.StorageCompression = StorageCompressionType.Snappy;
            StorageConnInfo.DataHandling = StorageDataHandling.Overwrite;
            break;

         case EngineType.Paradox:
            Charset = side == ConnectionSide.Target ? CHARSET_CP850 : CHARSET_WINDOWS1251;
            Charsets = side == ConnectionSide.Source ? ParadoxCharsets_Source : ParadoxCharsets_Target;
            break;

         case EngineType.Pervasive:
            // Pervasive gets an empty string, not null, as its server.
            Server = "";
            Port = 1583;
            Charsets = PervasiveCharsets;
            Charset = CHARSET_PERVASIVE_DEFAULT;
            break;

         case EngineType.Netezza:
            Server = "127.0.0.1";
            Username = "admin";
            Port = 5432;
            // Enumerable.First throws when AutodetectCharset is empty, so this case depends on
            // that list having at least one entry.
            Charset = AutodetectCharset.First();
            Charsets = NetezzaCharsets;
            break;

         case EngineType.RedShift:
            Username = "administrator";
            Port = 5439;
            break;

         case EngineType.SqlAzure:
         case EngineType.FabricSql:
         case EngineType.AzureSqlHyperscale:
            Encrypted = true;
            break;

         case EngineType.GuptaSqlBase:
            Username = "SYSADM";
            Password = "SYSADM";
            Port = 2155;
            break;

         case EngineType.SQLCE:
            // Only SQLCE gets a size here. Other engines keep 0, and ShouldSerializeProperty
            // writes the value only for SQLCE.
            MaxDatabaseSize = 4091;
            break;

         case EngineType.Aps:
         case EngineType.SQLServer:
            // SQL Server and APS start with Windows authentication, although the property
            // initializer is SqlServer.
            SqlServerAuthenticationType = SqlServerAuthenticationType.Windows;
            Port = 1433;
            break;

         case EngineType.Snowflake:
            StorageConnInfo.DataHandling = StorageDataHandling.ClearBeforeRun;
            // Snowflake reads from local storage on the source side and stages in Azure Blob
            // storage on the target side. Its data handling clears the storage before each run.
            StorageConnInfo.StorageType = side == ConnectionSide.Source ? StorageType.LocalStorage : StorageType.AzureBlobStorage;
            break;

         case EngineType.SybaseAsa:
         case EngineType.SybaseIq:
            Charset = CHARSET_UTF8;
            Charsets = SyBaseCharsets;
            break;
            
         case EngineType.SybaseAse:
            Port = 5000;
            Username = "sa";
            Charsets = SybaseAseCharsets;
            Charset = CHARSET_SYBASE_ASE_DEFAULT;
            break;

         case EngineType.Synapse:
            // On the target side Synapse stages Snappy-compressed Parquet in Azure Data Lake
            // storage with the import path structure kept. It reuses the CSV charset lists for the
            // chosen side.
            StorageConnInfo.StorageType = side == ConnectionSide.Source ? StorageType.LocalStorage : StorageType.AzureDataLakeStorage;
            StorageConnInfo.StorageFormat = StorageFormatType.Parquet;
            StorageConnInfo.StorageCompression = StorageCompressionType.Snappy;
            StorageConnInfo.DataHandling = StorageDataHandling.ClearBeforeRun;
            StorageConnInfo.ImportPathStructure = true;
            FirstRowColumns = true;
            CsvRowDelimiter = "\r";
            CsvRowDelimiter += "\n";
            Charset = side == ConnectionSide.Target ? CHARSET_UTF8 : CHARSET_WINDOWS1251;
            Charsets = side == ConnectionSide.Source ? CsvCharsets_Source : CsvCharsets_Target;
            break;

         case EngineType.Teradata:
            Server = "127.0.0.1\\TERADATA";
            Username = "teradata";
            Password = "teradata";
            Database = "teradata";
            Port = 1025;
            break;

         case EngineType.Vertica:
            Server = "127.0.0.1";
            Port = 5433;
            Username = "DBADMIN";
            break;
      }
   }

   // Properties
   
   //#########################################################################################
   //###################################### Ssh ##############################################
   //#########################################################################################
   /// <summary>
   /// Database Engine charset or encoding for strings.
   /// Most used, but other charsets can be included on different engines.
   /// </summary>
   [ToReport]
   public string? Charset { get; init; }
   /// <inheritdoc cref="Charset"/>
   [ToReport(false, false)] public ImmutableArray<string> Charsets { get; init; } = ImmutableArray<string>.Empty;

   /// <summary>
   /// Use a secure shell tunel for connections.
   /// </summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public bool UseSsh { get; init; }

   /// <summary>
   /// Server name or IP for Secure SHell (SSH) connection.
   /// Data are transmit from xxx to <see cref="Server"/> with encryption.
   /// </summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public string? SshServer { get; init; }

   /// <summary>
   /// Server port number for Secure SHell (SSH) connection.
   /// </summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public int SshPort { get; init; } = 22;
   
   /// <summary>
   /// Username to logon on <see cref="SshServer"/>.
   /// Should have sufficient privilege to start connection with the
   /// target <see cref="Server"/> on a target <see cref="Port"/>.
   /// </summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public string? SshUsername { get; init; }
   
   /// <summary>
   /// Password to logon on <see cref="SshServer"/>.
   /// If a <see cref="SshKeyFile"/> is used, this is the password from the file that must decrypt the key.
   /// Maybe empty or null if no password was used to encrypt the key.
   /// </summary>
   [ToReport(false, false)]
   public string? SshPassword { get; init; }
   
   /// <summary>
   /// Key file to logon on <see cref="SshServer"/>.
   /// Only valid if <see cref="SshAuthentication"/> is <see cref="SshAuthenticationMethod.KeyFile"/>.
   /// The key maybe login protected and decrypted with <see cref="SshKeyFilePassword"/>.
   /// </summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public string? SshKeyFile { get; init; }
   
   /// <summary>
   /// Password to decrypt the file from <see cref="SshKeyFile"/>.
   /// </summary>
   [ToReport(false, false)]
   public string? SshKeyFilePassword { get; set; }
   
   /// <summary>
   /// Authentication method options to logon on <see cref="SshServer"/>.
   /// It may use the <see cref="SshKeyFile"/> or using a <see cref="SshPassword"/>.
   /// Database engines may also support native logon on x509 or OAUTH using a certificate.
   /// </summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public SshAuthenticationMethod SshAuthentication { get; init; } = SshAuthenticationMethod.Password;
   
   /// <summary>
   /// Maps the stored SSH authentication text to the enum. A text matching neither constant has no
   /// arm, so the switch expression throws SwitchExpressionException.
   /// </summary>
   static SshAuthenticationMethod SshAuthenticationMethodDecode(string a) => a switch
   {
      TOML_SSH_AUTHENTICATION_KEY_FILE => SshAuthenticationMethod.KeyFile,
      TOML_SSH_AUTHENTICATION_PASSWORD => SshAuthenticationMethod.Password
   };
   /// <summary>
   /// Inverse of SshAuthenticationMethodDecode, so a value written by WriteXml reads back
   /// unchanged. An enum value outside the two arms throws.
   /// </summary>
   static string SshAuthenticationMethodEncode(SshAuthenticationMethod a) => a switch
   {
      SshAuthenticationMethod.KeyFile => TOML_SSH_AUTHENTICATION_KEY_FILE,
      SshAuthenticationMethod.Password => TOML_SSH_AUTHENTICATION_PASSWORD
   };

   /// <summary>
   /// Open connection on this port for ssh tunnelling. If no port provide a free random port is requested.
   /// </summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public int SshLocalForwardingPort
   {
      // The getter can change state. Reading it when the backing field holds 0 stores a free TCP
      // port, so the first read after setting 0 picks the port and later reads return that same
      // port.
      get
      {
         // Only 0 triggers the lookup. The initializer 4125 and any other set value are returned
         // as they are, with no check that the port is free.
         if (field == 0)
            field = Util.Helper.FreeTcpPort();
         return field;
      }
      // Unlike most members this has a plain setter, so it can be changed after construction and
      // not only inside a 'with' expression.
      set;
   } = 4125;
   
   /// <summary>
   /// File or external resource addres to use on SSL/TLS connection to Database instances.
   /// </summary>
   [ToReport]
   public string? SslCertificate { get; init; }
   
   /// <summary>
   /// Password to decrypt the file or resource from <see cref="SslCertificate"/>.
   /// </summary>
   [ToReport(false, false)]
   public string? SslCertificatePassword { get; init; }
   
   /// <summary>
   /// Key to proceed SSL/TLS connection protocol.
   /// </summary>
   [ToReport]
   public string? SslKey { get; set; }
   
   //#########################################################################################
   //###################################### Access ###########################################
   //#########################################################################################
   /// <summary>Database for Microsoft Access</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public string? AccessSysDatabase { get; init; }
   /// <summary>User for Microsoft Access</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public string? AccessSysUsername { get; init; }
   /// <summary>password for Microsoft Access</summary>
   [ToReport(false,false)]
   [ToJson(IgnoreConditional = true)]
   public string? AccessSysPassword { get; init; }
   
   //#########################################################################################
   //###################################### Advantage ########################################
   //#########################################################################################
   /// <summary>Local or over IP connection on Advantage server.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public AdvantageConnectionType AdvantageConnectionType { get; init; }
   /// <summary>Exclusive file lock for Advantage Database Server.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public bool AdvantageExclusiveFileLock { get; init; }
   /// <summary>Local or remote ADS connection.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public bool AdvantageIsLocal { get; init; }
   
   //#########################################################################################
   //###################################### CSV ##############################################
   //#########################################################################################
   /// <summary>CSV column separator.</summary>
   [ToReport]
   public char CsvSeparator { get; init; } = ',';
   /// <summary>CSV row delimiter</summary>
   [ToReport]
   public string CsvRowDelimiter { get; init; } = string.Empty;
   /// <summary>
   /// A separator text keeps only its first character, so for example ";;" decodes to ';'. An empty
   /// text throws IndexOutOfRangeException on a[0].
   /// </summary>
   static char CsvSeparatorDecode(string a) => a == "\t" ? '\t' : a[0];
   /// <summary>
   /// Turns the separator char back into a one-character string for XML. Tab is handled explicitly
   /// and still comes out as "\t".
   /// </summary>
   static string CsvSeparatorEncode(char a) => a == '\t' ? "\t" : a.ToString();
   /// <summary>
   /// An empty CsvRowDelimiter stands for the CSV_ROW_DELIMITER_UTF8 setting. This decode maps that
   /// constant to empty and the encode below maps empty back to it, so both directions round-trip.
   /// </summary>
   static string CsvRowDelimiterDecode(string a) => a == CSV_ROW_DELIMITER_UTF8 ? string.Empty : a;
   static string CsvRowDelimiterEncode(string a) => a == string.Empty ? CSV_ROW_DELIMITER_UTF8 : a;
   /// <summary>
   /// Applied after all XML nodes are read, and only to CSV. An empty Charsets list is filled with
   /// the list for the given side, and a charset equal to CHARSET_OEM850 becomes CHARSET_UTF8. Any
   /// other engine comes back unchanged.
   /// </summary>
   static ConnInfo CharsetOverride(ConnInfo a, ConnectionSide b)
   {
      if (a.Type == EngineType.CSV)
      {
         // The check on Charsets comes first, so a file that stored OEM850 and no list ends with
         // both the side's list and CHARSET_UTF8 after two copies.
         ConnInfo c = a.Charsets.Length == 0 ? a with
         {
            Charsets = b == ConnectionSide.Source ? CsvCharsets_Source : CsvCharsets_Target
         } : a;
         a = c.Charset == CHARSET_OEM850 ? c with
         {
            Charset = CHARSET_UTF8
         } : c;
      }

      return a;
   }

   //#########################################################################################
   //################################### DBF #################################################
   //#########################################################################################
   /// <summary>dBase version for new tables. Used only for target.</summary>
   [ToReport(false,false)]
   [ToJson(IgnoreConditional = true)]
   public static ImmutableArray<DbfTargetVersionType> DbfTargetVersionTypes { get; } = [
      DbfTargetVersionType.VisualFoxPro, DbfTargetVersionType.dBase3];
   
   /// <summary>dBase version for new tables.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public DbfTargetVersionType DbfTargetVersion { get; init; }

   /// <summary>The file name pattern of a DBF folder's tables.</summary>
   [ToReport(false,false)]
   [ToJson(IgnoreConditional = true)]
   public string DbfSearchPattern { get; init; } = "*.dbf";
   /// <summary>
   /// Reads the stored dBase version text. Only the two TOML constants are accepted, and anything
   /// else throws SwitchExpressionException.
   /// </summary>
   static DbfTargetVersionType DbfTargetVersionDecode(string a) => a switch
   {
      TOML_DBF_VERSION_VISUAL_FOX_PRO => DbfTargetVersionType.VisualFoxPro,
      TOML_DBF_VERSION_DBASE => DbfTargetVersionType.dBase3
   };
   /// <summary>
   /// Inverse of DbfTargetVersionDecode, used by WriteXml. Each of the two enum values maps to its
   /// own constant, so a written version reads back as the same value.
   /// </summary>
   static string DbfTargetVersionEncode(DbfTargetVersionType a) => a switch
   {
      DbfTargetVersionType.VisualFoxPro => TOML_DBF_VERSION_VISUAL_FOX_PRO,
      DbfTargetVersionType.dBase3 => TOML_DBF_VERSION_DBASE
   };
   
    //#########################################################################################
   //################################### Excel ###############################################
   //#########################################################################################
   /// <summary>XLS Excel or XLSX (Excel 2007)</summary>
   [ToReport]
   public ExcelVersion ExcelVersion { get; init; }
   
   /// <summary>
   /// Turns a stored Excel version text into the enum for OverrideValue. Unknown text throws, and
   /// StrExcelVersion below is the matching encoder.
   /// </summary>
   public static ExcelVersion StrToExcelVersion(string xlsVersion) =>  xlsVersion switch
   {
      TOML_XLSVERSION_XLSX => ExcelVersion.Xlsx,
      TOML_XLSVERSION_XLS => ExcelVersion.Xls
   };
   
   //#########################################################################################
   //################################### Firebird ############################################
   //#########################################################################################
   /// <summary>Firebird SQL Database dialect compatibility 1, 2 or 3</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public int FirebirdDialect { get; init; } = 3;
   /// <summary>Custom Client lib path</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public string? ClientLibrary { get; init; }
   
   //#########################################################################################
   //################################### ODBC ################################################
   //#########################################################################################
   /// <summary>ODBC connection mode</summary>
   [ToReport]
   public OdbcConnectionMode OdbcConnMode { get; init; }

   /// <summary>ODBC connection string</summary>
   [ToReport]
   public string? OdbcConnectionString { get; init; }

   /// <summary>ODBC DSN</summary>
   [ToReport]
   public string? OdbcDsn { get; init; }
   
   /// <summary>
   /// Writes the ODBC mode text stored in project XML. Reading goes through StrToOdbcConnectionMode
   /// with the same two constants, so the pair round-trips.
   /// </summary>
   public static string StrOdbcConnectionMode(OdbcConnectionMode odbcConnMode)
   {
      // An undefined enum value has no arm and throws SwitchExpressionException.
      return odbcConnMode switch
      {
         OdbcConnectionMode.Dsn => TOML_ODBC_CONNECTION_DSN,
         OdbcConnectionMode.ConnectionString => TOML_ODBC_MODE_CONNECTION_STRING
      };
   }
   
   /// <summary>
   /// Decoder used by OverrideValue for the ODBC mode key. It matches exact text only, so a
   /// different case or spelling throws instead of falling back to a default.
   /// </summary>
   public static OdbcConnectionMode StrToOdbcConnectionMode(string odbcConnMode)
   {
      // DSN and connection-string modes are the only accepted texts.
      return odbcConnMode switch
      {
         TOML_ODBC_CONNECTION_DSN => OdbcConnectionMode.Dsn,
         TOML_ODBC_MODE_CONNECTION_STRING => OdbcConnectionMode.ConnectionString
      };
   }

   //#########################################################################################
   //################################### Oracle ##############################################
   //#########################################################################################
   /// <summary>Oracle SID for target</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public string? OracleSid { get; init; }

   /// <summary>Oracle Wallet location for SSL connection</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public string? OracleWalletLocation { get; init; }

   /// <summary>Oracle service connection mode</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public OracleConnectionMode OracleConnMode { get; init; } = OracleConnectionMode.SysDba;

   /// <summary>Oracle login using SID or Service Name</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public OracleServiceSidMode OracleSidMode { get; init; }

   /// <summary>Oracle connection using Oracle Client or direct using TNS</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public OracleConnectionType OracleConnectType { get; init; } = OracleConnectionType.Direct;

   //#########################################################################################
   //################################### SqlCe ###############################################
   //#########################################################################################
   /// <summary>SqlCe maximum database size : 2, 4 or int.MaxValue for 128TB</summary>
   [ToReport]
   public int MaxDatabaseSize { get; init; }

   //#########################################################################################
   //################################### Sybase ##############################################
   //#########################################################################################
   /// <summary>Needed when using TCP/IP dbmlib2.dll</summary>
   [ToReport]
   public string? SybaseServerName { get; init; }
   
   //#########################################################################################
   //################################### Files common ########################################
   //#########################################################################################
   /// <summary>Use only texts and defined data type in <see cref="FileData"/>.
   /// Good for copy and clone data with no other special format.</summary>
   public FileDataInferring FileDataInferring { get; set; }
   
   
   //#########################################################################################
   //################################### Cloud connections ###################################
   //#########################################################################################
   /// <summary>Description for BigQuery connections.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public BigQueryConnInfo BigQueryConnInfo { get; init; } = new();

   /// <summary>Description for Fabric Lakehouse connections.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public FabricLakehouseConnInfo FabricLakehouseConnInfo { get; init; } = new();
   
   /// <summary>Description for Fabric Warehouse connections.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public FabricWarehouseConnInfo FabricWarehouseConnInfo { get; init; } = new();
   /// <summary>Description for Fabric Mirrored connections.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public FabricMirroredConnInfo FabricMirroredConnInfo { get; init; } = new();

   /// <summary>Description for Parquet file format.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public ParquetConnInfo ParquetConnInfo { get; init; } = new();

   /// <summary>Description for Postgres, Greenplum and CockroachDB connections.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public PostgresConnInfo PostgresConnInfo { get; init; } = new();
   
   /// <summary>Description for Snowflake connections.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public SnowflakeConnInfo SnowflakeConnInfo { get; init; } = new();

   /// <summary>Description for SIARD archives.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public SiardConnInfo SiardInfo { get; init; } = new();

   /// <summary>Description for Google Spanner connections.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public SpannerConnInfo SpannerConnInfo { get; init; } = new();

   /// <summary>Description for SqlAzure connections.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public SqlAzureConnInfo SqlAzureConnInfo { get; init; } = new();

   /// <summary>Description for Azure SQL Hyperscale connections.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public AzureSqlHyperscaleConnInfo AzureSqlHyperscaleConnInfo { get; init; } = new();

   /// <summary>Description for Fabric Sql connections.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public FabricSqlConnInfo FabricSqlConnInfo { get; init; } = new();

   /// <summary>Description for Synapse connections.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public SynapseConnInfo SynapseConnInfo { get; init; } = new();

   /// <summary>Description for Synapse Serverless connections.</summary>
   [ToReport]
   [ToJson(IgnoreConditional = true)]
   public SynapseServerlessConnInfo SynapseServerlessConnInfo { get; init; } = new();

   /// <summary>
   /// Call the functions that update the database specific instances to maintain compatibility.
   /// </summary>
   public void FillDbConnInfos()
   {
      // Each nested info receives this whole connection. Because the nested infos are reference
      // members, whatever FromConnInfo changes shows through this record and through any 'with'
      // copy that shares them. ReadOldXml calls this last, so the nested infos see the final
      // top-level values.
      PostgresConnInfo.FromConnInfo(this);
      SqlAzureConnInfo.FromConnInfo(this);
      AzureSqlHyperscaleConnInfo.FromConnInfo(this);
   }

   /// <summary>
   /// Removes default database from connection to multidatabase servers.
   /// </summary>
   [System.Diagnostics.CodeAnalysis.SuppressMessage("ReSharper", "WithExpressionModifiesAllMembers")]
   public ConnInfo ClearDatabaseName()
   {
      // The try covers building all the nested copies. If any of them throws, the error is logged
      // and the fallback clears only the top-level Database.
      try
      {
         // A single 'with' copies every member, and each nested info that has a database gets its
         // own copy with that field cleared. The original record and its nested infos stay as they
         // were, and BigQuery clears DatasetId instead of a Database field.
         return this with
         {
            Database = null, // the original and current method in use
            BigQueryConnInfo = BigQueryConnInfo with { DatasetId = null }, // the most specific by attribute specification
            FabricLakehouseConnInfo = FabricLakehouseConnInfo with { Database = null },
            FabricWarehouseConnInfo = FabricWarehouseConnInfo with { Database = null },
            PostgresConnInfo = PostgresConnInfo with { Database = null },
            SnowflakeConnInfo = SnowflakeConnInfo with { Database = null },
            SpannerConnInfo = SpannerConnInfo with { Database = null },
            SqlAzureConnInfo = SqlAzureConnInfo with { Database = null },
            AzureSqlHyperscaleConnInfo = AzureSqlHyperscaleConnInfo with { Database = null },
            FabricSqlConnInfo = FabricSqlConnInfo with { Database = null },
            SynapseConnInfo = SynapseConnInfo with { Database = null },
            SynapseServerlessConnInfo = SynapseServerlessConnInfo with { Database = null },
         };
      }
      catch (Exception e)
      {
         // Logs through Util.Helper.DebugLog with the method name as context and does not rethrow, so
         // callers always get a copy back.
         Util.Helper.DebugLog(e, null, $"{nameof(ConnInfo)}.{nameof(ClearDatabaseName)}");
         // Fallback copy: nested databases stay as they were, so GetDatabaseName can still return
         // a name for cloud engines after this path.
         return this with
         {
            Database = null,  // the original and current method in use
         };
      }
   }
   
   // File storage
   /// <summary>Description for Storage connections.</summary>
   [ToReport]
   public StorageConnInfo StorageConnInfo { get; init; } = new();
   /// <summary>Are using any kind of storage with directories.</summary>
   public bool UsesStorage => StorageConnInfo.StorageType != StorageType.LocalStorage;

   /// <summary>Description for external Cloud Storage connections.</summary>
   [ToReport]
   public StorageExternalConnInfo StorageExternalConnInfo { get; init; } = new();
   /// <summary>Are using any kind of external Bllob storage with directories.</summary>
   [ToReport(false, false)] public bool UsesStorageExternalBlob => StorageExternalConnInfo.StorageType != StorageType.LocalStorage;
   
   /// <summary>
   /// Read only changes from source to the target tables.
   /// </summary>
   /// <remarks>Empty value or anything not correct is set to <see cref="CdcReaders"/>.OracleLogmnr</remarks>
   [ToReport]
   public string CdcReaderType { get; init; } = string.Empty;   // Field Content from Node Value

   /// <summary>
   /// Create a new <see cref="ConnInfo"/> with default values based on the defaults of the source.
   /// </summary>
   /// <param name="mainNode">Like 'source' node in configuration</param>
   /// <param name="projectOverride"></param>
   /// <param name="isTarget"></param>
   /// <param name="initializEngineType">Define initial values from <see cref="EngineType"/>.</param>
   /// <returns></returns>
   public static ConnInfo ReadOldXml(XmlNode mainNode, IProjectOverride projectOverride, bool isTarget, EngineType initializEngineType = EngineType.Unknown)
   {
      // The flag only picks the side for defaults and the charset fix. Side itself is not set on
      // the result.
      ConnectionSide side = IsTargetToConnectionSide(isTarget);
      // With Unknown the parameterless constructor is used and no engine defaults apply. Otherwise
      // the engine and side defaults are laid down first, and XML nodes then replace them one by
      // one.
      ConnInfo info = initializEngineType == EngineType.Unknown ? new() : new(initializEngineType,side);
      // Child nodes are applied in document order, so when two nodes set the same property, such
      // as the SSPI and authentication keys, the later node wins.
      foreach (XmlNode xmlNode in mainNode.ChildNodes)
      {
         // The node text is the starting value, and the project override may replace it through
         // the ref argument.
         string value = xmlNode.InnerText;
         if (projectOverride is not null)
         {
            // If the override method returns false, any change it made to value is discarded and
            // the node text is used again, so only a true return lets an override take effect.
            if (!(isTarget ? projectOverride.TargetOverridden(xmlNode.Name, ref value) : projectOverride.SourceOverridden(xmlNode.Name, ref value)))
               value = xmlNode.InnerText;
         }
         // Each node goes through OverrideValue, and unknown names leave info unchanged. The
         // PostgresConnInfo node is then also deserialized as a whole, replacing whatever nested
         // Postgres settings earlier keys produced.
         info = OverrideValue(info, xmlNode.Name, value);
         if (xmlNode.Name == nameof(PostgresConnInfo))
            info = info with { PostgresConnInfo = xmlNode.ToObject<PostgresConnInfo>() };
      }
      // The CSV charset fix runs only after all nodes are read, so it sees the final Type and
      // Charset whatever the node order.
      info = CharsetOverride(info, side);
      // FillDbConnInfos comes last so the nested SQL Azure, Hyperscale and Postgres infos start
      // from the fully read top-level values.
      info.FillDbConnInfos();
      return info;
   }

   /// <summary>Evaluate and creates a 'with' instance with a new property value.</summary>
   public static ConnInfo OverrideValue(ConnInfo info, string key, string value)
   {
      // The key is lowered before matching, so node names match in any case but only constants
      // written in lower case can ever match. Convert.ToInt32 and Convert.ToBoolean throw on
      // unparsable text, and the bool conversion accepts "True"/"False" in any case. For example,
      // the key "Port" with "5432" yields a copy whose Port is 5432, and an unknown key returns
      // info unchanged.
      info = key.ToLowerInvariant() switch
      {
         TOML_SERVER => info with
         {
            Server = value
         },
         TOML_DATABASE => info with
         {
            Database = value
         },
         TOML_USERNAME => info with
         {
            Username = value
         },
         TOML_PASSWORD => info with
         {
            Password = value
         },
         TOML_SSPI => info with
         {
            SqlServerAuthenticationType =
               Convert.ToBoolean(value)
                  ? SqlServerAuthenticationType.Windows
                  : SqlServerAuthenticationType.SqlServer
         },
         TOML_AUTHENTICATION => info with
         {
            SqlServerAuthenticationType = value.ToEnum(SqlServerAuthenticationType.Windows)
         },
         TOML_SQLLIBRARY => info with
         {
            SqlLibrary = StrToNetworkLibraryIdentifier(value)
         },
         TOML_PORT => info with
         {
            Port = Convert.ToInt32(value)
         },
         TOML_CHARSET => info with
         {
            Charset = value
         },
         TOML_FIREBIRD_DIALECT => info with
         {
            FirebirdDialect = Convert.ToInt32(value)
         },
         TOML_TYPE => info with
         {
            Type = BaseEngine.TypeFromName(value)
         },
         TOML_ORACLE_SID => info with
         {
            OracleSid = value
         },
         TOML_ORACLE_SID_MODE => info with
         {
            OracleSidMode = value.ToEnum(OracleServiceSidMode.ServiceName)
         },
         TOML_ORACLE_SERVICE_MODE => info with
         {
            OracleConnMode = value.ToEnum(OracleConnectionMode.Default)
         },
         TOML_ORACLE_WALLET => info with
         {
            OracleWalletLocation = value
         },
         TOML_MANAGED_ORACLE => info with
         {
            OracleConnectType =
               Convert.ToBoolean(value) ? OracleConnectionType.Direct : OracleConnectionType.OracleClient
         },
         TOML_ADS_DIRECT_CONNECTION => info with
         {
            AdvantageConnectionType =
               Convert.ToBoolean(value) ? Meta.AdvantageConnectionType.Direct : Meta.AdvantageConnectionType.OverIp
         },
         TOML_ODBC_CONNECTION_MODE => info with
         {
            OdbcConnMode = StrToOdbcConnectionMode(value)
         },
         TOML_ODBC_DSN => info with
         {
            OdbcDsn = value
         },
         TOML_ODBC_CONNECTION_STRING => info with
         {
            OdbcConnectionString = value
         },
         TOML_CSV_SEPARATOR => info with
         {
            CsvSeparator = CsvSeparatorDecode(value)
         },
         TOML_CSV_ROW_DELIMITER => info with
         {
            CsvRowDelimiter = CsvRowDelimiterDecode(value)
         },
         TOML_SSH_USE => info with
         {
            UseSsh = Convert.ToBoolean(value)
         },
         TOML_SSH_AUTHENTICATION => info with
         {
            SshAuthentication = SshAuthenticationMethodDecode(value)
         },
         TOML_SSH_SERVER => info with
         {
            SshServer = value
         },
         TOML_SSH_PORT => info with
         {
            SshPort = Convert.ToInt32(value)
         },
         TOML_SSH_USERNAME => info with
         {
            SshUsername = value
         },
         TOML_SSH_PASSWORD => info with
         {
            SshPassword = value
         },
         TOML_SSH_KEYFILE => info with
         {
            SshKeyFile = value
         },
         TOML_SSH_KEYFILE_PASSWORD => info with
         {
            SshKeyFilePassword = value
         },
         TOML_SSL_CERTIFICATE_KEY => info with
         {
            SslCertificate = value
         },
         TOML_SSL_CERTIFICATE_KEY_FILE => info with
         {
            SslCertificate = value
         },
         TOML_SSL_CERTIFICATE_KEY_PASSWORD => info with
         {
            SslCertificatePassword = value
         },
         TOML_SSL_CERTIFICATE_KEY_FILE_PASSWORD => info with
         {
            SslCertificatePassword = value
         },
         TOML_DLL => info with
         {
            ClientLibrary = value
         },
         TOML_SYBASE_SERVER_NAME => info with
         {
            SybaseServerName = value
         },
         TOML_FIRST_ROW_COLUMNS => info with
         {
            FirstRowColumns = Convert.ToBoolean(value)
         },
         TOML_XLSVERSION => info with
         {
            ExcelVersion = StrToExcelVersion(value)
         },
         TOML_ENCRYPTED => info with
         {
            Encrypted = Convert.ToBoolean(value)
         },
         TOML_TRUST_SS_CERT => info with
         {
            TrustServerCertificate = Convert.ToBoolean(value)
         },
         TOML_ACCESS_SYS_DATABASE => info with
         {
            AccessSysDatabase = value
         },
         TOML_ACCESS_SYS_USERNAME => info with
         {
            AccessSysUsername = value
         },
         TOML_ACCESS_SYS_PASSWORD => info with
         {
            AccessSysPassword = value
         },
         TOML_INCLUDE_VIEWS => info with
         {
            IncludeViews = Convert.ToBoolean(value)
         },
         TOML_INCLUDE_SYS_TABLE_OWNERS => info with
         {
            IncludeSystemTableOwners = value
         },
         TOML_MAX_DATABASE_SIZE => info with
         {
            MaxDatabaseSize = Convert.ToInt32(value)
         },
         TOML_ROLE => info with
         {
            Role = value
         },
         TOML_DBF_VERSION => info with
         {
            DbfTargetVersion = DbfTargetVersionDecode(value)
         },
         TOML_ADS_EXCLUSIVE_FILE_LOCK => info with
         {
            AdvantageExclusiveFileLock = Convert.ToBoolean(value)
         },
         TOML_ADS_LOCAL => info with
         {
            AdvantageIsLocal = Convert.ToBoolean(value)
         },
         TOML_SIARD_DESCRIPTION => info with
         {
            SiardInfo = info.SiardInfo with
            {
               Description  = value
            }
         },
         TOML_SIARD_ARCHIVER => info with
         {
            SiardInfo = info.SiardInfo with
            {
               Archiver  = value
            }
         },
         TOML_SIARD_ARCHIVER_CONTACT => info with
         {
            SiardInfo = info.SiardInfo with
            {
               ArchiverContact  = value
            }
         },
         TOML_SIARD_DATA_OWNER => info with
         {
            SiardInfo = info.SiardInfo with
            {
               DataOwner  = value
            }
         },
         TOML_SIARD_DATA_ORIGIN_TIMESPAN => info with
         {
            SiardInfo = info.SiardInfo with
            {
               DataOriginTimespan  = value
            }
         },
         TOML_SIARD_LOB_FOLDER => info with
         {
            SiardInfo = info.SiardInfo with
            {
               LobFolder  = value
            }
         },
         TOML_SIARD_COMPRESSION => info with
         {
            SiardInfo = info.SiardInfo with
            {
               SiardCompressionLevel = SiardConnInfo.ParseSiardCompressionLevel(value)
            }
         },
         TOML_FILE_READERS => info with
         {
            FileDataInferring =  value.ToEnum(FileDataInferring.Optimized)
         },
         _ => info
      };

      // This second switch does not copy. It sets members on StorageConnInfo in place, and 'with'
      // copies share that same object, so the change also shows through every earlier copy of this
      // connection.
      switch (key.ToLowerInvariant())
      {
         case TOML_STORAGE_WITH_TYPE:
            // StorageTypeFromOption accepts only the local, blob and data-lake texts and throws on
            // anything else.
            info.StorageConnInfo.StorageType = StorageTypeFromOption(value);
            break;
         case TOML_STORAGE_WITH_FORMAT:
            // The format and compression values go through ToEnum, with None given as the
            // fallback.
            info.StorageConnInfo.StorageFormat = value.ToEnum(StorageFormatType.None);
            break;
         case TOML_STORAGE_WITH_COMPRESSION:
            info.StorageConnInfo.StorageCompression = value.ToEnum(StorageCompressionType.None);
            break;
         case TOML_STORAGE_WITH_PATH:
            info.StorageConnInfo.StagingFolder = value;
            break;
         case TOML_STORAGE_WITH_PATH_STRUCTURE:
            // Convert.ToBoolean throws on text other than true or false, so a malformed
            // path-structure flag stops the whole read.
            info.StorageConnInfo.ImportPathStructure = Convert.ToBoolean(value);
            break;
         case TOML_STORAGE_WITH_SUB_FOLDER:
            info.StorageConnInfo.IncludeSubdirectories = Convert.ToBoolean(value);
            break;
         case TOML_STORAGE_WITH_SCHEMA_IN_FILE_NAME:
            info.StorageConnInfo.SchemaInFileName = Convert.ToBoolean(value);
            break;
      }
      
      // Override Xml named nodes
      info.PostgresConnInfo.Override(key, value);
      // Like the Postgres call above, every key is also handed to the nested SQL Azure and
      // Hyperscale infos, which act in place on the instances this copy shares.
      info.SqlAzureConnInfo.Override(key, value);
      info.AzureSqlHyperscaleConnInfo.Override(key, value);

      return info;
   }

   /// <summary>
   /// Writes data in the Xml file. Used on projects saving. Credentials with passwords are always saved.
   /// </summary>
   /// <param name="writer">Instance of XmlWriter</param>
   public void WriteXml(XmlWriter writer)
   {
      // Writes one element per setting in a fixed order; ReadOldXml does not rely on this order
      // except where two elements set the same property. A null string still produces an empty
      // element, which reads back as an empty string and not null.
      writer.WriteElementString(TOML_SERVER, Server);
      writer.WriteElementString(TOML_DATABASE, Database);
      writer.WriteElementString(TOML_USERNAME, Username);
      writer.WriteElementString(TOML_PASSWORD, Password);
      // SSPI is written as a bool that is true only for Windows authentication. The full
      // authentication value follows as an enum member, so both forms are stored.
      writer.WriteElementString(XML_SSPI, (SqlServerAuthenticationType == SqlServerAuthenticationType.Windows).ToString());
      writer.WriteElementString(XML_AUTHENTICATION, SqlServerAuthenticationType.ToEnumMember());
      writer.WriteElementString(TOML_SQLLIBRARY, StrNetworkLibraryCaption(SqlLibrary));
      writer.WriteElementString(TOML_PORT, Port.ToString());
      writer.WriteElementString(TOML_CHARSET, Charset);
      writer.WriteElementString(XML_FIREBIRD_DIALECT, FirebirdDialect.ToString());
      writer.WriteElementString(TOML_TYPE, BaseEngine.NameFromType(Type));
      writer.WriteElementString(TOML_ORACLE_SID_MODE,OracleSidMode.ToEnumMember());
      writer.WriteElementString(TOML_ORACLE_SID, OracleSid);
      writer.WriteElementString(XML_ORACLE_SERVICE_MODE, OracleConnMode.ToEnumMember());
      // True means Direct, matching the read side, where a true managed-Oracle flag selects Direct
      // and false selects OracleClient.
      writer.WriteElementString(XML_MANAGED_ORACLE, (OracleConnectType == OracleConnectionType.Direct).ToString());
      // True means Direct. On reading, a false value becomes OverIp, so any third connection type
      // would not survive a round trip.
      writer.WriteElementString(XML_ADS_DIRECT_CONNECTION, (AdvantageConnectionType == Meta.AdvantageConnectionType.Direct).ToString());
      writer.WriteElementString(XML_ODBC_CONNECTION_MODE, StrOdbcConnectionMode(OdbcConnMode));
      writer.WriteElementString(TOML_ODBC_DSN, OdbcDsn);
      writer.WriteElementString(XML_ODBC_CONNECTION_STRING, OdbcConnectionString);
      // The separator and row delimiter go through their encoders, so a tab separator and an empty
      // delimiter are stored in the forms the decoders expect.
      writer.WriteElementString(TOML_CSV_SEPARATOR, CsvSeparatorEncode(CsvSeparator));
      writer.WriteElementString(TOML_CSV_ROW_DELIMITER, CsvRowDelimiterEncode(CsvRowDelimiter));
      writer.WriteElementString(TOML_SSH_USE, UseSsh.ToString());
      // Only the KeyFile and Password methods have encodings here, and any other value throws
      // while the project is being saved.
      writer.WriteElementString(TOML_SSH_AUTHENTICATION, SshAuthenticationMethodEncode(SshAuthentication));
      writer.WriteElementString(TOML_SSH_SERVER, SshServer);
      writer.WriteElementString(TOML_SSH_PORT, SshPort.ToString());
      writer.WriteElementString(TOML_SSH_USERNAME, SshUsername);
      writer.WriteElementString(TOML_SSH_PASSWORD, SshPassword);
      writer.WriteElementString(TOML_SSH_KEYFILE, SshKeyFile);
      writer.WriteElementString(TOML_SSH_KEYFILE_PASSWORD, SshKeyFilePassword);
      writer.WriteElementString(TOML_SSL_CERTIFICATE_KEY, SslCertificate);
      writer.WriteElementString(TOML_SSL_CERTIFICATE_KEY_PASSWORD, SslCertificatePassword);
      writer.WriteElementString(TOML_DLL, ClientLibrary);
      writer.WriteElementString(XML_SYBASE_SERVER_NAME, SybaseServerName);
      writer.WriteElementString(TOML_FIRST_ROW_COLUMNS, FirstRowColumns.ToString());
      // StrExcelVersion throws for an undefined version, which would abort the save partway
      // through the element list.
      writer.WriteElementString(TOML_XLSVERSION, StrExcelVersion(ExcelVersion));
      writer.WriteElementString(TOML_ENCRYPTED, Encrypted.ToString());
      writer.WriteElementString(TOML_TRUST_SS_CERT, TrustServerCertificate.ToString());
      writer.WriteElementString(TOML_ACCESS_SYS_DATABASE, AccessSysDatabase);
      writer.WriteElementString(TOML_ACCESS_SYS_USERNAME, AccessSysUsername);
      writer.WriteElementString(TOML_ACCESS_SYS_PASSWORD, AccessSysPassword);
      writer.WriteElementString(TOML_INCLUDE_VIEWS, IncludeViews.ToString());
      writer.WriteElementString(TOML_INCLUDE_SYS_TABLE_OWNERS, IncludeSystemTableOwners);
      writer.WriteElementString(TOML_MAX_DATABASE_SIZE, MaxDatabaseSize.ToString());
      writer.WriteElementString(TOML_ROLE, Role);
      // The DBF version is written for every engine, and the default enum value must be one of the
      // two mapped values or this line throws.
      writer.WriteElementString(TOML_DBF_VERSION, DbfTargetVersionEncode(DbfTargetVersion));
      writer.WriteElementString(TOML_ADS_EXCLUSIVE_FILE_LOCK, AdvantageExclusiveFileLock.ToString());
      writer.WriteElementString(TOML_ADS_LOCAL, AdvantageIsLocal.ToString());
      writer.WriteElementString(TOML_SIARD_DESCRIPTION, SiardInfo.Description);
      writer.WriteElementString(TOML_SIARD_ARCHIVER, SiardInfo.Archiver);
      writer.WriteElementString(TOML_SIARD_ARCHIVER_CONTACT, SiardInfo.ArchiverContact);
      writer.WriteElementString(TOML_SIARD_DATA_OWNER, SiardInfo.DataOwner);
      writer.WriteElementString(TOML_SIARD_DATA_ORIGIN_TIMESPAN, SiardInfo.DataOriginTimespan);
      writer.WriteElementString(TOML_SIARD_LOB_FOLDER, SiardInfo.LobFolder);
      // The compression level is written through Description, and reading goes back through
      // SiardConnInfo.ParseSiardCompressionLevel.
      writer.WriteElementString(TOML_SIARD_COMPRESSION, SiardInfo.SiardCompressionLevel.Description());
      writer.WriteElementString(TOML_FILE_READERS, FileDataInferring.ToEnumMember());
      // The nested storage and Postgres infos append their own elements after the flat ones.
      StorageConnInfo.WriteElement(writer);
      PostgresConnInfo.WriteElement(writer);
   }

   /// <summary>
   /// Inverse of StorageTypeFromOption over the same three constants. Other enum values throw
   /// SwitchExpressionException.
   /// </summary>
   static string StorageTypeEncode(StorageType a) => a switch
   {
      StorageType.LocalStorage => TOML_STORAGE_TYPE_LOCAL,
      StorageType.AzureBlobStorage => TOML_STORAGE_TYPE_BLOB,
      StorageType.AzureDataLakeStorage => TOML_STORAGE_TYPE_DATALAKE
   };
   /// <summary>Convert a text name to the enum type representation.</summary>
   public static StorageType StorageTypeFromOption(string item)
   {
      // Exact-match decoding: the text must equal one of the three constants, and anything else
      // throws.
      return item switch
      {
         TOML_STORAGE_TYPE_LOCAL => StorageType.LocalStorage,
         TOML_STORAGE_TYPE_BLOB => StorageType.AzureBlobStorage,
         TOML_STORAGE_TYPE_DATALAKE => StorageType.AzureDataLakeStorage
      };
   }

   /// <summary>
   /// Test if another connection is equal for all properties.
   /// Version different from standard operator <see cref="Equals(Meta.ConnInfo)"/> should be used if contract is different.
   /// </summary>
   public bool EqualsOther(ConnInfo? other)
   {
      // Returns at the first difference, with the cheap identity fields checked first. Strings go
      // through Util.Helper.NullableEqual, and values such as Port and Encrypted use plain equality.
      if (other == null)
         return false;
      if (Type != other.Type)
         return false;
      if (!Util.Helper.NullableEqual(Username, other.Username))
         return false;
      if (!Util.Helper.NullableEqual(Password, other.Password))
         return false;
      if (!Util.Helper.NullableEqual(Server, other.Server))
         return false;
      // Authentication type and network library count here, so two SQL Server connections to the
      // same database with different logon settings are not equal.
      if (SqlServerAuthenticationType != other.SqlServerAuthenticationType)
         return false;
      if (!Util.Helper.NullableEqual(Database, other.Database))
         return false;
      if (SqlLibrary != other.SqlLibrary)
         return false;
      if (Port != other.Port)
         return false;
      if (!Util.Helper.NullableEqual(Charset, other.Charset))
         return false;
      if (FirebirdDialect != other.FirebirdDialect)
         return false;
      if (!Util.Helper.NullableEqual(ClientLibrary, other.ClientLibrary))
         return false;
      if (!Util.Helper.NullableEqual(OracleSid, other.OracleSid))
         return false;
      if (OracleConnMode != other.OracleConnMode)
         return false;
      if (OracleConnectType != other.OracleConnectType)
         return false;
      if (!Util.Helper.NullableEqual(OdbcDsn, other.OdbcDsn))
         return false;
      // The SSH tunnel settings are all compared, the key-file password included, but the local
      // forwarding port and SSH port are not.
      if (UseSsh != other.UseSsh)
         return false;
      if (!Util.Helper.NullableEqual(SshUsername, other.SshUsername))
         return false;
      if (!Util.Helper.NullableEqual(SshPassword, other.SshPassword))
         return false;
      if (!Util.Helper.NullableEqual(SshKeyFile, other.SshKeyFile))
         return false;
      if (!Util.Helper.NullableEqual(SshKeyFilePassword, other.SshKeyFilePassword))
         return false;
      if (!Util.Helper.NullableEqual(SshServer, other.SshServer))
         return false;
      if (!Util.Helper.NullableEqual(SybaseServerName, other.SybaseServerName))
         return false;
      if (FirstRowColumns != other.FirstRowColumns)
         return false;
      if (Encrypted != other.Encrypted)
         return false;
      if (TrustServerCertificate != other.TrustServerCertificate)
         return false;
      if (IncludeViews != other.IncludeViews)
         return false;
      if (MaxDatabaseSize != other.MaxDatabaseSize)
         return false;
      // Role is a string, and its == operator compares text, so null and null match and null and
      // an empty string do not.
      if (Role != other.Role)
         return false;
      if (!Util.Helper.NullableEqual(SslCertificate, other.SslCertificate))
         return false;
      if (!Util.Helper.NullableEqual(SslCertificatePassword, other.SslCertificatePassword))
         return false;
      if (!Util.Helper.NullableEqual(SslKey, other.SslKey))
         return false;
      // Nested cloud infos are compared through their own database hashes, so two nested infos
      // count as equal whenever those hashes match. BigQuery, Fabric Mirrored, Postgres, SIARD and
      // storage settings take no part in this comparison.
      if (FabricLakehouseConnInfo.GetDatabaseHash() != other.FabricLakehouseConnInfo.GetDatabaseHash())
         return false;
      if (FabricWarehouseConnInfo.GetDatabaseHash() != other.FabricWarehouseConnInfo.GetDatabaseHash())
         return false;
      if (ParquetConnInfo.GetDatabaseHash() != other.ParquetConnInfo.GetDatabaseHash())
         return false;
      if (SnowflakeConnInfo.GetDatabaseHash() != other.SnowflakeConnInfo.GetDatabaseHash())
         return false;
      if (SpannerConnInfo.GetDatabaseHash() != other.SpannerConnInfo.GetDatabaseHash())
         return false;
      if (SqlAzureConnInfo.GetDatabaseHash() != other.SqlAzureConnInfo.GetDatabaseHash())
         return false;
      if (AzureSqlHyperscaleConnInfo.GetDatabaseHash() != other.AzureSqlHyperscaleConnInfo.GetDatabaseHash())
         return false;
      if (FabricSqlConnInfo.GetDatabaseHash() != other.FabricSqlConnInfo.GetDatabaseHash())
         return false;
      if (SynapseConnInfo.GetDatabaseHash() != other.SynapseConnInfo.GetDatabaseHash())
         return false;
      if (SynapseServerlessConnInfo.GetDatabaseHash() != other.SynapseServerlessConnInfo.GetDatabaseHash())
         return false;
      // Reached only when every listed property and nested hash matched.
      return true;
   }

   /// <summary>
   /// Creates a hash code from the essential properties for identifing a database.
   /// For different engine types, different properties are relevant. Password is not cosidering for this hash.
   /// </summary>
   public int GetDatabaseHash() =>
      HashCode.Combine(Type, Server, Database, Port, OracleSid, OdbcDsn, SybaseServerName, 
         HashCode.Combine(
            FabricWarehouseConnInfo.GetDatabaseHash(),
            SnowflakeConnInfo.GetDatabaseHash(),
            FabricSqlConnInfo.GetDatabaseHash(),
            SqlAzureConnInfo.GetDatabaseHash(),
            AzureSqlHyperscaleConnInfo.GetDatabaseHash(),
            SynapseConnInfo.GetDatabaseHash()));
   
   /// <summary>Check both database keys.</summary>
   public bool EqualDatabase(ConnInfo other) => GetDatabaseHash() == other.GetDatabaseHash();

   /// <summary>Database for target connection.</summary>
   public string? GetDatabaseName()
   {
      // Cloud and Postgres engines keep their database in a nested info, and all others use the
      // top-level Database. Only EngineType.Postgres reads the nested Postgres info, so Greenplum
      // and CockroachDB fall through to Database.
      return Type switch
      {
         EngineType.BigQuery => BigQueryConnInfo.DatasetId,
         EngineType.FabricLakehouse => FabricLakehouseConnInfo.Database,
         EngineType.FabricMirrored => FabricMirroredConnInfo.Database,
         EngineType.FabricWarehouse => FabricWarehouseConnInfo.Database,
         EngineType.Postgres => PostgresConnInfo.Database,
         EngineType.Snowflake => SnowflakeConnInfo.Database,
         EngineType.Spanner => SpannerConnInfo.Database,
         EngineType.SqlAzure => SqlAzureConnInfo.Database,
         EngineType.AzureSqlHyperscale => AzureSqlHyperscaleConnInfo.Database,
         EngineType.FabricSql => FabricSqlConnInfo.Database,
         EngineType.Synapse => SynapseConnInfo.Database,
         EngineType.SynapseServerless => SynapseServerlessConnInfo.Database,
         _ => Database
      };
   }

   /// <summary>
   /// Json serilization fix for serialize json.
   /// </summary>
   /// <param name="propertyName"></param>
   /// <returns></returns>
   
   public bool ShouldSerializeProperty(string propertyName)
   {
      // Each property is written to JSON only for the engines that use it. For example, with Type
      // CSV, CsvSeparator is kept while OracleSid and SiardInfo are dropped. Any name not listed
      // here is always serialized.
      return propertyName switch
      {
         nameof(BigQueryConnInfo) => Type == EngineType.BigQuery,
         nameof(FabricLakehouseConnInfo) => Type == EngineType.FabricLakehouse,
         nameof(FabricWarehouseConnInfo) => Type == EngineType.FabricWarehouse,
         nameof(FabricMirroredConnInfo) => Type == EngineType.FabricMirrored,
         nameof(FabricSqlConnInfo) => Type == EngineType.FabricSql,
         nameof(ParquetConnInfo) => Type == EngineType.Parquet,
         "PostgresConnInfo" => Type.IsPostgresEngine(),
         nameof(SnowflakeConnInfo) => Type == EngineType.Snowflake,
         nameof(SiardInfo) => Type == EngineType.Siard,
         "SpannerConnInfo" => Type == EngineType.Spanner,
         "SqlAzureConnInfo" => Type == EngineType.SqlAzure,
         "AzureSqlHyperscaleConnInfo" => Type == EngineType.AzureSqlHyperscale,
         nameof(SynapseConnInfo) => Type == EngineType.Synapse,
         nameof(SynapseServerlessConnInfo) => Type == EngineType.SynapseServerless,
         nameof(DbfTargetVersion) => Type == EngineType.DBF,
         nameof(ExcelVersion) => Type == EngineType.Excel,
         nameof(SybaseServerName) => Type is EngineType.SybaseAsa or EngineType.SybaseAse or EngineType.SybaseIq,
         nameof(MaxDatabaseSize) => Type == EngineType.SQLCE,
         nameof(StorageConnInfo) => UsesStorage,
         nameof(StorageExternalConnInfo) => UsesStorageExternalBlob,
         nameof(AccessSysDatabase) or nameof(AccessSysUsername) or nameof(AccessSysPassword) => Type == EngineType.Access,
         nameof(AdvantageConnectionType) or nameof(AdvantageExclusiveFileLock) or nameof(AdvantageIsLocal) => Type == EngineType.Advantage,
         nameof(CsvSeparator) or nameof(CsvRowDelimiter) => Type == EngineType.CSV,
         nameof(FirebirdDialect) or nameof(ClientLibrary) => Type is EngineType.Firebird or EngineType.Interbase,
         nameof(OdbcConnMode) or nameof(OdbcConnectionString) or nameof(OdbcDsn) => Type.IsOdbcEngine(),
         "OracleConnMode" or nameof(OracleSid) or nameof(OracleSidMode) or nameof(OracleConnectType) or nameof(OracleWalletLocation) => Type.IsOracleEngine(),
         nameof(SqlAuthentication) => Type.IsSqlServerEngine(),
         nameof(CdcReaderType) => Side == ConnectionSide.Source,
         _ => true
      };
   }

   /// <summary>
   /// Sends a telemetry event describing the result of a connection attempt.
   /// </summary>
   [System.Diagnostics.CodeAnalysis.SuppressMessage("ReSharper", "WithExpressionModifiesAllMembers")]
   public void Report(bool isSource, string process, string driver, string? errorMessage = null)
   {
      // Event ConnInfo with all properties
      Dictionary<string, string> eventProperties = new()
      {
         { TOML_KEY, process }, // The name of the process
         { nameof(isSource), isSource.ToJsonValue() }, // Is source or target connection
         { TOML_TYPE, BaseEngine.CodeFromType(this.Type) }, // The type of the engine used
      };
      // The driver entry is added only when the text has content.
      if (driver.HasContent())
         eventProperties.Add("Driver",driver);
      // An error message that has content marks the attempt as failed whatever the side. Without
      // one, the side picks the source or target success event.
      TelemetryEventType eventType;
      if (errorMessage.HasContent())
      {
         eventType = TelemetryEventType.ConnError;
         // The exception text goes into the event only when the app is not the command-line app.
         if (Util.Helper.AppName != AppName.Cli)
            eventProperties.Add("Exception",errorMessage);
      } 
      else
         eventType = isSource ? TelemetryEventType.ConnSource : TelemetryEventType.ConnTarget;
      // Copy values from work project definition
      eventProperties.AddRange(((IToReport)this).ToReportDictionary());
      // Record and send the event to telemetry service or app reporting data
      TelemetrySvc.Send(eventType, eventProperties);
   }
   
   /// <summary>
   /// Check if a property should be reported.
   /// </summary>
   /// <remarks>
   /// Like string.Empty are empty values, then then return false (not report), for other cases, just false on the Attribute.
   /// </remarks>
   /// <param name="propertyName">Name of property in code.</param>
   /// <returns>If should send to report and telemetry events.</returns>
   public bool ShouldReportProperty(string propertyName)
   {
      // Only send what is no credential
      return propertyName switch
      {
         nameof(Charset) => Charset.HasContent(),
         nameof(UseSsh) or nameof(SshServer) or nameof(SshPort) or nameof(SshUsername) or nameof(SshPassword)
            or nameof(SshKeyFile) or nameof(SshKeyFilePassword) or nameof(SshAuthentication) or nameof(SshLocalForwardingPort) => UseSsh,
         nameof(SslKey) => SslKey.HasContent(),
         nameof(SslCertificate) => SslCertificate.HasContent(),
         nameof(SslCertificatePassword) => SslCertificatePassword.HasContent(),
         // By default (this code means not found) checks with attribute specification
         _ => ShouldSerializeProperty(propertyName)
      };
   }

   //#########################################################################################
   //################################### Common ##############################################
   //#########################################################################################
   /// <summary>Database engine of the connection.</summary>
   [ToReport(false, false)]
   public EngineType Type { get; init; }

   /// <summary>Source or target side of the connection.</summary>
   [ToReport(false, false)]
   [JsonIgnore]
   public ConnectionSide Side { get; init; }

   /// <summary>Server name or address.</summary>
   public string? Server { get; init; }

   /// <summary>Server port.</summary>
   public int Port { get; init; }

   /// <summary>Database name or file.</summary>
   public string? Database { get; init; }

   /// <summary>User to logon on the database.</summary>
   public string? Username { get; init; }

   /// <summary>Password to logon on the database.</summary>
   [ToReport(false, false)]
   public string? Password { get; init; }

   /// <summary>Use an encrypted connection.</summary>
   public bool Encrypted { get; init; }

   /// <summary>Trust the server certificate.</summary>
   public bool TrustServerCertificate { get; init; }

   /// <summary>Sets <see cref="SqlServerAuthenticationType"/>; a missing value means Windows authentication.</summary>
   public SqlServerAuthenticationType? SqlAuthentication
   {
      // Write-only mapping: setting SqlAuthentication, for example from JSON, sets
      // SqlServerAuthenticationType, and a null value becomes Windows. ShouldSerializeProperty
      // limits it to SQL Server engines.
      init => SqlServerAuthenticationType = value ?? SqlServerAuthenticationType.Windows;
   }

   /// <summary>SQL Server authentication method.</summary>
   public SqlServerAuthenticationType SqlServerAuthenticationType { get; init; } = SqlServerAuthenticationType.SqlServer;

   /// <summary>SQL Server network library.</summary>
   public SqlServerNetworkLibraryType SqlLibrary { get; init; }

   /// <summary>Role used on logon.</summary>
   public string? Role { get; init; }

   /// <summary>The first row holds the column names.</summary>
   public bool FirstRowColumns { get; init; }

   /// <summary>Include views.</summary>
   public bool IncludeViews { get; init; }

   /// <summary>System table owners to include.</summary>
   [ToReport]
   public string? IncludeSystemTableOwners { get; init; }

   /// <summary>Delimit identifiers.</summary>
   public bool IdentifierDelimitation { get; init; } = true;

   /// <summary>Short name of the connected database.</summary>
   [ToReport(false, false)]
   public string? Caption
   {
      // Gives a short label for lists. File engines show the file name, Access without its
      // extension, ODBC shows the DSN and Oracle the SID. Path.GetFileName returns null for a null
      // Database, so the label can be null.
      get
      {
         return Type switch
         {
            EngineType.Access => Path.GetFileNameWithoutExtension(Database),
            EngineType.Advantage => Path.GetFileName(Database),
            EngineType.CSV => Path.GetFileName(Database),
            EngineType.DBF => Path.GetFileName(Database),
            EngineType.ODBC => OdbcDsn,
            EngineType.Oracle => OracleSid,
            EngineType.Paradox => Path.GetFileName(Database),
            _ => Database
         };
      }
   }

   /// <summary>
   /// Text shown by the DebuggerDisplay attribute on the record, as the engine type and then the
   /// top-level Database, which may be empty for cloud engines that keep theirs in a nested info.
   /// </summary>
   private string DebuggerDisplay => $"{Type}: {Database}";

   /// <summary>Converts a target flag to a <see cref="ConnectionSide"/>.</summary>
   public static ConnectionSide IsTargetToConnectionSide(bool isTarget) => isTarget ? ConnectionSide.Target : ConnectionSide.Source;

   /// <summary>
   /// Encoder used by WriteXml, the inverse of StrToExcelVersion. An undefined ExcelVersion throws.
   /// </summary>
   public static string StrExcelVersion(ExcelVersion xlsVersion) => xlsVersion switch
   {
      ExcelVersion.Xlsx => TOML_XLSVERSION_XLSX,
      ExcelVersion.Xls => TOML_XLSVERSION_XLS
   };

   /// <summary>
   /// Decoding never throws here: any unknown text, including an empty element from XML, falls back
   /// to Default.
   /// </summary>
   public static SqlServerNetworkLibraryType StrToNetworkLibraryIdentifier(string text) => text switch
   {
      NETWORK_LIBRARY_DEFAULT => SqlServerNetworkLibraryType.Default,
      NETWORK_LIBRARY_NAMED_PIPES => SqlServerNetworkLibraryType.NamedPipes,
      NETWORK_LIBRARY_TCPIP => SqlServerNetworkLibraryType.TCPIP,
      NETWORK_LIBRARY_SHARED_MEMORY => SqlServerNetworkLibraryType.SharedMemory,
      _ => SqlServerNetworkLibraryType.Default
   };

   /// <summary>
   /// Unlike the decoder above, this has no default arm, so an undefined enum value throws
   /// SwitchExpressionException.
   /// </summary>
   public static string StrNetworkLibraryCaption(SqlServerNetworkLibraryType sqlServerNetworkLibraryType) => sqlServerNetworkLibraryType switch
   {
      SqlServerNetworkLibraryType.Default => NETWORK_LIBRARY_DEFAULT,
      SqlServerNetworkLibraryType.NamedPipes => NETWORK_LIBRARY_NAMED_PIPES,
      SqlServerNetworkLibraryType.TCPIP => NETWORK_LIBRARY_TCPIP,
      SqlServerNetworkLibraryType.SharedMemory => NETWORK_LIBRARY_SHARED_MEMORY
   };

   /// <summary>Splits <see cref="Database"/> into the listed database names.</summary>
   public string[] GetMultipleDatabases()
   {
      // Database must not be null, since the null-forgiving operator only silences the warning.
      // Entries are trimmed and blanks dropped, so three entries with a blank middle one give two
      // names.
      return Database!.Split(DATABASE_SEPARATOR, StringSplitOptions.None)
         .Select(name => name.Trim())
         .Where(name => name.HasContent())
         .ToArray();
   }

   /// <summary>Creates one connection for each database listed in <see cref="Database"/>.</summary>
   public ConnInfo[] ExpandMultipleDatabases()
   {
      // Null or blank Database, and the CSV, ODBC, Parquet and Vertica ODBC engines, are never
      // split and come back as this single connection.
      if (Database.IsNullOrWhiteSpace() || Type is EngineType.CSV or EngineType.ODBC or EngineType.Parquet or EngineType.VerticaOdbc)
         return [this];
      // Each copy differs only in Database and shares every nested info object with this one. If
      // all entries are blank, the array is empty.
      return GetMultipleDatabases().Select(database => this with { Database = database }).ToArray();
   }
}
