/*
 * Kinds for SQL Server syntax: APPROX_PERCENTILE variants, memory-optimized table options and
 * table options. TableOptionType here shares its name with the Fabric and Synapse enums but not
 * their members, so a cast across namespaces mismatches them.
 */
namespace Parser.TSQL.SqlServer
{
    internal enum ApproxPercentileFunctionType
    {
        Invalid = 0,
        ApproxPercentileCont = 1,
        ApproxPercentileDisc = 2
    }

    internal enum MemoryTableOptionType
    {
        Invalid = 0,
        Durability = 1,
        MemoryOptimized = 2,
        SetSystemVersioning = 3
    }

    internal enum TableOptionType
    {
        Invalid = 0,
        DataCompression = 1,
        DataDeletion = 2,
        FileTableCollateFilename = 3,
        FileTableDirectory = 4,
        FileTableFullPathUniqueConstraintName = 5,
        FileTablePrimaryKeyConstraintName = 6,
        FileTableStreamIdUniqueConstraintName = 7,
        Ledger = 8,
        RemoteDataArchive = 9,
        SystemVersioning = 10,
        Memory = 11
    }
}
