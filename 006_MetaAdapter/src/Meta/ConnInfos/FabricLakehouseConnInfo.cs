/*
 * Fills a ConnInfo's shared storage settings for loading a lakehouse through Azure Data Lake
 * Storage. SetupConnInfo sets Parquet with Snappy, copies sign-in and credentials into the Azure
 * settings, and points the address at OneLake with the workspace as container. OneLakeDirectory
 * then builds the folder path.
 */
using System.Diagnostics;
using System.Text.Json.Serialization;
using Meta.FileStorage;

namespace Meta.ConnInfos;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record FabricLakehouseConnInfo : FabricConnInfo
{
    [JsonPropertyName("Workspace")] public string Workspace { get; set; }
    [JsonPropertyName("UseVOrderOptimization")] public bool UseVOrderOptimization { get; set; }

    /// <summary>
    /// Changes info.StorageConnInfo in place. It reads info.FabricLakehouseConnInfo and
    /// info.Database, and leaves info untouched for any other engine type.
    /// </summary>
    public static void SetupConnInfo(EngineType engineType, ConnInfo info)
    {
        if (engineType != EngineType.FabricLakehouse)
            return;

        var storageConnInfo = info.StorageConnInfo;
        storageConnInfo.StorageType = StorageType.AzureDataLakeStorage;
        storageConnInfo.StorageFormat = StorageFormatType.Parquet;
        storageConnInfo.StorageCompression = StorageCompressionType.Snappy;
        
        var azureInfo = storageConnInfo.AzureConnInfo;
        azureInfo.AuthenticationType = ConvertToAzureAuthenticationType(info.FabricLakehouseConnInfo.AuthenticationType);
        azureInfo.TenantId = info.FabricLakehouseConnInfo.TenantId;
        azureInfo.ClientSecret = info.FabricLakehouseConnInfo.ClientSecret;
        azureInfo.ClientId = info.FabricLakehouseConnInfo.ClientId;
        azureInfo.SetFabricOneLakeUrl(info.FabricLakehouseConnInfo.Server, info.FabricLakehouseConnInfo.Workspace);
        
        azureInfo.Container = info.FabricLakehouseConnInfo.Workspace;
        // If DatabaseId is not a GUID and the database is "Sales", optimization on gives
        // "Sales.Lakehouse/Files". Optimization off gives "Sales.Lakehouse/Unoptimized".
        var endDirectory = info.FabricLakehouseConnInfo.UseVOrderOptimization ? "Files" : "Unoptimized";
        azureInfo.Directory = info.FabricLakehouseConnInfo.OneLakeDirectory(info.Database, endDirectory);
    }

    public string OneLakeDirectory(string database, string endDirectory)
    {
        if (!Guid.TryParse(DatabaseId, out var databaseGuid))
            return $"{database}.Lakehouse/{endDirectory}";

        return $"{databaseGuid}/{endDirectory}";
    }
    
    private static AzureAuthenticationType ConvertToAzureAuthenticationType(SqlServerAuthenticationType authentication)
    {
        // Any other authentication type, including password, becomes AadPassword.
        return authentication switch
        {
            SqlServerAuthenticationType.AadMfa => AzureAuthenticationType.AadMfa,
            SqlServerAuthenticationType.AadServicePrincipal => AzureAuthenticationType.AadServicePrincipal,
            _ => AzureAuthenticationType.AadPassword
        };
    }
}
