/*
 * Length units for string types: code units, octets, or the K, M and G multipliers.
 */
namespace Parser.Db2;

internal enum PrecisionUnitType
{
    Invalid,
    CodeUnits16,
    CodeUnits32,
    G,
    K,
    M,
    Octets
}
