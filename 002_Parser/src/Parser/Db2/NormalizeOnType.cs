/*
 * Period normalization rule: overlaps, meets or overlaps, or overlaps or meets.
 */
namespace Parser.Db2;

internal enum NormalizeOnType
{
    Invalid,
    MeetsOrOverlaps,
    Overlaps,
    OverlapsOrMeets
}
