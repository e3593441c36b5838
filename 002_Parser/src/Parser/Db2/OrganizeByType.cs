/*
 * Table organization: by row, column, dimensions, key sequence or insert time.
 */
namespace Parser.Db2;

internal enum OrganizeByType
{
    Invalid,
    Column,
    Dimensions,
    InsertTime,
    KeySequence,
    Row
}
