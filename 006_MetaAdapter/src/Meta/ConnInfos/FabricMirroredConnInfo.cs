/*
 * Fills a ConnInfo's shared storage settings for a mirrored database on OneLake through Azure Data
 * Lake Storage. It works like the lakehouse setup: Parquet with Snappy, copied credentials, and
 * the workspace as container. The difference is that each table gets its own folder, which is
 * cleared.
 */
using System.Diagnostics;
using System.Text.Json.Serialization;
using Meta.FileStorage;

namespace Meta.ConnInfos;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record FabricMirroredConnInfo : FabricConnInfo
{
    [JsonPropertyName("Workspace")] public string Workspace { get; set; }

    public static void SetupConnInfo(EngineType engineType, ConnInfo info)
    {
        if (engineType != EngineType.FabricMirrored)
            return;

        var storageConnInfo = info.StorageConnInfo;
        storageConnInfo.StorageType = StorageType.AzureDataLakeStorage;
        // FolderPerTableClear is set only here, not in the lakehouse setup. Any earlier
        // data-handling choice on the shared StorageConnInfo is overwritten.
        storageConnInfo.DataHandling = StorageDataHandling.FolderPerTableClear;
        storageConnInfo.StorageFormat = StorageFormatType.Parquet;
        storageConnInfo.StorageCompression = StorageCompressionType.Snappy;
        
        var azureInfo = storageConnInfo.AzureConnInfo;
        azureInfo.AuthenticationType = ConvertToAzureAuthenticationType(info.FabricMirroredConnInfo.AuthenticationType);
        azureInfo.TenantId = info.FabricMirroredConnInfo.TenantId;
        azureInfo.ClientSecret = info.FabricMirroredConnInfo.ClientSecret;
        azureInfo.ClientId = info.FabricMirroredConnInfo.ClientId;
        azureInfo.SetFabricOneLakeUrl(info.FabricMirroredConnInfo.Server, info.FabricMirroredConnInfo.Workspace);
        
        azureInfo.Container = info.FabricMirroredConnInfo.Workspace;
        azureInfo.Directory = info.FabricMirroredConnInfo.OneLakeDirectory(info.Database);
    }

    public string OneLakeDirectory(string database)
    {
        // A null or non-GUID DatabaseId falls back to the database name with no ".Lakehouse"
        // suffix. For example, "Sales" gives "Sales/Tables".
        if (!Guid.TryParse(DatabaseId, out var databaseGuid))
            return $"{database}/Tables";

        // The GUID is written in its default hyphenated form and followed by the string that
        // StringResolver returns, not by a literal.
        return $"{databaseGuid}{StringResolver.GetString(1332327070)}";
    }
    
    private static AzureAuthenticationType ConvertToAzureAuthenticationType(SqlServerAuthenticationType authentication)
    {
        return authentication switch
        {
            SqlServerAuthenticationType.AadMfa => AzureAuthenticationType.AadMfa,
            SqlServerAuthenticationType.AadServicePrincipal => AzureAuthenticationType.AadServicePrincipal,
            _ => AzureAuthenticationType.AadPassword
        };
    }
}
