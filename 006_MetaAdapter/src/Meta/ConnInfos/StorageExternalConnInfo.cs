/*
 * Describes an external storage target by StorageType with Azure credentials, accepting only
 * clear-before-run data handling. It converts implicitly to the general StorageConnInfo, so it can
 * be passed wherever that type is expected.
 */
using System.ComponentModel.DataAnnotations;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Text.Json.Serialization;
using Meta.FileStorage;
using Util.Extensions;
using Util.Interfaces;

namespace Meta.ConnInfos;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record StorageExternalConnInfo : ISerializableFragment
{
    public StorageExternalConnInfo()
    {
        this.DataHandling = StorageDataHandling.ClearBeforeRun;
        this.AzureConnInfo = new AzureConnInfo();
    }

    [JsonPropertyName("StorageType")]
    public StorageType StorageType { get; set; }

    [JsonPropertyName("DataHandling")]
    public StorageDataHandling DataHandling
    {
        get;
        // Any value other than ClearBeforeRun throws ValidationException naming that value's
        // description, also during JSON deserialization, so the constructor default is the only
        // legal value.
        set => 
            field = value is StorageDataHandling.ClearBeforeRun 
                ? value 
                : throw new ValidationException($"{value.Description()} is not supported with this storage");
    }

    [JsonPropertyName("AzureConnInfo")]
    public AzureConnInfo? AzureConnInfo { get; set; }

    [return: NotNullIfNotNull(nameof(item))]
    public static implicit operator StorageConnInfo?(StorageExternalConnInfo? item)
    {
        // Null maps to null; otherwise only these three fields are copied and every other
        // StorageConnInfo setting keeps its own default.
        return item is null
            ? null
            : new StorageConnInfo
            {
                StorageType = item.StorageType,
                DataHandling = item.DataHandling,
                AzureConnInfo = item.AzureConnInfo
            };
    }

    public override string ToString() => this.ToJson();
    
    private string DebuggerDisplay => $"{this.StorageType}";
}
