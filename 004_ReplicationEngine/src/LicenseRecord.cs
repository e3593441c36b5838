/*
 * Immutable record pairing a column name with warm and hot values and a storage temperature.
 */
using Meta.FileStorage;

public sealed record LicenseRecord
{
    public string ColumnName { get; init; }
    public string WarmValue { get; init; }
    public string HotValue { get; init; }
    public StorageTemperature StorageTemperature { get; init; }
}
