/*
 * Value-equal record locating a table: connection or storage info, qualified name, archive flag,
 * optional temperature.
 */
using Meta;
using Meta.ConnInfos;
using Meta.FileStorage;

public sealed record StorageLocation
{
    public ConnInfo ConnInfo { get; set; }

    public StorageConnInfo StorageConnInfo { get; set; }

    public QualifiedName QualifiedName { get; set; }

    public bool IsArchived { get; set; }

    public StorageTemperature? Temperature { get; set; }
}
