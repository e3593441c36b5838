/*
 * What a GENERATED column clause produces: an expression, an identity, a row-change timestamp or
 * transaction values.
 */
namespace Parser.Db2;

internal enum GeneratedClauseType
{
    Invalid,
    AsExpression,
    AsIdentity,
    AsRowChangeTimestamp,
    AsRowTransactionStartId,
    AsRowTransactionTimestampBegin,
    AsRowTransactionTimestampEnd,
    ByDefault
}
