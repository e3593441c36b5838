/*
 * Holds the connection settings for a serverless Synapse SQL endpoint, along with the storage used
 * when data is exported through the database or imported from files. The constructor fills in
 * defaults for authentication and both storage blocks, and the JSON property names fix the
 * serialized shape. DataRead decides whether the export storage matters and ImportOnly decides
 * whether the import storage matters. ShouldReportProperty uses both to leave the irrelevant block
 * out of reports.
 */
using System.Diagnostics;
using Meta.ConnInfos;
using Meta.FileStorage;
using Util.Extensions;
using Util.Json.Attributes;

namespace Meta.Databases.SynapseServerless;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record SynapseServerlessConnInfo : IExportStorage, IImportStorage
{
    private string server;
    private string database;
    private string username;
    private string password;
    private string clientId;
    private string clientSecret;
    private SqlServerAuthenticationType authenticationType;
    private AzureConnInfo azureConnInfo;
    private DataReadType dataRead;
    private StorageConnInfo exportStorageInfo;
    private bool useSourceAuthentication;
    private bool importOnly;
    private StorageConnInfo importStorageInfo;

    /// <summary>
    /// Defaults are multi-factor sign-in to the SQL endpoint, managed identity for Azure, and Data
    /// Lake export and import storage in Snappy-compressed Parquet reached with SAS. DataRead stays
    /// at Select, so the export block has no effect until PolyBase is chosen.
    /// </summary>
    public SynapseServerlessConnInfo()
    {
        authenticationType = SqlServerAuthenticationType.AadMfa;
        azureConnInfo = new AzureConnInfo {AuthenticationType = AzureAuthenticationType.AadManagedIdentity};
        // Export storage uses Timestamped handling, so earlier runs are kept side by side; the
        // import default clears before each run instead.
        exportStorageInfo = new StorageConnInfo
        {
            StorageType = StorageType.AzureDataLakeStorage,
            AzureConnInfo = new AzureConnInfo {AuthenticationType = AzureAuthenticationType.Sas},
            StorageFormat = StorageFormatType.Parquet,
            StorageCompression = StorageCompressionType.Snappy,
            DataHandling = StorageDataHandling.Timestamped,
            ImportPathStructure = true
        };
        useSourceAuthentication = true;
        // The constructor uses the same static factory that callers can use to reset the import
        // block, so both start from identical values.
        importStorageInfo = ImportStorageInfoDefault();
    }

    /// <summary>
    /// The chosen value drives ShouldExport, and only PolyBase makes the export storage relevant.
    /// </summary>
    public enum DataReadType
    {
        [System.Runtime.Serialization.EnumMember(Value = "Select")]
        [System.ComponentModel.Description("SQL Select")]
        [Util.Attributes.DescriptionLongAttribute("normal read, records are exported by the application")]
        Select,

        [System.Runtime.Serialization.EnumMember(Value = "PolyBase")]
        [System.ComponentModel.Description("PolyBase (Synapse, Fabric Warehouse only)")]
        [Util.Attributes.DescriptionLongAttribute("records are exported by the database")]
        PolyBase
    }

    [System.Text.Json.Serialization.JsonPropertyName(nameof(Server))]
    public string Server
    {
        get => server;
        set => server = value;
    }

    [System.Text.Json.Serialization.JsonPropertyName(nameof(Database))]
    public string Database
    {
        get => database;
        set => database = value;
    }

    [System.Text.Json.Serialization.JsonPropertyName(nameof(Username))]
    public string? Username
    {
        get => username;
        set => username = value;
    }

    [ToReport(false, true)]
    [System.Text.Json.Serialization.JsonPropertyName(nameof(Password))]
    public string? Password
    {
        get => password;
        set => password = value;
    }

    [System.Text.Json.Serialization.JsonPropertyName(nameof(ClientId))]
    public string? ClientId
    {
        get => clientId;
        set => clientId = value;
    }

    [System.Text.Json.Serialization.JsonPropertyName(nameof(ClientSecret))]
    public string? ClientSecret
    {
        get => clientSecret;
        set => clientSecret = value;
    }

    [System.Text.Json.Serialization.JsonPropertyName(nameof(AuthenticationType))]
    public SqlServerAuthenticationType AuthenticationType
    {
        get => authenticationType;
        set => authenticationType = value;
    }

    [System.Text.Json.Serialization.JsonPropertyName(nameof(AzureConnInfo))]
    public AzureConnInfo AzureConnInfo
    {
        get => azureConnInfo;
        set => azureConnInfo = value;
    }

    /// <summary>
    /// Shows in the debugger as the type name followed by the database name, e.g.
    /// "SynapseServerlessConnInfo Sales".
    /// </summary>
    string DebuggerDisplay =>
        System.ComponentModel.TypeDescriptor.GetClassName(this) + " " + Database;

    /// <summary>
    /// Combines only Server and Database, so settings that differ only in credentials or storage
    /// give the same value. HashCode.Combine is seeded per process, so the number must not be
    /// persisted or compared across runs.
    /// </summary>
    public int GetDatabaseHash()
    {
        return HashCode.Combine(Server, Database);
    }

    /// <summary>
    /// Replaces the record's generated ToString, so the text is the JSON form produced by the
    /// ToJson extension.
    /// </summary>
    public override string ToString()
    {
        return this.ToJson();
    }

    [System.Text.Json.Serialization.JsonPropertyName(nameof(DataRead))]
    public DataReadType DataRead
    {
        get => dataRead;
        set => dataRead = value;
    }

    /// <summary>
    /// True only for PolyBase; with Select the application reads the rows itself and no export
    /// storage is involved.
    /// </summary>
    public bool ShouldExport => DataRead == DataReadType.PolyBase;

    [ToReport(false, true)]
    [System.Text.Json.Serialization.JsonPropertyName(nameof(ExportStorageInfo))]
    public StorageConnInfo ExportStorageInfo
    {
        get => exportStorageInfo;
        // Init-only, so the export block can be replaced only while the object is being created,
        // e.g. by an object initializer or during deserialization.
        init => exportStorageInfo = value;
    }

    [System.Text.Json.Serialization.JsonPropertyName(nameof(UseSourceAuthentication))]
    public bool UseSourceAuthentication
    {
        get => useSourceAuthentication;
        set => useSourceAuthentication = value;
    }

    [System.Text.Json.Serialization.JsonPropertyName(nameof(ImportOnly))]
    public bool ImportOnly
    {
        get => importOnly;
        set => importOnly = value;
    }

    [System.Text.Json.Serialization.JsonPropertyName(nameof(ImportStorageInfo))]
    public StorageConnInfo ImportStorageInfo
    {
        get => importStorageInfo;
        set => importStorageInfo = value;
    }

    /// <summary>
    /// Returns a fresh instance on every call, so no two settings objects share one import block.
    /// It differs from the export default only in using ClearBeforeRun.
    /// </summary>
    public static StorageConnInfo ImportStorageInfoDefault()
    {
        return new StorageConnInfo
        {
            StorageType = StorageType.AzureDataLakeStorage,
            AzureConnInfo = new AzureConnInfo {AuthenticationType = AzureAuthenticationType.Sas},
            StorageFormat = StorageFormatType.Parquet,
            StorageCompression = StorageCompressionType.Snappy,
            DataHandling = StorageDataHandling.ClearBeforeRun,
            ImportPathStructure = true
        };
    }

    /// <summary>
    /// Returns false for ExportStorageInfo unless DataRead is PolyBase, and false for
    /// ImportStorageInfo unless ImportOnly is set. Any other property name, known or not, returns
    /// true.
    /// </summary>
    public bool ShouldReportProperty(string propertyName)
    {
        return propertyName switch
               {
                   nameof(ExportStorageInfo) => ShouldExport,
                   nameof(ImportStorageInfo) => ImportOnly,
                   _ => true
               };
    }
}
