/*
 * Lists the kinds of item in a storage clause, one member per setting; zero is Invalid, so an
 * unset item never matches a real setting.
 */
namespace Parser.Omni;

public enum StorageClauseItemType
{
    Invalid = 0,
    BufferPool = 1,
    CellFlashCache = 2,
    Encrypt = 3,
    FlashCache = 4,
    FreeListGroups = 5,
    FreeLists = 6,
    InitialSize = 7,
    MaxExtents = 8,
    MaxSize = 9,
    MinExtents = 10,
    NextSize = 11,
    Optimal = 12,
    PctIncrease = 13
}
