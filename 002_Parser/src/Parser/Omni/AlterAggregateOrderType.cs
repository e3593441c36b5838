/*
 * Lists the order kinds for altering an aggregate: Invalid is 0 and Orderby is 1.
 */
namespace Parser.Omni
{
    public enum AlterAggregateOrderType
    {
        Invalid,
        Orderby,
    }
}
