/*
 * Holds the settings for one object storage bucket, its address, key pair and optional directory,
 * and renders them as JSON for both ToString and ToReport so the two outputs match.
 */
using System.Diagnostics;
using System.Text.Json.Serialization;
using Util.Interfaces;
using Util.Json;
using Util.Json.Attributes;
using Util.Extensions;

namespace Meta.ConnInfos;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public class AmazonS3ConnInfo : ISerializableFragment, IToReport
{
    [JsonPropertyName( "BucketUrl" )]
    public string BucketUrl { get; set; }

    [JsonPropertyName( "AccessKeyId" )]
    public string AccessKeyId { get; set; }

    [ToReport( false, false )]
    [JsonPropertyName( "AccessKeySecret" )]
    public string AccessKeySecret { get; set; }

    [JsonPropertyName( "Directory" )]
    public string? Directory
    {
        get;
        // Trims slashes at both ends, so "/in/raw/" is stored as "in/raw"; null stays null.
        set => field = value?.Trim( '/' );
    }

    public override string ToString() => this.ToJson();
    public string ToReport() => this.ToJson();

    private string DebuggerDisplay => $"CompareOptions: {BucketUrl}";
}
