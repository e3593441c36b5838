/*
 * Describes where files live in Google Cloud Storage: a bucket, an optional directory inside it,
 * and the Google credential used to reach it. The constructor creates the credential, so it is
 * never null on a freshly built instance. The directory is normalized every time it is assigned.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.Diagnostics;
using System.Text.Json.Serialization;
using Meta.Databases.Google;
using Util.Json;
using Util.Json.Attributes;
using Util.Interfaces;

namespace Meta.FileStorage.GoogleCloud;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public class GoogleCloudStorageConnInfo : ISerializableFragment, IToReport
{
    private string? bucketName;
    private string? directory;
    private GoogleCredentialConnInfo googleCredential;

    [JsonPropertyName("BucketName")]
    [Display(Name = "Bucket name")]
    public string? BucketName { get => bucketName; set => bucketName = value; }
    [JsonPropertyName("Directory")]
    [Display(Name = "Directory")]
    public string? Directory { get => directory; set => directory = value?.Trim('/'); }
    [ToReport(false, false)]
    [JsonPropertyName("GoogleCredential")]
    [Display(Name = "Google Credential")]
    public GoogleCredentialConnInfo GoogleCredential { get => googleCredential; set => googleCredential = value; }

    private string? DebuggerDisplay()
        => $"{MetaConstants.Server.GoogleCloudStorage}//{BucketName}";

    public GoogleCloudStorageConnInfo()
    {
        googleCredential = new GoogleCredentialConnInfo();
    }

    public override int GetHashCode()
    {
        // Only the bucket and directory feed the hash. The credential is left out, so the same
        // location with different credentials hashes the same.
        return HashCode.Combine(BucketName, Directory);
    }
}
