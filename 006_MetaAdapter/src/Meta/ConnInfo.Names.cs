/*
 * The names ConnInfo writes and reads its settings under (XML elements, TOML keys,
 * their coded values), the charsets it defaults to and the charset lists a side offers (code page
 * numbers, as the DBF, Paradox and CSV readers take them). A
 * setting is read back by its lower-case name, so each name is the lower-case rest of the constant's
 * own name, and the XML and TOML forms of a setting agree.
 */
using System.Collections.Immutable;

namespace Meta;

public partial record ConnInfo
{
   /// <summary>
   /// Each key is a const, so C# copies its text into every assembly that uses it, and a changed
   /// value reaches other projects only when they are rebuilt. Renaming a key also stops settings
   /// written under the old name from being found under the new one.
   /// </summary>
   public const string TOML_ACCESS_SYS_DATABASE = "access_sys_database";
   public const string TOML_ACCESS_SYS_PASSWORD = "access_sys_password";
   public const string TOML_ACCESS_SYS_USERNAME = "access_sys_username";
   public const string TOML_ADS_DIRECT_CONNECTION = "ads_direct_connection";
   public const string TOML_ADS_EXCLUSIVE_FILE_LOCK = "ads_exclusive_file_lock";
   public const string TOML_ADS_LOCAL = "ads_local";
   public const string TOML_AUTHENTICATION = "authentication";
   public const string TOML_CHARSET = "charset";
   public const string TOML_CSV_ROW_DELIMITER = "csv_row_delimiter";
   public const string TOML_CSV_SEPARATOR = "csv_separator";
   public const string TOML_DATABASE = "database";
   public const string TOML_DBF_VERSION = "dbf_version";
   /// <summary>
   /// The two names that follow extend dbf_version with a suffix and are the coded values of that
   /// setting, not separate settings.
   /// </summary>
   public const string TOML_DBF_VERSION_DBASE = "dbf_version_dbase";
   public const string TOML_DBF_VERSION_VISUAL_FOX_PRO = "dbf_version_visual_fox_pro";
   public const string TOML_DLL = "dll";
   public const string TOML_ENCRYPTED = "encrypted";
   public const string TOML_FILE_READERS = "file_readers";
   public const string TOML_FIREBIRD_DIALECT = "firebird_dialect";
   public const string TOML_FIRST_ROW_COLUMNS = "first_row_columns";
   public const string TOML_INCLUDE_SYS_TABLE_OWNERS = "include_sys_table_owners";
   public const string TOML_INCLUDE_VIEWS = "include_views";
   public const string TOML_KEY = "key";
   public const string TOML_MANAGED_ORACLE = "managed_oracle";
   public const string TOML_MAX_DATABASE_SIZE = "max_database_size";
   public const string TOML_ODBC_CONNECTION_DSN = "odbc_connection_dsn";
   public const string TOML_ODBC_CONNECTION_MODE = "odbc_connection_mode";
   public const string TOML_ODBC_CONNECTION_STRING = "odbc_connection_string";
   public const string TOML_ODBC_DSN = "odbc_dsn";
   public const string TOML_ODBC_MODE_CONNECTION_STRING = "odbc_mode_connection_string";
   public const string TOML_ORACLE_SERVICE_MODE = "oracle_service_mode";
   public const string TOML_ORACLE_SID = "oracle_sid";
   public const string TOML_ORACLE_SID_MODE = "oracle_sid_mode";
   public const string TOML_ORACLE_WALLET = "oracle_wallet";
   public const string TOML_PASSWORD = "password";
   public const string TOML_PORT = "port";
   public const string TOML_ROLE = "role";
   public const string TOML_SERVER = "server";
   public const string TOML_SIARD_ARCHIVER = "siard_archiver";
   public const string TOML_SIARD_ARCHIVER_CONTACT = "siard_archiver_contact";
   public const string TOML_SIARD_COMPRESSION = "siard_compression";
   public const string TOML_SIARD_DATA_ORIGIN_TIMESPAN = "siard_data_origin_timespan";
   public const string TOML_SIARD_DATA_OWNER = "siard_data_owner";
   public const string TOML_SIARD_DESCRIPTION = "siard_description";
   public const string TOML_SIARD_LOB_FOLDER = "siard_lob_folder";
   public const string TOML_SQLLIBRARY = "sqllibrary";
   /// <summary>
   /// Like the DBF version, ssh_authentication is followed by its coded values, the key-file and
   /// password forms.
   /// </summary>
   public const string TOML_SSH_AUTHENTICATION = "ssh_authentication";
   public const string TOML_SSH_AUTHENTICATION_KEY_FILE = "ssh_authentication_key_file";
   public const string TOML_SSH_AUTHENTICATION_PASSWORD = "ssh_authentication_password";
   public const string TOML_SSH_KEYFILE = "ssh_keyfile";
   public const string TOML_SSH_KEYFILE_PASSWORD = "ssh_keyfile_password";
   public const string TOML_SSH_PASSWORD = "ssh_password";
   public const string TOML_SSH_PORT = "ssh_port";
   public const string TOML_SSH_SERVER = "ssh_server";
   public const string TOML_SSH_USE = "ssh_use";
   public const string TOML_SSH_USERNAME = "ssh_username";
   public const string TOML_SSL_CERTIFICATE_KEY = "ssl_certificate_key";
   public const string TOML_SSL_CERTIFICATE_KEY_FILE = "ssl_certificate_key_file";
   public const string TOML_SSL_CERTIFICATE_KEY_FILE_PASSWORD = "ssl_certificate_key_file_password";
   public const string TOML_SSL_CERTIFICATE_KEY_PASSWORD = "ssl_certificate_key_password";
   public const string TOML_SSPI = "sspi";
   /// <summary>
   /// The three storage_type names are the kinds of storage, and the storage_with names after them
   /// are settings of the chosen storage.
   /// </summary>
   public const string TOML_STORAGE_TYPE_BLOB = "storage_type_blob";
   public const string TOML_STORAGE_TYPE_DATALAKE = "storage_type_datalake";
   public const string TOML_STORAGE_TYPE_LOCAL = "storage_type_local";
   public const string TOML_STORAGE_WITH_COMPRESSION = "storage_with_compression";
   public const string TOML_STORAGE_WITH_FORMAT = "storage_with_format";
   public const string TOML_STORAGE_WITH_PATH = "storage_with_path";
   public const string TOML_STORAGE_WITH_PATH_STRUCTURE = "storage_with_path_structure";
   public const string TOML_STORAGE_WITH_SCHEMA_IN_FILE_NAME = "storage_with_schema_in_file_name";
   public const string TOML_STORAGE_WITH_SUB_FOLDER = "storage_with_sub_folder";
   public const string TOML_STORAGE_WITH_TYPE = "storage_with_type";
   public const string TOML_SYBASE_SERVER_NAME = "sybase_server_name";
   public const string TOML_TRUST_SS_CERT = "trust_ss_cert";
   public const string TOML_TYPE = "type";
   public const string TOML_USERNAME = "username";
   public const string TOML_XLSVERSION = "xlsversion";
   public const string TOML_XLSVERSION_XLS = "xlsversion_xls";
   public const string TOML_XLSVERSION_XLSX = "xlsversion_xlsx";
   /// <summary>
   /// Only nine settings have an XML constant, and each one's text is the same as its TOML
   /// counterpart; XML_SSPI and TOML_SSPI are both "sspi", for example.
   /// </summary>
   public const string XML_ADS_DIRECT_CONNECTION = "ads_direct_connection";
   public const string XML_AUTHENTICATION = "authentication";
   public const string XML_FIREBIRD_DIALECT = "firebird_dialect";
   public const string XML_MANAGED_ORACLE = "managed_oracle";
   public const string XML_ODBC_CONNECTION_MODE = "odbc_connection_mode";
   public const string XML_ODBC_CONNECTION_STRING = "odbc_connection_string";
   public const string XML_ORACLE_SERVICE_MODE = "oracle_service_mode";
   public const string XML_SSPI = "sspi";
   public const string XML_SYBASE_SERVER_NAME = "sybase_server_name";

   /// <summary>
   /// The separator is a string rather than a char, so it fits the string overloads of Split and
   /// Join.
   /// </summary>
   public const string DATABASE_SEPARATOR = ";";
   /// <summary>
   /// This lower-case "utf8" differs from CHARSET_UTF8 "UTF-8" and Constants.Utf8 "UTF8", so an
   /// ordinal comparison treats the three as different values.
   /// </summary>
   public const string CSV_ROW_DELIMITER_UTF8 = "utf8";

   /// <summary>
   /// The network library values are lower-case, like the keys they are stored under.
   /// </summary>
   public const string NETWORK_LIBRARY_DEFAULT = "default";
   public const string NETWORK_LIBRARY_NAMED_PIPES = "named_pipes";
   public const string NETWORK_LIBRARY_TCPIP = "tcpip";
   public const string NETWORK_LIBRARY_SHARED_MEMORY = "shared_memory";

   /// <summary>
   /// The UTF-8 charset is named here, while CommonCharsets lists its code page "65001".
   /// AutodetectCharset is the only list shown that holds this name.
   /// </summary>
   public const string CHARSET_UTF8 = "UTF-8";
   /// <summary>
   /// Three code pages are constants so that CommonCharsets and any code comparing against them use
   /// the same text.
   /// </summary>
   public const string CHARSET_WINDOWS1251 = "1251";
   public const string CHARSET_CP866 = "866";
   public const string CHARSET_CP850 = "850";
   /// <summary>
   /// OEM850 is a name, not a code page number, and of the shown lists only the ADS lists hold it.
   /// </summary>
   public const string CHARSET_OEM850 = "OEM850";
   public const string CHARSET_NONE = "NONE";
   /// <summary>
   /// Each engine default below is placed first in its engine's list.
   /// </summary>
   public const string CHARSET_ADS_DEFAULT = "ANSI";
   public const string CHARSET_PERVASIVE_DEFAULT = "OEM";
   public const string CHARSET_SYBASE_ASE_DEFAULT = "iso_1";

   /// <summary>
   /// Static readonly fields are set in textual order, and CommonCharsets must come before every
   /// field that reads it. If it moved below one of them, or into another part of this partial
   /// record, where the order across parts is not defined, that field could read a default
   /// ImmutableArray, which throws when it is enumerated.
   /// </summary>
   private static readonly ImmutableArray<string> CommonCharsets = ["65001", CHARSET_WINDOWS1251, CHARSET_CP866, CHARSET_CP850, "28591", "1252"];

   /// <summary>
   /// Each source and target pair holds the same six entries, so a charset offered on one side is
   /// always offered on the other.
   /// </summary>
   public static readonly ImmutableArray<string> CsvCharsets_Source = CommonCharsets;
   public static readonly ImmutableArray<string> CsvCharsets_Target = CommonCharsets;
   public static readonly ImmutableArray<string> DbfCharsets_Source = CommonCharsets;
   public static readonly ImmutableArray<string> DbfCharsets_Target = CommonCharsets;
   public static readonly ImmutableArray<string> ParadoxCharsets_Source = CommonCharsets;
   public static readonly ImmutableArray<string> ParadoxCharsets_Target = CommonCharsets;
   /// <summary>
   /// The spread puts ANSI and OEM850 ahead of the six common pages, giving eight entries with ANSI
   /// at index 0.
   /// </summary>
   public static readonly ImmutableArray<string> ADS_CHARSETS_SOURCE = [CHARSET_ADS_DEFAULT, CHARSET_OEM850, .. CommonCharsets];
   public static readonly ImmutableArray<string> ADS_CHARSETS_TARGET = [CHARSET_ADS_DEFAULT, CHARSET_OEM850, .. CommonCharsets];
   /// <summary>
   /// The autodetect list has a single entry, the UTF-8 name rather than its code page.
   /// </summary>
   public static readonly ImmutableArray<string> AutodetectCharset = [CHARSET_UTF8];
   /// <summary>
   /// Firebird charsets use the server's own spellings, such as "UTF8" and "WIN1251", rather than
   /// code page numbers. Only NONE comes from a constant.
   /// </summary>
   public static readonly ImmutableArray<string> FirebirdCharsets = [CHARSET_NONE, "UTF8", "WIN1251", "WIN1252", "ISO8859_1", "DOS866"];
   /// <summary>
   /// Interbase gets exactly the Firebird list, so a change to one changes both.
   /// </summary>
   public static readonly ImmutableArray<string> InterbaseCharsets = FirebirdCharsets;
   public static readonly ImmutableArray<string> IngresCharsets = CommonCharsets;
   public static readonly ImmutableArray<string> NetezzaCharsets = CommonCharsets;
   /// <summary>
   /// Pervasive offers seven entries, with "OEM" first and then the six common pages.
   /// </summary>
   public static readonly ImmutableArray<string> PervasiveCharsets = [CHARSET_PERVASIVE_DEFAULT, .. CommonCharsets];
   public static readonly ImmutableArray<string> SyBaseCharsets = CommonCharsets;
   /// <summary>
   /// Sybase ASE offers seven entries with "iso_1" first, while SyBaseCharsets offers only the six
   /// common pages.
   /// </summary>
   public static readonly ImmutableArray<string> SybaseAseCharsets = [CHARSET_SYBASE_ASE_DEFAULT, .. CommonCharsets];
}

/// <summary>The names that the validators' messages give the settings they check.</summary>
public partial record ConnInfo
{
   /// <summary>
   /// These are display labels with spaces and capitals, not stored keys, so changing one changes
   /// message text only.
   /// </summary>
   public static class Validation
   {
      /// <summary>
      /// The wallet location and encryption labels are the only two shown here.
      /// </summary>
      public const string OracleWalletLocation = "Oracle wallet location";
      public const string OracleEncrypted = "Oracle encryption";
   }
}
