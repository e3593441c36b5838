/*
 * Clauses that may follow a create-table element list, such as compression, data capture,
 * distribution, organization, partitioning and security policy.
 */
namespace Parser.Db2;

internal enum TableSuffixType
{
    Invalid,
    Ccsid,
    Compress,
    DataCapture,
    Distribution,
    NotLoggedInitially,
    OrganizeBy,
    Partitioning,
    SecurityPolicy,
    TableOptions,
    TableSpaceClauses,
    ValueCompression,
    WithRestrict
}
