/*
 * Statement and option kinds for Fabric Warehouse syntax: COPY INTO options, CREATE TABLE forms,
 * distribution, database options, RENAME targets and table options. These mirror the Synapse
 * enums, except that CreateTableType adds Clone (3). TableOptionType shares its name with the
 * SqlServer and Sybase enums, whose members differ, so qualify it by namespace.
 */
namespace Parser.TSQL.FabricWarehouse
{
    internal enum CopyIntoOptionType
    {
        Invalid = 0,
        FileType = 1,
        FieldQuote = 2,
        FieldTerminator = 3,
        RowTerminator = 4,
        Encoding = 5,
        FirstRow = 6,
        MaxErrors = 7,
        Compression = 8,
        Credential = 9,
        ErrorFile = 10,
        AutoCreateTable = 11,
        DateFormat = 12
    }

    internal enum CreateTableType
    {
        Invalid = 0,
        Standard = 1,
        Select = 2,
        Clone = 3
    }

    internal enum DistributionType
    {
        Invalid = 0,
        Hash = 1,
        RoundRobin = 2
    }

    internal enum FabricWarehouseDatabaseOptionType
    {
        Invalid = 0,
        Edition = 1,
        MaxSize = 2,
        ServiceObjective = 3
    }

    internal enum RenameType
    {
        Invalid = 0,
        Database = 1,
        Table = 2,
        TableColumn = 3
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
