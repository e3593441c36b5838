/*
 * Lists the ranking and aggregate window functions the parser names; zero is Invalid.
 */
namespace Parser.Omni;

public enum WindowFunctionType
{
    Invalid = 0,
    Rank = 1,
    DenseRank = 2,
    NTile = 3,
    RowNumber = 4,
    Min = 5,
    Max = 6,
    Avg = 7,
    Count = 8
}
