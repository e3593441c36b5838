/*
 * Lists WHERE forms, a current-of-cursor position or an expression; Invalid is 0.
 */
namespace Parser.Db2
{
    internal enum WhereType
    {
        Invalid,
        CurrentOfCursor,
        Expression,
    }
}
