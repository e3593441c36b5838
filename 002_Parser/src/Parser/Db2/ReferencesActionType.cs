/*
 * Referential action on delete or update, where NotSpecified is a real member distinct from the
 * zero Invalid.
 */
namespace Parser.Db2;

internal enum ReferencesActionType
{
    Invalid,
    Cascade,
    NoAction,
    NotSpecified,
    Restrict,
    SetNull
}
