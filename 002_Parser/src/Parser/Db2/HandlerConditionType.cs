/*
 * Conditions a handler can catch: an exception, a warning, not found, a SQLSTATE or a named
 * condition.
 */
namespace Parser.Db2;

internal enum HandlerConditionType
{
    Invalid,
    SqlException,
    SqlWarning,
    NotFound,
    SqlState,
    Named
}
