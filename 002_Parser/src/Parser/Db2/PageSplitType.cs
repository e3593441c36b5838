/*
 * Index page split behavior, which is symmetric, high or low.
 */
namespace Parser.Db2;

internal enum PageSplitType
{
    Invalid,
    High,
    Low,
    Symmetric
}
