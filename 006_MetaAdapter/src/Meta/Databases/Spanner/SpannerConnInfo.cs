/*
 * Holds the settings for importing into the cloud distributed database: project, instance,
 * database, region, credentials, import method and the staging storage used for data files. Each
 * property reads and writes its own backing field. The constructor gives every new instance its
 * own credential object, an import-only flag set to true and a fresh default staging setup in
 * cloud storage. Because it is a record, two instances are equal when all these fields are equal.
 */
using Meta.ConnInfos;
using Meta.Databases.Google;
using Meta.FileStorage;
using Meta.FileStorage.GoogleCloud;

using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Diagnostics;
using System.Runtime.Serialization;
using System.Text.Json.Serialization;

using Util.Attributes;
using Util.Extensions;
using Util.Interfaces;

namespace Meta.Databases.Spanner;

[DebuggerDisplay("{DebuggerDisplay(),nq}")]
public record SpannerConnInfo : IImportStorage
{
    private string _projectId;
    private string _instanceId;
    private string _database;
    private string _region;
    private GoogleCredentialConnInfo _googleCredential;
    private ImportDataType _importType;
    private bool _useSourceAuth;
    private bool _dataImportOnly;
    private StorageConnInfo _storageConnInfo;

    public SpannerConnInfo()
    {
        _googleCredential = new();
        _dataImportOnly = true;
        _storageConnInfo = ImportStorageInfoDefault();
    }

    /// <summary>
    /// The EnumMember values are the strings used when the choice is serialized, while the two
    /// description attributes carry the short and long labels.
    /// </summary>
    public enum ImportDataType
    {
        [EnumMember(Value = "Batch import")]
        [Description("Bulk import data")]
        [DescriptionLong("Bulk import data with insert scripts")]
        Batch = 0,

        [EnumMember(Value = "Importing data via Dataflow")]
        [Description("Dataflow job")]
        [DescriptionLong("Ingest data with a Dataflow job")]
        Dataflow = 1,
    }

    [JsonPropertyName("ProjectId")]
    [Display(Name = "Project ID")]
    public string ProjectId 
    {
        get => _projectId;
        set => _projectId = value;
    }

    [JsonPropertyName("InstanceId")]
    [Display(Name = "Instance ID")]
    public string InstanceId
    {
        get => _instanceId;
        set => _instanceId = value;
    }

    /// <summary>
    /// Serialized under the name DatasetId rather than Database, so stored settings must use that
    /// key.
    /// </summary>
    [JsonPropertyName("DatasetId")]
    [Display(Name = "Dataset ID")]
    public string Database
    {
        get => _database;
        set => _database = value;
    }

    [JsonPropertyName("Region")]
    [Display(Name = "Region")]
    public string Region 
    {
        get => _region;
        set => _region = value;
    }

    [JsonPropertyName("GoogleCredential")]
    [Display(Name = "Credentials")]
    public GoogleCredentialConnInfo GoogleCredential 
    {
        get => _googleCredential;
        set => _googleCredential = value;
    }

    [JsonPropertyName("ImportDataType")]
    public ImportDataType ImportType
    {
        get => _importType;
        set => _importType = value;
    }

    [JsonPropertyName("UseSourceAuthentication")]
    public bool UseSourceAuthentication
    {
        get => _useSourceAuth;
        set => _useSourceAuth = value;
    }

    [JsonPropertyName("ImportOnly")]
    public bool ImportOnly 
    {
        get => _dataImportOnly;
        set => _dataImportOnly = value;
    }

    [JsonPropertyName("ImportStorageInfo")]
    public StorageConnInfo ImportStorageInfo
    {
        get => _storageConnInfo;
        set => _storageConnInfo = value;
    }

    /// <summary>
    /// Returns a new object on each call, so instances never share staging settings. The defaults
    /// are uncompressed CSV files in the cloud storage service, timestamped and laid out with the
    /// import path structure.
    /// </summary>
    public static StorageConnInfo ImportStorageInfoDefault()
    {
        return new()
        {
            StorageType = StorageType.GoogleCloudStorage,
            StorageFormat = StorageFormatType.CSV,
            StorageCompression = StorageCompressionType.None,
            DataHandling = StorageDataHandling.Timestamped,
            ImportPathStructure = true,
            GoogleCloudStorageConnInfo = new(),
        };
    }

    /// <summary>
    /// Combines only project, instance and database, so settings that differ just in region,
    /// credentials or storage hash alike. HashCode.Combine is seeded per process, so the value can
    /// only be compared within one run.
    /// </summary>
    public int GetDatabaseHash() => HashCode.Combine(ProjectId, InstanceId, Database);

    /// <summary>
    /// Returns the JSON form produced by the ToJson extension.
    /// </summary>
    public override string ToString() => this.ToJson();

    /// <summary>
    /// Shows the three identifying parts separated by colons, as in proj:inst:db.
    /// </summary>
    string DebuggerDisplay() => $"{ProjectId}:{InstanceId}:{Database}";
}
