/*
 * Lists collection method names from Count to Trim; Invalid is the zero default.
 */
namespace Parser.Omni
{
    public enum CollectionMethodType
    {
        Invalid,
        Count,
        Delete,
        Exists,
        Extend,
        First,
        Last,
        Limit,
        Next,
        Prior,
        Trim
    }
}
