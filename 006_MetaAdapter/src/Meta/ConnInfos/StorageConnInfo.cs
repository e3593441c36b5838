/*
 * Holds the settings for where a transfer stages or reads files, with one account object per
 * supported cloud store. Every setter compares against the stored value first and raises
 * PropertyChanged only when the value really changes, so listeners are not woken by assignments
 * that change nothing. GetFileFilter builds a search pattern from format and compression when no
 * explicit filter is set. ShouldReportProperty reads StorageType to leave out the account objects
 * that do not apply: Azure covers both Blob and Data Lake Gen2, and every other property is always
 * reported. ToString serializes the whole record to JSON instead of using the record's member
 * listing.
 */
using Meta.FileStorage;
using Meta.FileStorage.GoogleCloud;
using Util.Extensions;
using Util.Interfaces;
using Util.Json;
using Util.Json.Attributes;
using System.ComponentModel;
using System.Diagnostics;
using System.Text.Json;
using System.Text.Json.Serialization;

namespace Meta.ConnInfos;

/// <summary>
/// External file-storage and lakehouse connection settings.
/// </summary>
[DebuggerDisplay("{DebuggerDisplay(),nq}")]
public record StorageConnInfo : ISerializableFragment, IToReport, INotifyPropertyChanged {
    //  Public properties  ----------------------------------------------------

    /// <summary>
    ///     Gets or sets the storage type.
    /// </summary>
    [JsonPropertyName( "StorageType" )]
    public StorageType StorageType {
        get;
        set {
            // The setter works on the compiler-provided backing field; returning early on an equal
            // value is what keeps the event from firing on a no-op set.
            if ( field == value ) return;

            field = value;

            // A storage type change raises two notifications, where every other setter raises one,
            // so listeners keyed to either argument refresh when the store switches.
            OnPropertyChanged( PropertyChangeArgs.ChangedArgs4 );
            OnPropertyChanged( PropertyChangeArgs.ChangedArgs16 );
        }
    }

    /// <summary>
    ///     Gets or sets the storage format.
    /// </summary>
    [JsonPropertyName( "StorageFormat" )]
    public StorageFormatType StorageFormat {
        // Starts as CSV, so a fresh record gets a CSV-based pattern from GetFileFilter until the
        // format is changed.
        get;
        set {
            if ( field == value ) return;

            field = value;
            OnPropertyChanged( PropertyChangeArgs.ChangedArgs15 );
        }
    } = StorageFormatType.CSV;

    /// <summary>
    ///     Gets or sets the compression type.
    /// </summary>
    [JsonPropertyName( "StorageCompression" )]
    public StorageCompressionType StorageCompression {
        get;
        set {
            if ( field == value ) return;

            field = value;
            OnPropertyChanged( PropertyChangeArgs.ChangedArgs14 );
        }
    }

    /// <summary>
    ///     Gets or sets the stage metadata handling mode.
    /// </summary>
    [JsonPropertyName( "DataHandling" )]
    public StorageDataHandling DataHandling {
        get;
        set {
            if ( field == value ) return;

            field = value;
            OnPropertyChanged( PropertyChangeArgs.ChangedArgs3 );
        }
    }

    /// <summary>
    ///     Gets or sets the staging folder.
    /// </summary>
    [JsonPropertyName( "StagingFolder" )]
    public string? StagingFolder {
        get;
        set {
            // Ordinal comparison treats a change in letter case alone as a change and raises the
            // event, and null compared with null counts as equal.
            if ( string.Equals( field,
                                value,
                                StringComparison.Ordinal ) )
                return;

            field = value;
            OnPropertyChanged( PropertyChangeArgs.ChangedArgs13 );
        }
    }

    /// <summary>
    ///     Gets or sets whether import path structure is used.
    /// </summary>
    [JsonPropertyName( "ImportPathStructure" )]
    public bool ImportPathStructure {
        get;
        set {
            if ( field == value ) return;

            field = value;
            OnPropertyChanged( PropertyChangeArgs.ChangedArgs9 );
        }
    }

    /// <summary>
    ///     Gets or sets whether schema is included in file names.
    /// </summary>
    [JsonPropertyName( "SchemaInFileName" )]
    public bool SchemaInFileName {
        get;
        set {
            if ( field == value ) return;

            field = value;
            OnPropertyChanged( PropertyChangeArgs.ChangedArgs12 );
        }
    }

    /// <summary>
    ///     Gets or sets whether subdirectories are included.
    /// </summary>
    [JsonPropertyName( "IncludeSubdirectories" )]
    public bool IncludeSubdirectories {
        get;
        set {
            if ( field == value ) return;

            field = value;
            OnPropertyChanged( PropertyChangeArgs.ChangedArgs11 );
        }
    }

    /// <summary>
    ///     Gets or sets the file filter.
    /// </summary>
    [JsonPropertyName( "FileFilter" )]
    public string? FileFilter {
        get;
        set {
            if ( string.Equals( field,
                                value,
                                StringComparison.Ordinal ) )
                return;

            field = value;
            OnPropertyChanged( PropertyChangeArgs.ChangedArgs6 );
        }
    }

    /// <summary>
    ///     Gets the effective file filter.
    /// </summary>
    public string GetFileFilter() {
        // An explicit filter always wins, and the format-based patterns below are used only when
        // FileFilter has no content.
        if ( FileFilter.HasContent() )
            return FileFilter;

        // For CSV the compression extension is appended to the base pattern, so if GetExtension
        // returns ".gz" the result is "*.csv.gz". Avro ignores compression entirely.
        return StorageFormat switch {
            StorageFormatType.Avro => "*.avro",
            StorageFormatType.CSV =>
                "*.csv" + StorageCompression.GetExtension(),
            StorageFormatType.Parquet =>
                "*" + StorageCompression.GetExtension() + ".parquet",
            _ => FileFilter //  Should not occur.
        };
    }

    /// <summary>
    ///     Gets or sets the Amazon S3 connection info.
    /// </summary>
    [JsonPropertyName( "AmazonS3ConnInfo" )]
    public AmazonS3ConnInfo AmazonS3ConnInfo {
        // Each account object is created together with the record, so the property is non-null on
        // a fresh instance even when StorageType points at another store.
        get;
        set {
            // The static Equals handles null on either side before calling the instance Equals, so
            // assigning null over null, or an equal object, raises no event.
            if ( Equals( field,
                        value ) )
                return;

            field = value;
            OnPropertyChanged( PropertyChangeArgs.ChangedArgs1 );
        }
    } = new();

    /// <summary>
    ///     Gets or sets the Azure connection info.
    /// </summary>
    [JsonPropertyName( "AzureConnInfo" )]
    public AzureConnInfo AzureConnInfo {
        get;
        set {
            if ( field == value ) return;

            field = value;

            OnPropertyChanged( PropertyChangeArgs.ChangedArgs2 );
        }
    } = new();

    /// <summary>
    ///     Gets or sets the Fabric lakehouse connection info.
    /// </summary>
    [JsonPropertyName( "FabicLakehouseStorageConnInfo" )]
    public FabicLakehouseStorageConnInfo
        FabicLakehouseStorageConnInfo {
        get;
        set {
            if ( Equals( field,
                        value ) )
                return;

            field = value;
            OnPropertyChanged( PropertyChangeArgs.ChangedArgs5 );
        }
    } = new();

    /// <summary>
    ///     Gets or sets the Google Cloud Storage connection info.
    /// </summary>
    [JsonPropertyName( "GoogleCloudStorageConnInfo" )]
    public GoogleCloudStorageConnInfo
        GoogleCloudStorageConnInfo {
        get;
        set {
            if ( Equals( field,
                        value ) )
                return;

            field = value;
            OnPropertyChanged( PropertyChangeArgs.ChangedArgs7 );
        }
    } = new();

    /// <inheritdoc />
    public bool ShouldReportProperty( string propertyName )
        => propertyName switch {
            nameof( AmazonS3ConnInfo ) => StorageType is StorageType.AmazonS3,
            nameof( AzureConnInfo ) =>
                StorageType is StorageType.AzureBlob or
                    StorageType.AzureDataLakeStorageGen2,
            nameof( FabicLakehouseStorageConnInfo ) =>
                StorageType is StorageType.FabricLakehouse,
            nameof( GoogleCloudStorageConnInfo ) =>
                StorageType is StorageType.GoogleCloudStorage,
            _ => true
        };

    /// <summary>
    ///     Occurs when a property value changes.
    /// </summary>
    public event PropertyChangedEventHandler? PropertyChanged;

    /// <inheritdoc />
    public override string ToString()
        => this.ToJson();

    /// <summary>
    /// The debugger view shows only the storage type, so account details are not displayed while
    /// stepping.
    /// </summary>
    private string DebuggerDisplay() =>
        $"{StorageType}";

    /// <summary>
    ///     Raises the <see cref="PropertyChanged" /> event.
    /// </summary>
    protected void OnPropertyChanged( PropertyChangedEventArgs eventArgs )
        => PropertyChanged?.Invoke( this, eventArgs );
}
