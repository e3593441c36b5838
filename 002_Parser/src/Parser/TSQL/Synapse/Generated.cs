/*
 * Synapse syntax kinds: CREATE TABLE forms, distribution, RENAME targets, database options and
 * table options. They match the Fabric Warehouse enums by value, except that CreateTableType has
 * no Clone, so Fabric's Clone (3) has no Synapse counterpart.
 */
namespace Parser.TSQL.Synapse
{
    internal enum CreateTableType
    {
        Invalid = 0,
        Standard = 1,
        Select = 2
    }

    internal enum DistributionType
    {
        Invalid = 0,
        Hash = 1,
        RoundRobin = 2
    }

    internal enum RenameType
    {
        Invalid = 0,
        Database = 1,
        Table = 2,
        TableColumn = 3
    }

    internal enum SynapseDatabaseOptionType
    {
        Invalid = 0,
        Edition = 1,
        MaxSize = 2,
        ServiceObjective = 3
    }

    internal enum TableOptionType
    {
        Invalid = 0,
        Clustering = 1,
        Distribution = 2,
        Partition = 3,
        Location = 4
    }
}
