/*
 * Index and partition options attached to a table definition, including the primary and unique
 * index forms.
 */
namespace Parser.Db2;

internal enum TableIndexOptionType
{
    Invalid,
    Index,
    NoPrimaryIndex,
    PartitionBy,
    PrimaryAmpIndex,
    PrimaryIndex,
    UniqueIndex
}
