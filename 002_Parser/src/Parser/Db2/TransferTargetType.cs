/*
 * Lists the kinds of object a transfer can target; Invalid is the zero default.
 */
namespace Parser.Db2
{
    internal enum TransferTargetType
    {
        Invalid,
        Table,
        View,
        Index,
        Sequence,
        Alias,
        Nickname,
        Function,
        Procedure,
        Trigger,
        Type
    }
}
