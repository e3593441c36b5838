/*
 * Whether a created index is standard or unique, with Invalid as zero.
 */
namespace Parser.Db2;

internal enum IndexType
{
    Invalid,
    Standard,
    Unique
}
