/*
 * Target table indexing; PrimaryKey is zero, so an unset field means primary key indexing.
 */
using System.ComponentModel;
using System.Runtime.Serialization;

namespace ReplicationEngine.Options
{
    public enum TableIndexing
    {
        [EnumMember(Value="PrimaryKey")]
        [Description("Primary key")]
        PrimaryKey = 0,
        [EnumMember(Value="ClusteredColumnstoreIndex")]
        [Description("Clustered columnstore index")]
        ClusteredColumnstoreIndex = 1
    }
}
