/*
 * Statistics collection level, which is none, sampled detailed or unsampled detailed, with Invalid
 * as zero.
 */
namespace Parser.Db2;

internal enum CollectStatisticsType
{
    Invalid,
    None,
    SampledDetailed,
    UnsampledDetailed
}
