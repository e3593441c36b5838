/*
 * Table compression setting, which is no, yes, yes adaptive or yes static.
 */
namespace Parser.Db2;

internal enum CompressType
{
    Invalid,
    No,
    Yes,
    YesAdaptive,
    YesStatic
}
