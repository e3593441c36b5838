/*
 * Sampling method of TABLESAMPLE, which is Bernoulli or system.
 */
namespace Parser.Db2;

internal enum TableSampleType
{
    Invalid,
    Bernoulli,
    System
}
