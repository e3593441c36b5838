/*
 * Holds settings for a Synapse database that can read through an export stage and load through an
 * import stage. A PolyBase read switches on the ExportStorageInfo target, and ImportOnly makes the
 * ImportStorageInfo target relevant. The constructor fills defaults for MFA sign-in,
 * managed-identity Azure access and Parquet with Snappy staging. ShouldReportProperty hides
 * whichever staging settings the chosen mode does not use.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.Serialization;
using System.Text.Json.Serialization;
using Meta.FileStorage;
using Util.Attributes;
using Util.Extensions;
using Util.Json.Attributes;

namespace Meta.ConnInfos;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record SynapseConnInfo : IExportStorage, IImportStorage
{
    public SynapseConnInfo()
    {
        this.AuthenticationType = SqlServerAuthenticationType.AadMfa;
        this.AzureConnInfo = new AzureConnInfo { AuthenticationType = AzureAuthenticationType.AadManagedIdentity };
        // Export defaults to timestamped data handling, unlike the import default below, which
        // clears data before each run.
        this.ExportStorageInfo = new StorageConnInfo
        {
            AzureConnInfo = new AzureConnInfo { AuthenticationType = AzureAuthenticationType.Sas }, 
            StorageType = StorageType.AzureDataLakeStorage, 
            StorageFormat = StorageFormatType.Parquet, 
            StorageCompression = StorageCompressionType.Snappy,
            DataHandling = StorageDataHandling.Timestamped,
            ImportPathStructure = true
        };
        this.UseSourceAuthentication = true;
        // Uses the interface's static default, which yields a StorageConnInfo with that type's own
        // default settings.
        this.ImportStorageInfo = IImportStorage.ImportStorageInfoDefault();
    }

    [JsonPropertyName("Server")]
    public string? Server { get; set; }

    [JsonPropertyName("Database")]
    public string? Database { get; set; }

    [JsonPropertyName("Username")]
    public string? Username { get; set; }

    [ToReport(false, true)]
    [JsonPropertyName("Password")]
    public string? Password { get; set; }

    [JsonPropertyName("ClientId")]
    public string? ClientId { get; set; }

    [JsonPropertyName("ClientSecret")]
    public string? ClientSecret { get; set; }
    
    [JsonPropertyName("AuthenticationType")]
    public SqlServerAuthenticationType AuthenticationType { get; set; }

    [JsonPropertyName("AzureConnInfo")]
    public AzureConnInfo? AzureConnInfo { get; set; }

    private string DebuggerDisplay => "Synapse Database: " + this.Database;

    /// <summary>
    /// Identity covers Server and Database only, so two settings differing only in Password or
    /// storage options hash alike.
    /// </summary>
    public int GetDatabaseHash() => HashCode.Combine(this.Server, this.Database);

    public override string ToString() => this.ToJson();

    [JsonPropertyName("DataRead")]
    public DataReadType DataRead { get; set; }

    /// <summary>
    /// Only PolyBase reads need the export stage; Select is the enum's first member and so the
    /// default, which needs none.
    /// </summary>
    public bool ShouldExport => this.DataRead is DataReadType.PolyBase;

    [ToReport(false, true)]
    [JsonPropertyName("ExportStorageInfo")]
    public StorageConnInfo? ExportStorageInfo { get; init; }

    [JsonPropertyName("UseSourceAuthentication")]
    public bool UseSourceAuthentication 
    { 
        get;
        set;
    }

    [JsonPropertyName("ImportOnly")]
    public bool ImportOnly { get; set; }

    [JsonPropertyName("ImportStorageInfo")]
    public StorageConnInfo? ImportStorageInfo { get; set; }

    /// <summary>
    /// A filled-in import staging default reached only through
    /// SynapseConnInfo.ImportStorageInfoDefault(); calls through IImportStorage get the interface's
    /// own version instead.
    /// </summary>
    public static StorageConnInfo ImportStorageInfoDefault() => new ()
    {
        StorageType = StorageType.AzureDataLakeStorage, 
        StorageFormat = StorageFormatType.Parquet, 
        StorageCompression = StorageCompressionType.Snappy,
        DataHandling = StorageDataHandling.ClearBeforeRun,
        ImportPathStructure = true,
        AzureConnInfo = new AzureConnInfo { AuthenticationType = AzureAuthenticationType.Sas }
    };

    /// <summary>
    /// Reports the export settings only when ShouldExport, the import settings only when
    /// ImportOnly, and every other property always.
    /// </summary>
    public bool ShouldReportProperty(string propertyName) => propertyName switch
    {
        nameof(ExportStorageInfo) => this.ShouldExport,
        nameof(ImportStorageInfo) => this.ImportOnly,
        _ => true
    };

    #region Data Read Type

    public enum DataReadType
    {
        [EnumMember(Value = "Select")]
        [Description("SQL Select")]
        [DescriptionLong("normal read, records are exported by the application")]
        Select,

        [EnumMember(Value = "PolyBase")]
        [Description("PolyBase (Synapse, Fabric Warehouse only)")]
        [DescriptionLong("records are exported by the database")]
        PolyBase,
    }

    #endregion
}
