/*
 * Sections of metadata that can be read, numbered 1 to 16 with zero as Invalid; Source through
 * TargetBasic take 13 to 16.
 */
namespace ReplicationEngine.WorkItems.Metadata
{
    public enum MetadataSection
    {
        Invalid = 0,
        Schemas = 1,
        UserDataTypes = 2,
        Sequences = 3,
        TableNames = 4,
        Tables = 5,
        SingleTable = 6,
        SingleTableTarget = 7,
        IndexInfos = 8,
        FkInfos = 9,
        Partitions = 10,
        DistributionPolicies = 11,
        IncrementsFromTriggers = 12,
        Source = 13,
        SourceBasic = 14,
        Target = 15,
        TargetBasic = 16
    }
}
