/*
 * OVERRIDING clause of an insert, where None is zero and is kept apart from SystemValue and
 * UserValue.
 */
namespace Parser.Db2;

internal enum OverridingType
{
    None,
    SystemValue,
    UserValue
}
