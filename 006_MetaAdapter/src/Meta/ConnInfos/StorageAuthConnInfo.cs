/*
 * Groups S3 and Azure storage credentials; both start as empty objects, though the nullable
 * setters still allow null.
 */
using System.Text.Json.Serialization;

namespace Meta.ConnInfos;

public class StorageAuthConnInfo
{
    public StorageAuthConnInfo()
    {
        this.AmazonS3ConnInfo = new AmazonS3ConnInfo();
        this.AzureConnInfo = new AzureConnInfo();
    }

    [JsonPropertyName("AmazonS3ConnInfo")]
    public AmazonS3ConnInfo? AmazonS3ConnInfo { get; set; }

    [JsonPropertyName("AzureConnInfo")]
    public AzureConnInfo? AzureConnInfo { get; set; }
}
