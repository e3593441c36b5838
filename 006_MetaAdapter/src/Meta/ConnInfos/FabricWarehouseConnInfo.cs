using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Text.Json.Serialization;
using Meta.FileStorage;

namespace Meta.ConnInfos;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record FabricWarehouseConnInfo : FabricConnInfo, IImportStorage, INotifyPropertyChanged
{
    private bool useSourceAuthentication;
    private bool importOnly;
    private StorageConnInfo? importStorageInfo;

    public FabricWarehouseConnInfo()
    {
        UseSourceAuthentication = true;
        ImportStorageInfo = ImportStorageInfoDefault();
    }

    [JsonPropertyName("UseSourceAuthentication")]
    public bool UseSourceAuthentication
    {
        get => useSourceAuthentication;
        set
        {
            if (useSourceAuthentication == value)
                return;
            useSourceAuthentication = value;
            OnPropertyChanged(PropertyChangeArgs.ChangedArgs17);
        }
    }

    [JsonPropertyName("ImportOnly")]
    public bool ImportOnly
    {
        get => importOnly;
        set
        {
            if (importOnly == value)
                return;
            importOnly = value;
            OnPropertyChanged(PropertyChangeArgs.ChangedArgs8);
        }
    }
    
    [JsonPropertyName("ImportStorageInfo")]
    public StorageConnInfo? ImportStorageInfo
    {
        get => importStorageInfo;
        set
        {
            if (importStorageInfo == value)
                return;
            importStorageInfo = value;
            OnPropertyChanged(PropertyChangeArgs.ChangedArgs10);
        }
    }
    
    public static StorageConnInfo ImportStorageInfoDefault() => new()
    {
        StorageType = StorageType.AzureDataLakeStorage,
        StorageFormat = StorageFormatType.Parquet,
        StorageCompression = StorageCompressionType.Snappy,
        DataHandling = StorageDataHandling.ClearBeforeRun,
        ImportPathStructure = true,
        AzureConnInfo = new AzureConnInfo { AuthenticationType = AzureAuthenticationType.Sas }
    };

    public event PropertyChangedEventHandler? PropertyChanged;

    public static void SetupConnInfo(EngineType engineType, ConnInfo info)
    {
        if (engineType != EngineType.FabricWarehouse)
            return;

        if (info.FabricWarehouseConnInfo.ImportStorageInfo.StorageType != StorageType.FabricLakehouse)
            return;

        var fabric = info.FabricWarehouseConnInfo;

        var target = fabric.ImportStorageInfo;
        var lakehouse = target.FabicLakehouseStorageConnInfo;
        var azureInfo = target.AzureConnInfo;
        azureInfo.AuthenticationType = fabric.AuthenticationType switch
        {
            SqlServerAuthenticationType.AadManagedIdentity => AzureAuthenticationType.AadManagedIdentity,
            SqlServerAuthenticationType.AadMfa => AzureAuthenticationType.AadMfa,
            SqlServerAuthenticationType.AadServicePrincipal => AzureAuthenticationType.AadServicePrincipal,
            _ => throw new SwitchExpressionException(fabric.AuthenticationType)
        };
        azureInfo.TenantId = fabric.TenantId;
        azureInfo.ClientId = fabric.ClientId;
        azureInfo.ClientSecret = fabric.ClientSecret;
        azureInfo.SetFabricOneLakeUrl(fabric.Server, lakehouse.LakehouseWorkspace);
        
        azureInfo.Container = lakehouse.LakehouseWorkspace;
        
        string? endDirectory =
            Guid.TryParse(lakehouse.LakehouseDatabase, out var databaseGuid) ? null : ".Lakehouse";
        azureInfo.Directory = $"{lakehouse.LakehouseDatabase}{endDirectory}/Unoptimized";
    }

    [GeneratedCode("PropertyChanged.Fody", "4.1.0.0"), DebuggerNonUserCode]
    protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
    {
        PropertyChangedEventHandler? propertyChanged = this.PropertyChanged;
        if (propertyChanged == null)
            return;
        propertyChanged((object)this, eventArgs);
    }
}
