/*
 * Settings for a BigQuery project and dataset, written to JSON under fixed names, with a
 * credential object created up front so it starts non-null.
 */
using System.Diagnostics;
using System.Text.Json.Serialization;
using Meta.Databases.Google;

namespace Meta.ConnInfos;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record BigQueryConnInfo
{
    public BigQueryConnInfo()
    {
        this.GoogleCredential = new GoogleCredentialConnInfo();
    }

    [JsonPropertyName("ProjectId")]
    public string? ProjectId { get; set; }

    [JsonPropertyName("DatasetId")]
    public string? DatasetId { get; set; }

    [JsonPropertyName("GoogleCredential")]
    public GoogleCredentialConnInfo GoogleCredential { get; set; }

    private string DebuggerDisplay => this.ProjectId + ":" + this.DatasetId;
}
