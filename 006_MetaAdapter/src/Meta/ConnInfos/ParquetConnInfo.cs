/*
 * Parquet file settings whose only option is the Delta table flag.
 */
using System.Text.Json.Serialization;

namespace Meta.ConnInfos;

public record ParquetConnInfo
{
    [JsonPropertyName("AsDeltaTable")]
    public bool DeltaTable { get; set; }
    
    public int GetDatabaseHash()
    {
        return 1;
    }
}
