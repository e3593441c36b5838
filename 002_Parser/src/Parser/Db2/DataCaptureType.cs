/*
 * Data capture setting of a table, which is changes or none, with Invalid when unset.
 */
namespace Parser.Db2;

internal enum DataCaptureType
{
    Invalid,
    Changes,
    None
}
