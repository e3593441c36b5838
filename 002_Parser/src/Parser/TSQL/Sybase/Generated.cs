/*
 * Same members and numbers as the SqlServer enums of the same names, but these are separate types.
 * A value moves between them only by explicit cast, which keeps its meaning because the numbers
 * match.
 */
namespace Parser.TSQL.Sybase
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
