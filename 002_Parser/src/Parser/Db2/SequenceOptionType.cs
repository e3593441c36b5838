/*
 * Sequence and identity options: start, increment, bounds, cycling, caching and ordering, with NO
 * forms where they exist.
 */
namespace Parser.Db2;

internal enum SequenceOptionType
{
    Invalid,
    Cache,
    Cycle,
    IncrementBy,
    MaxValue,
    MinValue,
    NoCache,
    NoCycle,
    NoMaxValue,
    NoMinValue,
    NoOrder,
    Order,
    StartWith
}
