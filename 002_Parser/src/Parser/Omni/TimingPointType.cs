/*
 * Lists the timing points, each pairing before, after or instead of with row or statement level;
 * zero is Invalid.
 */
namespace Parser.Omni;

public enum TimingPointType
{
    Invalid = 0,
    AfterEachRow = 1,
    AfterStatement = 2,
    BeforeEachRow = 3,
    BeforeStatement = 4,
    InsteadOfEachRow = 5
}
